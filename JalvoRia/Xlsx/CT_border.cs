/*
 * Parses a border XML element into edge objects and folds each edge's style and colour into a
 * BorderKey used for lookup. CT_border reads its diagonal attributes and up to seven edge
 * children, each parsed by CT_COMMON_has_BorderStyle, which turns its style attribute into a
 * number through ST_BorderStyle and keeps its color child. Once the children are read, CT_border
 * copies each present edge's borderDefine into the matching borderKey slot and sets diagonal bits.
 * Create_has_BorderStyle goes the other way, building an edge child from a BorderDefine.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// One edge of a border: the style attribute, the optional color child, and borderDefine, the
    /// numeric form filled in at the end of GetElementData.
    /// </summary>
    class CT_COMMON_has_BorderStyle: XlsxBase
	{
		//属性：必須
		internal XlsxBaseAttr   style;
		//要素
		internal CT_color   color;
		//独自定義
		internal BorderDefine borderDefine=new BorderDefine();
		
		public CT_COMMON_has_BorderStyle()
		{
		}
		/// <summary>
		/// The parent is linked before parsing. GetElementData's return value is not checked, so a
		/// read that stops early still yields an object holding what was read until then.
		/// </summary>
		public CT_COMMON_has_BorderStyle(XlsxNode node, XlsxBase p)
		{
			SetParent(p,null);
			GetElementData(node);
		}
  		protected override void Dispose(bool disposing)
  		{
  			if(disposed==false){
				if(disposing){
					color	=null;
				}
			}
			base.Dispose(disposing);
		}
        //<CT_COMMON_has_BorderStyle> が属性を持つ場合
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
		        // A failed attribute fetch ends the parse with false before any child is read, so
		        // borderDefine is left unset.
		        if ( attrList.GetItem(nAttrIndex)==false ) return false;
                attrNode=attrList.currentItem;
                switch(attrNode.sName){
				case "style":GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref style	, attrNode);continue;
				}
				// サポート外の属性値
                LearnAttribute(attrNode.sName, attrNode.sValue, null);
            }
			
			XlsxNodeList nodeList;
            nodeList = new XlsxNodeList((XmlElement)node.node);
			//CT_COMMON_has_BorderStyle の拡張要素を取得する
			nAttrCnt=nodeList.length;
			int nNodeIndex;
			for(nNodeIndex=0;nNodeIndex<nAttrCnt;nNodeIndex++){ 
				if(nodeList.GetItem(nNodeIndex,false)==false) return false;
				// Non-element nodes such as text are skipped, and unknown elements go to the
				// default node list below.
				if(nodeList.currentItem.nodeType != XmlNodeType.Element) continue;
				
		        XlsxNode childNode= nodeList.currentItem;
				switch(childNode.sName){
				case "color"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_color> (ref color	, childNode);continue;
				}
				this.AppendDefaultNodeList(childNode, null, -1);
			}
			// styleNo and colour are taken only when style is valid. An edge with a color child
			// but no valid style keeps its parsed color field yet leaves borderDefine unchanged.
			if(XlsxBaseAttr.IsValid(style)){
                borderDefine.styleNo = ST_BorderStyle.GetIndex(style.value);
                if (color != null)
                    borderDefine.col = color.colorDefine;
			}
			return true;
		}
	}//end class CT_COMMON_has_BorderStyle : XlsxBase
	
	/// <summary>
	/// A complete border. orgTblNo is its position in the parent list, stamped by
	/// CT_borders.SearchBorderNo, and borderKey is the comparable summary built from the edges and
	/// diagonal attributes.
	/// </summary>
	class CT_border: XlsxBase
	{
		// 属性
		internal XlsxBaseAttr     diagonalDown;
		internal XlsxBaseAttr     diagonalUp;
		//要素
		internal CT_COMMON_has_BorderStyle   bottom;
		internal CT_COMMON_has_BorderStyle   diagonal;
		internal CT_COMMON_has_BorderStyle   horizontal;
		internal CT_COMMON_has_BorderStyle   left;
		internal CT_COMMON_has_BorderStyle   right;
		internal CT_COMMON_has_BorderStyle   top;
		internal CT_COMMON_has_BorderStyle   vertical;
		//独自定義
		internal int              orgTblNo = -1;
		internal BorderKey        borderKey=new BorderKey();
	
		public CT_border()
		{
		}
		public CT_border(XlsxNode node, XlsxBase p)
		{
			SetParent(p,null);
			GetElementData(node);
		}
  		protected override void Dispose(bool disposing)
  		{
  			if(disposed==false){
				if(disposing){
					bottom		=null;
					diagonal	=null;
					horizontal	=null;
					left		=null;
					right		=null;
					top			=null;
					vertical	=null;
				}
			}
			base.Dispose(disposing);
		}
       //<CT_border> が属性を持つ場合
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
				case "diagonalDown":	GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref diagonalDown		, attrNode);continue;
				case "diagonalUp":	GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref diagonalUp		, attrNode);continue;
				}
				// サポート外の属性値
                LearnAttribute(attrNode.sName, attrNode.sValue, null);
            }
			
			XlsxNodeList nodeList;
            nodeList = new XlsxNodeList((XmlElement)node.node);
			//CT_border の拡張要素を取得する
			nAttrCnt=nodeList.length;
			int nNodeIndex;
			for(nNodeIndex=0;nNodeIndex<nAttrCnt;nNodeIndex++){ 
				if(nodeList.GetItem(nNodeIndex,false)==false) return false;
				if(nodeList.currentItem.nodeType != XmlNodeType.Element) continue;
				
		        XlsxNode childNode= nodeList.currentItem;
				switch(childNode.sName){
				case "left"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_BorderStyle>(ref left	, childNode);continue;
				case "top"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_BorderStyle>(ref top	, childNode);continue;
				case "right"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_BorderStyle>(ref right	, childNode);continue;
				case "bottom"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_BorderStyle>(ref bottom	, childNode);continue;
				case "vertical"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_BorderStyle>(ref vertical	, childNode);continue;
				case "horizontal"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_BorderStyle>(ref horizontal	, childNode);continue;
				case "diagonal"	: this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_BorderStyle>(ref diagonal	, childNode);continue;
				}
				this.AppendDefaultNodeList(childNode, null, -1);
			}
            // Edges absent from the XML leave their pos slot untouched, so the key reflects only
            // the edges that were read.
            if (left != null)
                borderKey.pos[(int)BorderPos.LEFT] = left.borderDefine;
            if (top != null)
                borderKey.pos[(int)BorderPos.TOP] = top.borderDefine;
            if (right != null)
                borderKey.pos[(int)BorderPos.RIGHT] = right.borderDefine;
            if (bottom != null)
                borderKey.pos[(int)BorderPos.BOTTOM] = bottom.borderDefine;
            if (vertical != null)
                borderKey.pos[(int)BorderPos.VERTICAL] = vertical.borderDefine;
            if (horizontal != null)
                borderKey.pos[(int)BorderPos.HORIZONTAL] = horizontal.borderDefine;
            if (diagonal != null)
                borderKey.pos[(int)BorderPos.DIAGONAL] = diagonal.borderDefine;

            // Each valid diagonal attribute ORs its bit in, so with both present the value holds
            // DOWN and UP together. CT_borders.ChildCompare orders on this number before any edge.
            if (XlsxBaseAttr.IsValid(diagonalDown))
                borderKey.diagonal |= (uint)DiagonalFlg.DOWN;
            if (XlsxBaseAttr.IsValid(diagonalUp))
                borderKey.diagonal |= (uint)DiagonalFlg.UP;

			return true;
		}
        /// <summary>
        /// Builds an edge child named tagName from borderDefine. A styleNo above 0 adds a style
        /// attribute holding ST_BorderStyle's name for that number and a color child from
        /// borderDefine.col, while a styleNo of 0 gives an edge with neither. The item is appended
        /// to this border's default node list and the border is marked modified. The caller stores
        /// the returned edge in its field.
        /// </summary>
        internal CT_COMMON_has_BorderStyle Create_has_BorderStyle(string tagName,BorderDefine borderDefine)
        {
            CT_COMMON_has_BorderStyle newItem = new CT_COMMON_has_BorderStyle();

            newItem.SetParent(this, tagName);
            newItem.borderDefine = borderDefine;
            if(borderDefine.styleNo>0){
                newItem.style = new XlsxBaseAttr();
                newItem.style.value = ST_BorderStyle.GetName(borderDefine.styleNo);
                newItem.LearnAttribute("style", null, newItem.style);
                newItem.color=newItem.CreateColor(borderDefine.col,null);
            }
			AppendDefaultNodeList(null,newItem,-1);
            SetModify();
            return newItem;
        }
    }//end class CT_border: XlsxBase
}//end namespace
