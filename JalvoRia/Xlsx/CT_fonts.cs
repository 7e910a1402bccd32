/*
 * Keeps the list of font entries and finds or adds the entry matching a FontKey, returning its
 * position in that list. GetElementData loads each font child as a CT_font. SearchFontNo builds a
 * sorted searchTable over those entries and binary-searches it through ChildCompare. On a miss it
 * creates a CT_font whose child elements are generated from the key's attributes, then appends it
 * to the list and the sorted table. SetElementData refreshes the count attribute when the list was
 * modified.
 */
using System;
using System.Globalization;
using System.Xml;
using System.Collections.Generic;

namespace JalvoRia.Xlsx
{
	class CT_fonts: XlsxBase
	{
		// 属性
		internal XlsxBaseAttr     count;
		//独自定義
		private List<XlsxBase> searchTable = new List<XlsxBase>();
	
		public CT_fonts()
		{
		}
		public CT_fonts(XlsxNode node, XlsxBase p)
		{
			SetParent(p,null);
			GetElementData(node);
		}
  		protected override void Dispose(bool disposing)
  		{
  			if(disposed==false){
				if(disposing){
					searchTable.Clear();
					searchTable=null;
				}
			}
			base.Dispose(disposing);
		}
        //<CT_fonts> が属性を持つ場合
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
				case "count":GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref count	, attrNode);continue;
				}
				// サポート外の属性値
                LearnAttribute(attrNode.sName, attrNode.sValue, null);
            }
			
			XlsxNodeList nodeList;
            nodeList = new XlsxNodeList((XmlElement)node.node);
			//CT_fonts の拡張要素を取得する
			nAttrCnt=nodeList.length;
			int nNodeIndex;
			for(nNodeIndex=0;nNodeIndex<nAttrCnt;nNodeIndex++){ 
				if(nodeList.GetItem(nNodeIndex,false)==false) return false;
				if(nodeList.currentItem.nodeType != XmlNodeType.Element) continue;
		        XlsxNode childNode= nodeList.currentItem;
				switch(childNode.sName){
				case "font"	: this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_font>(childNode);continue;
				}
				this.AppendDefaultNodeList(childNode, null, -1);
			}
			return true;
		}
		//<CT_fonts> の拡張出力
        internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
			if (modify)
			{
				if(count==null) count=new XlsxBaseAttr();
				count.value = GetMainChildCount().ToString();
			}
			return SetDefaultElementData(domParam,baseElement);
        }
 
        /// <summary>
        /// Returns the list position of the font equal to fontKey. A null key or an empty name
        /// returns -1, and both are checked only after the sorted table has been brought up to
        /// date.
        /// </summary>
        internal int SearchFontNo(FontKey fontKey)
        {
            int cnt = GetMainChildCount();
            if (cnt != searchTable.Count)
            {//増加したぶん創る。
                int i;
                CT_font wkData;
                for (i = 0; i < cnt; i++)
                {
                    wkData = (CT_font)mainNodeList[i];
                    wkData.orgTblNo = (int)i;
                    SortedAddChild(wkData, searchTable);
                }
            }
            //検索
            if (fontKey == null) return -1;
            if (fontKey.name.Length <= 0) return -1;
            CT_font wkSearchKey = new CT_font();
            wkSearchKey.fontKey = fontKey;
            int findIndex = BinarySearch( wkSearchKey, SearchMode.FindOnly, searchTable);
            if (findIndex >= 0)
            {
                CT_font entrySearched = (CT_font)searchTable[findIndex];
                return entrySearched.orgTblNo;
            }

            //登録する
            wkSearchKey = new CT_font();
            wkSearchKey.fontKey = fontKey;
            wkSearchKey.SetParent(this, "font");
            if (wkSearchKey.fontKey.attr.sz > 0)
                wkSearchKey.sz=wkSearchKey.Create_has_val_only("sz", wkSearchKey.fontKey.attr.sz.ToString(CultureInfo.InvariantCulture));
            if (wkSearchKey.fontKey.attr.col.validFlgs != 0)
                wkSearchKey.color = wkSearchKey.CreateColor(wkSearchKey.fontKey.attr.col, null);

            if (wkSearchKey.fontKey.name.Length > 0)
                wkSearchKey.name = wkSearchKey.Create_has_val_only("name", wkSearchKey.fontKey.name);
            if (wkSearchKey.fontKey.attr.family > 0)
                wkSearchKey.family=wkSearchKey.Create_has_val_only("family", wkSearchKey.fontKey.attr.family.ToString());
            if (wkSearchKey.fontKey.attr.charset > 0)
                wkSearchKey.charset=wkSearchKey.Create_has_val_only("charset", wkSearchKey.fontKey.attr.charset.ToString());
            if (wkSearchKey.fontKey.attr.scheme > 0)
                wkSearchKey.scheme=wkSearchKey.Create_has_val_only("scheme",
                ST_FontScheme.GetName(wkSearchKey.fontKey.attr.scheme));
            // b, i, condense, extend, outline, shadow and strike are created only when above 0,
            // and each passes a null value.
            if (wkSearchKey.fontKey.attr.b > 0)
                wkSearchKey.b=wkSearchKey.Create_has_val_only("b", null);
            // A u of 1 passes a null value, as the flags do. A u of 2 or more passes the name
            // ST_UnderlineValues.GetName returns for that number.
            if (wkSearchKey.fontKey.attr.u > 0)
            {
                var valString = wkSearchKey.fontKey.attr.u <= 1 ? null :
                     ST_UnderlineValues.GetName(wkSearchKey.fontKey.attr.u);
                wkSearchKey.u=wkSearchKey.Create_has_val_only("u",valString);
            }
            if (wkSearchKey.fontKey.attr.i > 0)
                wkSearchKey.i=wkSearchKey.Create_has_val_only("i", null);
            if (wkSearchKey.fontKey.attr.vertAlign > 0)
                wkSearchKey.vertAlign=wkSearchKey.Create_has_val_only("vertAlign",
                ST_VerticalAlignRun.GetName(wkSearchKey.fontKey.attr.vertAlign));
            if (wkSearchKey.fontKey.attr.condense > 0)
                wkSearchKey.condense=wkSearchKey.Create_has_val_only("condense", null);
            if (wkSearchKey.fontKey.attr.extend > 0)
                wkSearchKey.extend=wkSearchKey.Create_has_val_only("extend", null);
            if (wkSearchKey.fontKey.attr.outline > 0)
                wkSearchKey.outline=wkSearchKey.Create_has_val_only("outline", null);
            if (wkSearchKey.fontKey.attr.shadow > 0)
                wkSearchKey.shadow=wkSearchKey.Create_has_val_only("shadow", null);
            if (wkSearchKey.fontKey.attr.strike > 0)
                wkSearchKey.strike=wkSearchKey.Create_has_val_only("strike", null);
            // The new font takes the previous count as its index, which is the next position in
            // the list.
            wkSearchKey.orgTblNo=cnt;
            SetModify();

            //File上への追加処理
			AddChild(wkSearchKey,-1,null);
            //SearchTableへの追加処理
            SortedAddChild(wkSearchKey, searchTable);
            return cnt;
        }
        internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
        {
            CT_font wkData = (CT_font)item1;
            CT_font wkSearchKey = (CT_font)item2;
            // When the second item's name is empty, item1 is reported as greater without calling
            // CT_font.Compare. SearchFontNo itself never probes with an empty name.
            if (wkSearchKey.fontKey.name.Length <= 0) return 1;
            return CT_font.Compare(wkData, wkSearchKey);
        }
    }//end class CT_fonts: XlsxBase
}//end namespace
