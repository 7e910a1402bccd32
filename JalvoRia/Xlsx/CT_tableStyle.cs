/*
 * Parses the tableStyles list and its tableStyle children into attribute fields. Unknown
 * attributes are passed to LearnAttribute, and unknown child elements go to the default node list.
 * CT_tableStyles.SetElementData rewrites count from the number of children, but only after a
 * modification. A searchTable list is kept and emptied when disposed.
 */
using System.Collections.Generic;
using System.Xml;

namespace JalvoRia.Xlsx
{
	//
	//	F:\Office2007-openxml\Schemas_20100530\schemas\openxmlformats.org\spreadsheetml\2006\main\documentation\CT_TableStyle.html
	//
	internal class CT_tableStyle : XlsxBase
	{
		//
		//	属性
		//
		internal XlsxBaseAttr	dxfId;
		/// <summary>
		/// These fields are filled only from attributes present on the element. Absent ones stay
		/// null.
		/// </summary>
		internal XlsxBaseAttr	size;
		internal XlsxBaseAttr	type;


		internal int		orgTblNo = -1;			//	元のタグ表の位置。修正なければ、＝＝子タグ配列<dxf>.添え字　になる。
													//	sortの位置	＝＝＞　元の位置

		//
		//	コンストラクタ
		//
		public CT_tableStyle()
		{

		}

		//
		//	コンストラクタ
		//
		public CT_tableStyle(XlsxNode node, XlsxBase p)
		{
			// Parsing runs right after the parent is set, so the attribute fields are filled once
			// the constructor returns.
			SetParent(p, null);
			GetElementData(node);
		}

		//
		//	属性値の取得。家系図(node)
		//
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);
			//
			//	属性をすべて取得
			//
			XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
			// A failed attribute fetch ends parsing with false. Child elements of a tableStyle are
			// not walked by this method.
			var n = attrs.length;
			for(var j=0 ; j<n ; j++)
			{
				if(attrs.GetItem(j) == false)
					return(false);
				XlsxAttribute attr = attrs.currentItem;
				switch (attr.sName)
				{
					case "dxfId":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref dxfId, attr);		break;
					case "size":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref size, attr);		break;
					case "type":			GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref type, attr);		break;
					default:			LearnAttribute(attr.sName, attr.sValue, null, false);	break;
				}
			}

		    return (true);
		}
	}

	//
	//	F:\Office2007-openxml\Schemas_20100530\schemas\openxmlformats.org\spreadsheetml\2006\main\documentation\CT_TableStyles.html
	//
	//	<tableStyles count="1" defaultPivotStyle="PivotStyleLight16" defaultTableStyle="TableStyleMedium2">
	//	    <tableStyle count="1" name="TableStyleMedium2">
	//	        <tableStyleElement type="wholeTable" dxfId="1"/>		0
	//	        <tableStyleElement type="headerRow" dxfId="2"/>			1
	//	        <tableStyleElement type="totalRow" dxfId="3"/>				2
	//	        <tableStyleElement type="firstColumn" dxfId="0"/>		3
	//	        <tableStyleElement type="lastColumn" dxfId="0"/>		4
	//	        <tableStyleElement type="firstRowStripe" dxfId="4"/>	5
	//	        <tableStyleElement type="secondRowStripe" dxfId="0"/>
	//	        <tableStyleElement type="firstColumnStripe" dxfId="0"/>	6
	//	        <tableStyleElement type="secondColumnStripe" dxfId="0"/>
	//	    </tableStyle>
	//	</tableStyles>
	//

	internal class CT_tableStyles : XlsxBase
	{
		//
		//	要素
		//
		internal XlsxBaseAttr	count;
		/// <summary>
		/// Both defaults keep their attribute text as parsed.
		/// </summary>
		internal XlsxBaseAttr	defaultPivotStyle;
		internal XlsxBaseAttr	defaultTableStyle;

		//
		//	インスタンス
		//
		internal List<XlsxBase>	searchTable = new List<XlsxBase>();

		//
		//	コンストラクタ
		//
		public CT_tableStyles()
		{

		}

		//
		//	コンストラクタ
		//
		public CT_tableStyles(XlsxNode node, XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		/// <summary>
		/// searchTable is cleared and dropped only on the first explicit dispose. base.Dispose runs
		/// on every call.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposed == false)
			{
				if(disposing)
				{
					searchTable.Clear();
					searchTable = null;
				}
			}
			base.Dispose(disposing);
		}

		//
		//	属性値の取得。家系図(node)
		//
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);
			//
			//	属性をすべて取得
			//
			XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
			int n = attrs.length;
			for(int j=0 ; j<n ; j++)
			{
				if(attrs.GetItem(j) == false)
					return(false);
				XlsxAttribute attr = attrs.currentItem;
				switch (attr.sName)
				{
					case "count":					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref count, attr);				break;
					case "defaultPivotStyle":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref defaultPivotStyle, attr);	break;
					case "defaultTableStyle":		GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref defaultTableStyle, attr);	break;
					default:			LearnAttribute(attr.sName, attr.sValue, null, false);	break;
				}
			}

			//
			//	子タグ　(elementフェーズ)
			//
			XlsxNodeList children = new XlsxNodeList((XmlElement)(node.node));
			n = children.length;
			for(int j=0 ; j<n ; j++)
			{
				if(children.GetItem(j, false) == false)
					return(false);
				// Only element nodes are dispatched. Each tableStyle child becomes a CT_tableStyle
				// that parses itself in its constructor.
				if(children.currentItem.nodeType == XmlNodeType.Element)
				{
					XlsxNode child = children.currentItem;
					switch (child.sName)
					{
						case "tableStyle":	GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_tableStyle>(child);		break;
						default:					AppendDefaultNodeList(child, null);				break;
					}
				}
			}

			return (true);
		}

		//
		//	要素データのセット
		//
		internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
		{
			// After a change, count is set to GetMainChildCount, creating the attribute when it
			// was missing. An unmodified list keeps its parsed count.
			if (modify)
			{
				if (count == null)
					count = new XlsxBaseAttr();
				this.count.value = (GetMainChildCount()).ToString();
			}

			return SetDefaultElementData(domParam, baseElement);
		}

		internal int SearchTableStyleNo(string s)
		{
			return 0;
		}

		internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
		{
			return (0);
		}
	}
}
