/*
 * Holds a sheet's default format properties, such as default column width and row height, outline
 * levels and zero-height flag, each as an optional attribute field. It is filled from either a DOM
 * node or an XmlReader. Both paths put each known attribute into its field, pass unknown
 * attributes to LearnAttribute, and keep every child element as a default node.
 */
using System.Xml;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx
{
	internal class CT_sheetFormatPr: XlsxBase
	{
		/// <summary>
		/// Each field stays null unless its attribute is present.
		/// </summary>
		internal XlsxBaseAttr baseColWidth = null;
		internal XlsxBaseAttr customHeight = null;
		internal XlsxBaseAttr defaultColWidth = null;
		internal XlsxBaseAttr defaultRowHeight = null;
		internal XlsxBaseAttr outlineLevelCol = null;
		internal XlsxBaseAttr outlineLevelRow = null;
		internal XlsxBaseAttr thickBottom = null;
		internal XlsxBaseAttr thickTop = null;
		internal XlsxBaseAttr zeroHeight = null;

		public CT_sheetFormatPr()
		{
		}
		public CT_sheetFormatPr(XlsxNode node,XlsxBase p)
		{
			SetParent(p,null);
			GetElementData(node);
		}
		public CT_sheetFormatPr(XmlReader reader,XlsxBase p)
		{
			SetParent(p,null);
			GetElementData(reader);
		}

		/// <summary>
		/// DOM path: attributes first, then child elements.
		/// </summary>
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);

			XlsxAttributeNodeMap AttrMap= new XlsxAttributeNodeMap(node.node);
			int len = AttrMap.length;
			int i;
			XlsxAttribute attr;
			for(i=0;i<len;i++)
			{
				// Returns false at once on a failed read, so attributes read up to that point stay
				// set.
				if(!AttrMap.GetItem(i))
				{
					return false;
				}
	
				attr=AttrMap.currentItem;
				switch(attr.sName)
				{
					case "baseColWidth":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref baseColWidth,attr);
						break;
					case "customHeight":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref customHeight,attr);
						break;
					case "defaultColWidth":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref defaultColWidth,attr);
						break;
					case "defaultRowHeight":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref defaultRowHeight,attr);
						break;
					case "outlineLevelCol":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref outlineLevelCol,attr);
						break;
					case "outlineLevelRow":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref outlineLevelRow,attr);
						break;
					case "thickBottom":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref thickBottom,attr);
						break;
					case "thickTop":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref thickTop,attr);
						break;
					case "zeroHeight":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref zeroHeight,attr);
						break;
					default:
						LearnAttribute(attr.sName,attr.sValue);
						break;
				}

			}

			XlsxNodeList NodeList = new XlsxNodeList(node.node as XmlElement);
			len = NodeList.length;
			for(i=0;i<len;i++)
			{
				if(!NodeList.GetItem(i,false))
				{
					return false;
				}
				// Only element nodes are kept; text and other node types are skipped.
				if(NodeList.currentItem.nodeType == XmlNodeType.Element)
				{
					AppendDefaultNodeList(NodeList.currentItem,null,-1);
				}
			}
			
			return true;
		}
		/// <summary>
		/// Streaming path: reads attributes, then copies children until the element's end.
		/// </summary>
		internal override bool GetElementData(XmlReader reader)
		{
			SetOriginalNodeName(reader);

			if(reader.HasAttributes)
			{
				int len = reader.AttributeCount;
				int i;
				for (i=0;i<len;i++)
				{
					reader.MoveToAttribute(i);
					switch(reader.Name)
					{
						case "baseColWidth":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref baseColWidth,reader);
							break;
						case "customHeight":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref customHeight,reader);
							break;
						case "defaultColWidth":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref defaultColWidth,reader);
							break;
						case "defaultRowHeight":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref defaultRowHeight,reader);
							break;
						case "outlineLevelCol":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref outlineLevelCol,reader);
							break;
						case "outlineLevelRow":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref outlineLevelRow,reader);
							break;
						case "thickBottom":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref thickBottom,reader);
							break;
						case "thickTop":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref thickTop,reader);
							break;
						case "zeroHeight":
							GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref zeroHeight,reader);
							break;
						default:
							LearnAttribute(reader.Name,reader.Value);
							break;
					}
				}
				// Moves the reader back from the last attribute to the element, so IsEmptyElement
				// and Read act on the element itself.
				reader.MoveToElement();
			}
						
			// A self-closed element has no children, so the reader must not move on.
			if(reader.IsEmptyElement)
			{											
				return true;
			}
			
			while(reader.Read())
			{
				// The first end element is taken as this element's end, so each child's reader
				// must consume its own subtree.
				if(reader.NodeType == XmlNodeType.EndElement)
				{
					return true;
				}else if(reader.NodeType == XmlNodeType.Element)
				{	
					AppendDefaultNodeListXml(reader,null,-1);
				}
			}
			
			return true;
		}
	}
}
