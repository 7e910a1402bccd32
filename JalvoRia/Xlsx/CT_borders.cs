/*
 * Keeps the list of border entries and finds or adds the entry matching a BorderKey, returning its
 * position in that list. GetElementData loads each border child as a CT_border. SearchBorderNo
 * keeps searchTable, the same entries sorted by ChildCompare, and binary-searches it. On a miss it
 * builds a new CT_border from the key, appends it to the list and inserts it into searchTable.
 * SetElementData rewrites the count attribute from the number of entries when the list has been
 * modified.
 */
using System;
using System.Xml;
using System.Collections.Generic;

namespace JalvoRia.Xlsx
{
	class CT_borders: XlsxBase
	{
		internal XlsxBaseAttr     count;
		/// <summary>
		/// Sorted view of the same CT_border objects held in mainNodeList, ordered by ChildCompare.
		/// orgTblNo on each entry maps it back to its list position.
		/// </summary>
		internal List<XlsxBase> searchTable = new List<XlsxBase>();
	
		public CT_borders()
		{
		}
		public CT_borders(XlsxNode node, XlsxBase p)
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
        //<CT_borders> が属性を持つ場合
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
			//CT_borders の拡張要素を取得する
			nAttrCnt=nodeList.length;
			int nNodeIndex;
			for(nNodeIndex=0;nNodeIndex<nAttrCnt;nNodeIndex++){ 
				if(nodeList.GetItem(nNodeIndex,false)==false) return false;
				if(nodeList.currentItem.nodeType != XmlNodeType.Element) continue;
		        XlsxNode childNode= nodeList.currentItem;
				switch(childNode.sName){
				case "border"	: this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_border>(childNode);continue;
				}
				this.AppendDefaultNodeList(childNode, null, -1);
			}
			return true;
		}
		//<CT_borders> の拡張出力
        internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
			// count is recomputed only for a modified list. For example, 3 borders read plus one
			// added by SearchBorderNo gives count "4", while an untouched list keeps the count it
			// was read with.
			if(modify){
				if(count==null) count=new XlsxBaseAttr();
				count.value = GetMainChildCount().ToString();
			}
			return SetDefaultElementData(domParam,baseElement);
        }
        /// <summary>
        /// Returns the zero-based list position of the border equal to borderKey, adding a new
        /// entry when none matches. A null key returns -1.
        /// </summary>
        internal int SearchBorderNo(BorderKey borderKey)
        {
            int cnt = GetMainChildCount();

            // The sorted table is filled when its size differs from the entry count, as on the
            // first call after loading. Each entry is stamped with its list index in orgTblNo
            // before it is inserted.
            if (cnt != searchTable.Count)
            {//増加したぶん創る。
                int i;
                CT_border wkData;
                for (i = 0; i < cnt; i++)
                {
                    wkData = (CT_border)mainNodeList[i];
                    wkData.orgTblNo = (int)i;
                    SortedAddChild(wkData, searchTable);
                }
            }
            //検索
            if (borderKey == null) return -1;
            // A bare CT_border carrying only the key serves as the probe, since ChildCompare reads
            // nothing but borderKey.
            CT_border wkSearchKey = new CT_border();
            wkSearchKey.borderKey = borderKey;
            int findIndex=BinarySearch(wkSearchKey, SearchMode.FindOnly, searchTable);
            if(findIndex>=0){
                CT_border entrySearched = (CT_border)searchTable[findIndex];
                return entrySearched.orgTblNo;
            }

            //登録する
            wkSearchKey.SetParent(this, "border");
            // On a miss the probe itself becomes the new entry. Left, right, top, bottom and
            // diagonal are always created, so a styleNo of 0 yields an edge without style.
            // Vertical and horizontal are added below only when styled.
            wkSearchKey.left = wkSearchKey.Create_has_BorderStyle("left", wkSearchKey.borderKey.pos[(int)BorderPos.LEFT]);
            wkSearchKey.right = wkSearchKey.Create_has_BorderStyle("right", wkSearchKey.borderKey.pos[(int)BorderPos.RIGHT]);
            wkSearchKey.top = wkSearchKey.Create_has_BorderStyle("top", wkSearchKey.borderKey.pos[(int)BorderPos.TOP]);
            wkSearchKey.bottom = wkSearchKey.Create_has_BorderStyle("bottom", wkSearchKey.borderKey.pos[(int)BorderPos.BOTTOM]);
            wkSearchKey.diagonal = wkSearchKey.Create_has_BorderStyle("diagonal", wkSearchKey.borderKey.pos[(int)BorderPos.DIAGONAL]);

            //斜線の向き
            if (wkSearchKey.diagonal != null && borderKey.diagonal != 0)
            {
                if ((borderKey.diagonal & (uint)DiagonalFlg.DOWN) != 0)
                {
                    if (wkSearchKey.diagonalDown == null)
                    {
                        wkSearchKey.diagonalDown = new XlsxBaseAttr();
                    }
                    wkSearchKey.diagonalDown.value = "1";
                    wkSearchKey.LearnAttribute("diagonalDown", null, wkSearchKey.diagonalDown);
                }
                if ((borderKey.diagonal & (uint)DiagonalFlg.UP) != 0)
                {
                    if (wkSearchKey.diagonalUp == null)
                    {
                        wkSearchKey.diagonalUp = new XlsxBaseAttr();
                    }
                    wkSearchKey.diagonalUp.value = "1";
                    wkSearchKey.LearnAttribute("diagonalUp", null, wkSearchKey.diagonalUp);
                }

            }
            if (wkSearchKey.borderKey.pos[(int)BorderPos.VERTICAL].styleNo > 0)
            {
                wkSearchKey.vertical = wkSearchKey.Create_has_BorderStyle("vertical", wkSearchKey.borderKey.pos[(int)BorderPos.VERTICAL]);
            }
            if (wkSearchKey.borderKey.pos[(int)BorderPos.HORIZONTAL].styleNo > 0)
            {
                wkSearchKey.horizontal = wkSearchKey.Create_has_BorderStyle("horizontal", wkSearchKey.borderKey.pos[(int)BorderPos.HORIZONTAL]);
            }
            // The new entry's index is the previous count, so with 5 borders it gets 5, the next
            // position in the list. Adding it to searchTable as well keeps the table's size in
            // step with the list.
            wkSearchKey.orgTblNo=cnt;
            wkSearchKey.borderKey = borderKey;
            SetModify();
			
			//File上への追加処理
			AddChild(wkSearchKey,-1,null);
            //SearchTableへの追加処理
            SortedAddChild(wkSearchKey, searchTable);
            return cnt;
        }
        /// <summary>
        /// Returns 0 only when the diagonal flags match and all seven edges have the same style
        /// and colour; anything else returns -1 or 1 by diagonal flags, then each edge's style
        /// and colour.
        /// </summary>
        internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
        {
            CT_border bder = (CT_border)item1;
            CT_border key = (CT_border)item2;

            if (bder.borderKey.diagonal != key.borderKey.diagonal) return bder.borderKey.diagonal < key.borderKey.diagonal ? -1 : 1;
            for (int loop=0; loop < 7; loop++)
            {
                // Within each slot the style number decides first and colour only breaks ties.
                // Slots with styles 1 and 2 are ordered by style without comparing colour.
                if (bder.borderKey.pos[loop].styleNo != key.borderKey.pos[loop].styleNo) return bder.borderKey.pos[loop].styleNo < key.borderKey.pos[loop].styleNo ? -1 : 1;
                int cmp = ColorDefine.Compare(bder.borderKey.pos[loop].col, key.borderKey.pos[loop].col);
                if (cmp != 0) return cmp;
            }
            return 0;
        }
    }//end class CT_borders: XlsxBase
}//end namespace
