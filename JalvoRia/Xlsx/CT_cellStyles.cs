/*
 * Parses the cellStyles list into CT_cellStyle children and looks a cell style up by name, adding
 * one when the name is not there. SearchCellStyleNo fills searchTable lazily, in name order, and
 * maps a hit back to its child position through orgTblNo. A miss appends a new cellStyle with the
 * next free xfId and returns the new position. SetElementData rewrites count from the child count,
 * but only after a change.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace JalvoRia.Xlsx
{
	///
	/// F:\Office2007-openxml\Schemas_20100530\schemas\openxmlformats.org\spreadsheetml\2006\main\documentation\CT_CellStyles.html
	///
	///	<cellStyles count="4">
	///	    <cellStyle name="通貨 2" xfId="2"/>
	///	    <cellStyle name="標準" xfId="0" builtinId="0"/>
	///	    <cellStyle name="標準 2" xfId="3"/>
	///	    <cellStyle name="標準 3" xfId="1"/>
	///	</cellStyles>
	///

	internal class CT_cellStyles : XlsxBase
	{
		///
		///	要素
		///
		internal XlsxBaseAttr	count;

		///
		///	インスタンス
		///
		internal List<XlsxBase>	searchTable = new List<XlsxBase>();
		/// <summary>
		/// Largest internalxfId seen while filling searchTable. A new style gets this value plus 1.
		/// </summary>
		internal Int32			maxCellStyleId = -1;

		///
		///	コンストラクタ
		///
		public CT_cellStyles()
		{

		}

		///
		///	コンストラクタ
		///
		public CT_cellStyles(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposed == false)
			{
				if(disposing)
				{
					// searchTable is cleared and set to null only on the first explicit dispose.
					// base.Dispose still runs on every call.
					searchTable.Clear();
					searchTable = null;
				}
			}
			base.Dispose(disposing);
		}

		///
		///	属性値の取得。家系図(node)
		///
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);
			//
			//	属性をすべて取得
			//
			XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
			int n = attrs.length;
			for (int j=0 ; j<n ; j++)
			{
				if (attrs.GetItem(j) == false)
					return(false);
				XlsxAttribute attr = attrs.currentItem;
				switch (attr.sName)
				{
					case "count":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref count, attr);		break;
					default:			LearnAttribute(attr.sName, attr.sValue, null, false);	break;
				}
			}

			//
			//	子タグ　(elementフェーズ)
			//
			XlsxNodeList children = new XlsxNodeList((XmlElement)(node.node));
			n = children.length;
			for (int j=0 ; j<n ; j++)
			{
				if (children.GetItem(j, false) == false)
					return (false);
				if (children.currentItem.nodeType == XmlNodeType.Element)
				{
					XlsxNode child = children.currentItem;
					switch (child.sName)
					{
						// Each cellStyle child becomes a CT_cellStyle, whose constructor parses it
						// and builds its key.
						case "cellStyle":		GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_cellStyle>(child);	break;
						default:				AppendDefaultNodeList(child, null);	break;
					}
				}
			}

		    return (true);
		}

		///
		///	要素データのセット
		///
		internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
		{

			// modify is set by SetModify, for example when SearchCellStyleNo adds a style. An
			// unchanged list keeps its parsed count as is.
			if (modify)
			{
				if (this.count == null)
					this.count = new XlsxBaseAttr();
				this.count.value = (GetMainChildCount()).ToString();
			}

			return SetDefaultElementData(domParam, baseElement);
		}


		///
		///	名前からスタイルNoを返す
		///
		internal int SearchCellStyleNo(CellStyleKey	cellStyleKey)
		{
			// The table is refilled only when its size differs from the child count. During the
			// refill each child gets its index as orgTblNo, and maxCellStyleId is raised.
			int		mainNodeListCount = GetMainChildCount();

			if (mainNodeListCount !=  searchTable.Count)
			{
				for (int n=0 ; n<mainNodeListCount ; n++)
				{
					CT_cellStyle cellStyle = (CT_cellStyle)mainNodeList[n];
					cellStyle.orgTblNo = n;

					SortedAddChild(cellStyle, searchTable);

					if (maxCellStyleId < cellStyle.internalxfId)
						maxCellStyleId = cellStyle.internalxfId;
				}
			}
			// A null key still fills the table first, then returns -1.
			if (cellStyleKey == null)
				return -1;

			// This is a throwaway probe carrying the caller's key. ChildCompare compares names
			// only, so xfId, hidden, iLevel and builtinId do not affect the match.
			CT_cellStyle tableStyle = new CT_cellStyle();
			tableStyle.cellStyleKey = cellStyleKey;
			int m = BinarySearch(tableStyle, XlsxBase.SearchMode.FindOnly, searchTable);
			if (m >= 0)
			{
				CT_cellStyle  tmp = (CT_cellStyle)searchTable[m];
				return tmp.orgTblNo;
			}

			//
			//	新規に「ルール」を作る。
			//	<cellStyle name="標準" xfId="0" builtinId="0"/>
			//
			tableStyle = new CT_cellStyle();
			// Example: the children have xfId 2, 0, 3 and 1, so maxCellStyleId is 3. A new name
			// then gets xfId 4 and orgTblNo 4.
			tableStyle.xfId = new XlsxBaseAttr();
			tableStyle.name = new XlsxBaseAttr();
			tableStyle.SetParent(this, "cellStyle");
			maxCellStyleId++;
			tableStyle.internalxfId = maxCellStyleId;
			tableStyle.xfId.value = tableStyle.internalxfId.ToString();
			tableStyle.name.value = cellStyleKey.name;

			tableStyle.orgTblNo = mainNodeListCount;
			tableStyle.LearnAttribute("name", null, tableStyle.name, false);
			tableStyle.LearnAttribute("xfId", null, tableStyle.xfId, false);

			tableStyle.cellStyleKey.xfId = tableStyle.internalxfId;
			tableStyle.cellStyleKey.name = tableStyle.name.value;

			// Optional attributes are written only when the caller's key holds 0 or more. Their
			// default of -1 leaves them out.
			if (cellStyleKey.builtinId >= 0)
			{
				if (tableStyle.builtinId == null)
					tableStyle.builtinId = new XlsxBaseAttr();
				tableStyle.builtinId.value = cellStyleKey.builtinId.ToString();
				tableStyle.LearnAttribute("builtinId", null, tableStyle.builtinId, false);
			}
			if (cellStyleKey.hidden >= 0)
			{
				if (tableStyle.hidden == null)
					tableStyle.hidden = new XlsxBaseAttr();
				tableStyle.hidden.value = cellStyleKey.hidden.ToString();
				tableStyle.LearnAttribute("hidden", null, tableStyle.hidden, false);
			}
			if (cellStyleKey.iLevel >= 0)
			{
				if (tableStyle.iLevel == null)
					tableStyle.iLevel = new XlsxBaseAttr();
				tableStyle.iLevel.value = cellStyleKey.iLevel.ToString();
				tableStyle.LearnAttribute("iLevel", null, tableStyle.iLevel, false);
			}

			// Marking the list as modified makes SetElementData rewrite count.
			SetModify();
			AddChild(tableStyle, -1, null);

			//
			//	常に searchTableのサイズ==子要素数　を保証しなければならないので登録する。
			//	名前、内容がソート項目
			//
			SortedAddChild(tableStyle, searchTable);


			// This is the count before the add, which is the orgTblNo given to the new entry.
			return (mainNodeListCount);
		}

		internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
		{
			CT_cellStyle a = (CT_cellStyle)item1;
			CT_cellStyle b = (CT_cellStyle)item2;
			// An empty name on the left side always sorts after everything else, so such an entry
			// is never found as a match. A null name is treated the same way.
			if (string.IsNullOrEmpty(a.cellStyleKey.name))
				return 1;
			return string.Compare(a.cellStyleKey.name, b.cellStyleKey.name);
		}

	}
}
