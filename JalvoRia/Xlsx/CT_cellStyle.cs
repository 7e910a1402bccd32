/*
 * Reads the attributes of one cellStyle element into XlsxBaseAttr fields. It then copies them as
 * plain values into a CellStyleKey. CT_cellStyles sorts and searches its children by that key, and
 * ChildCompare there uses only the key's name.
 */
using System;

namespace JalvoRia.Xlsx
{
	///
	/// F:\Office2007-openxml\Schemas_20100530\schemas\openxmlformats.org\spreadsheetml\2006\main\documentation\CT_CellStyle.html
	///
	internal class CellStyleKey
	{
		internal string	name;
		/// <summary>
		/// -1 means the value was not given. SearchCellStyleNo writes builtinId, hidden and iLevel
		/// as attributes only when they are 0 or more.
		/// </summary>
		internal int	xfId = -1;
		internal int	builtinId = -1;
		internal int	hidden = -1;
		internal int	iLevel = -1;

		public CellStyleKey()
		{

		}
	};

	internal class CT_cellStyle : XlsxBase
	{
		//	element = cellStyle

		///
		///	属性
		///
		internal XlsxBaseAttr	hidden;
		internal XlsxBaseAttr	iLevel;
		internal XlsxBaseAttr	name;
		internal XlsxBaseAttr	xfId;
		internal XlsxBaseAttr	builtinId;

		///
		///	インスタンス
		///
		internal	int			orgTblNo = -1;			//	元のタグ表の位置。修正なければ、＝＝子タグ配列<cellStyle>.添え字　になる。
														//	sortの位置	＝＝＞　元の位置
		internal	int			internalxfId = 0;
		/// <summary>
		/// The constructors always create the key, so GetElementData and ChildCompare can use it
		/// without a null check.
		/// </summary>
		internal	CellStyleKey	cellStyleKey;

		///
		///	コンストラクタ
		///
		public CT_cellStyle()
		{
			cellStyleKey = new CellStyleKey();
		}

		///
		///	コンストラクタ
		///
		public CT_cellStyle(XlsxNode node, XlsxBase p)
		{
			cellStyleKey = new CellStyleKey();

			SetParent(p, null);
			GetElementData(node);
		}

		///
		///	属性値の取得。家系図(node)
		///
		internal override bool GetElementData(XlsxNode node)
		{
			//
			//	名前の保持
			//
			SetOriginalNodeName(node);

			//
			//	属性をすべて取得
			//
			XlsxAttributeNodeMap	attrs = new XlsxAttributeNodeMap(node.node);
			int n = attrs.length;
			for (int j=0 ; j<n ; j++)
			{
				// A failed attribute fetch returns false before the search key is built, so the
				// key keeps its -1 and null defaults.
				if (attrs.GetItem(j) == false)
					return (false);
				XlsxAttribute attr = attrs.currentItem;
				switch (attr.sName)
				{
					case "name":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref name, attr);			break;
					case "xfId":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref xfId, attr);			break;
					case "builtinId":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref builtinId, attr);		break;
					case "hidden":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref hidden, attr);			break;
					case "iLevel":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref iLevel, attr);			break;
					default:				LearnAttribute(attr.sName, attr.sValue, null, false);	break;
				}
			}

			//
			//	検索用データの作成
			//
			if (XlsxBaseAttr.IsValid(xfId))
				Int32.TryParse(xfId.value, out internalxfId);
			// internalxfId stays 0 when xfId is absent, and Int32.TryParse writes 0 when the text
			// is not a number. So after parsing, the key's xfId is 0 or more, never -1.
			cellStyleKey.xfId = internalxfId;
			if (XlsxBaseAttr.IsValid(name))
				cellStyleKey.name = name.value;
			// An unparseable hidden, iLevel or builtinId becomes 0 through TryParse, not -1. Only
			// a missing attribute leaves -1.
			if (XlsxBaseAttr.IsValid(hidden))
				Int32.TryParse(hidden.value, out cellStyleKey.hidden);
			if (XlsxBaseAttr.IsValid(iLevel))
				Int32.TryParse(iLevel.value, out cellStyleKey.iLevel);
			if (XlsxBaseAttr.IsValid(builtinId))
				Int32.TryParse(builtinId.value, out cellStyleKey.builtinId);

			return (true);
		}
	}
}
