/*
 * Reads a number-format element's numFmtId and formatCode attributes into a NumFmtKey, and
 * supplies a fixed table of format codes indexed 0 to 58. GetElementData parses both attributes,
 * turns the id text into an int and copies the pair into numFmtKey. GetBuiltinNumFmt looks an id
 * up in BuiltinNumFmt.
 */
namespace JalvoRia.Xlsx
{
	/// <summary>
	/// Pairs a numeric id with its format code text. CT_numFmt fills one from its attributes.
	/// </summary>
	class NumFmtKey
	{
		internal int 	numFmtId;
		internal string	formatCode;
	}
	class CT_numFmt: XlsxBase
	{
	    /// <summary>
	    /// Last valid index of BuiltinNumFmt, which has 59 entries numbered 0 through 58.
	    /// GetBuiltinNumFmt rejects any index above it.
	    /// </summary>
	    internal const int MaxBuiltinFmt = 58;
	    internal const int UserDefineFmtNo = 176;
		//属性：必須
		internal XlsxBaseAttr   formatCode;
		internal XlsxBaseAttr   numFmtId;
		//独自定義
		internal NumFmtKey  numFmtKey=new NumFmtKey();
		internal int       internalNumFmtId=-1;//要素に識別子に存在しない新しい番号
        internal int orgTblNo = -1;	

		public CT_numFmt()
		{
		}
		public CT_numFmt(XlsxNode node, XlsxBase p)
		{
			SetParent(p,null);
			GetElementData(node);
		}
        //<CT_numFmt> が属性を持つ場合
        internal override bool GetElementData(XlsxNode node)
		{
			//Tag名を保存しておく
			SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrList;
            attrList = new XlsxAttributeNodeMap(node.node);
			int nAttrCnt=attrList.length;
			int nAttrIndex;

            XlsxAttribute attrNode;
            for ( nAttrIndex=0; nAttrIndex<nAttrCnt; nAttrIndex++ ) 
			{
		        if ( attrList.GetItem(nAttrIndex)==false ) return false;
                attrNode=attrList.currentItem;
                switch(attrNode.sName){
				case "formatCode":GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref formatCode	, attrNode);continue;
				case "numFmtId":GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref numFmtId	, attrNode);continue;
				}
				// サポート外の属性値
                LearnAttribute(attrNode.sName, attrNode.sValue, null);
            }
            // int.TryParse leaves internalNumFmtId at 0 when the text is not a number, so such an
            // entry carries id 0 in numFmtKey.
            int.TryParse(numFmtId.value, out internalNumFmtId);
            numFmtKey.numFmtId = internalNumFmtId;
            numFmtKey.formatCode = formatCode.value;
			return true;
		}
        /// <summary>
        /// Returns null for indexes outside 0 to 58 and for the gaps in the table. For example, 14
        /// gives "yyyy/m/d", while 0, 28 and 59 give null.
        /// </summary>
        static internal string GetBuiltinNumFmt(int index)
        {
            if (index < 0 || index > MaxBuiltinFmt) return null;
            return BuiltinNumFmt[index];
        }

        /// <summary>
        /// The array position is the id. Null entries at 0, 27 to 29, 34 to 36 and 50 to 54 mark
        /// ids with no code in this table.
        /// </summary>
        static internal string[] BuiltinNumFmt = {
             null
            ,"0"
            ,"0.00"
        	,"#,##0"
        	,"#,##0.00"
        	,"\"\\\"#,##0;\"\\\"\\-#,##0"
        	,"\"\\\"#,##0;[Red]\"\\\"\\-#,##0"
        	,"\"\\\"#,##0.00;\"\\\"\\-#,##0.00"
        	,"\"\\\"#,##0.00;[Red]\"\\\"\\-#,##0.00"
        	,"0%"
        	,"0.00%"
        	,"0.00E+00"
        	,"# ?/?"
        	,"# ??/??"
        	,"yyyy/m/d"				//14
            ,"d-mmm-yy"
        	,"d-mmm"
        	,"mmm-yy"
        	,"h:mm AM/PM"
        	,"h:mm:ss AM/PM"
        	,"h:mm"
        	,"h:mm:ss"
        	,"yyyy/m/d h:mm"		//22
            
            //23
            ,"\\$#,##0_);\\(\\$#,##0\\)"
        	,"\\$#,##0_);[Red]\\(\\$#,##0\\)"
        	,"\\$#,##0.00_);\\(\\$#,##0.00\\)"
        	,"\\$#,##0.00_);[Red]\\(\\$#,##0.00\\)"
            
            //27
            ,null,null ,null
        	,"m/d/yy"				//30
            ,"yyyy\"年\"m\"月\"d\"日\"" //31
            ,"h\"時\"mm\"分\""		//32
            ,"h\"時\"mm\"分\"ss\"秒\""//33
            
            //34
            ,null,null ,null
            
            //37
            ,"#,##0;-#,##0"			//37
            ,"#,##0;[Red]-#,##0"
        	,"#,##0.00;-#,##0.00"
            ,"#,##0.00;[Red]-#,##0.00"
            ,"_ * #,##0_ ;_ * -#,##0_ ;_ * \"-\"_ ;_ @_ "
            ,"_ \"\\\"* #,##0_ ;_ \"\\\"* \\-#,##0_ ;_ \"\\\"* \"-\"_ ;_ @_ "
            ,"_ * #,##0.00_ ;_ * \\-#,##0.00_ ;_ * \"-\"??_ ;_ @_ "
            ,"_ \"\\\"* #,##0.00_ ;_ \"\\\"* \\-#,##0.00_ ;_ \"\\\"* \"-\"??_ ;_ @_ "//44
            
            //45
            ,"mm:ss"
        	,"[h]:mm:ss"
        	,"mm:ss.0"
            ,"##0.0E+0"
        	,"@"	//49
            //50
            ,null,null ,null ,null ,null
            ,"yyyy\"年\"m\"月\"" //55
        	,"m\"月\"d\"日\""
        	,"ge.m.d"
        	,"ggge\"年\"m\"月\"d\"日\""	//58
        };
    }//end class CT_numFmt: XlsxBase
}//end namespace
