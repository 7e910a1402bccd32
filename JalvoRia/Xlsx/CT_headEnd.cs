/*
 * Reads the type, w and len attributes of a line-end element into typed fields, from either an
 * XlsxNode tree or an XmlReader. CT_ln builds this same type for both its head end and its tail
 * end. Only attributes are read.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
	internal class CT_headEnd : XlsxBase
	{
		//attributes
		internal XlsxBaseAttr type;
		internal XlsxBaseAttr w;
		internal XlsxBaseAttr len;

		//constructors
		//----------------------------------------------------------------------
		public CT_headEnd() : base()
		{
		} //v10
		//----------------------------------------------------------------------
		public CT_headEnd(XlsxNode node, XlsxBase p)
			: base()
		{
			// The parent link is set before parsing. The bool that GetElementData returns is
			// ignored, so a failed read still leaves a constructed, partly filled object.
			SetParent(p, null);
			GetElementData(node);
		} //v10
		//----------------------------------------------------------------------
		public CT_headEnd(XmlReader reader, XlsxBase p)
			: base()
		{
			SetParent(p, null);
			GetElementData(reader);
		} //v10

		//methods
		//----------------------------------------------------------------------
		internal override bool GetElementData(XlsxNode node)
		{
			SetOriginalNodeName(node);
			//attributes
			XlsxAttributeNodeMap attrList = new XlsxAttributeNodeMap(node.node);
			int attrNodeCount = attrList.length;
			for(int i = 0; i < attrNodeCount; ++i)
			{
				// If an attribute cannot be fetched, the method returns false at once, and fields
				// set from earlier attributes keep their values.
				if (attrList.GetItem(i) == false)
					return false;
				XlsxAttribute attr = attrList.currentItem;
				switch(attr.sName)
				{
					case "type":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref type, attr);
						break;
					case "w":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref w, attr);
						break;
					case "len":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref len, attr);
						break;
					default:
					    LearnAttribute(attr.sName, attr.sValue, null, false, -1);
						break;
				}
			}
			return true;
		}
		//----------------------------------------------------------------------
		internal override bool GetElementData(XmlReader reader)
		{
			SetOriginalNodeName(reader);
			//attributes
			if (reader.HasAttributes)
			{
				int attrNodeCount = reader.AttributeCount;
				for(int i = 0; i < attrNodeCount; ++i)
				{
					reader.MoveToAttribute(i);
					switch(reader.Name)
					{
						case "type":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref type, reader);
							break;
						case "w":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref w, reader);
							break;
						case "len":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref len, reader);
							break;
						default:
						    LearnAttribute(reader.Name, reader.Value, null, false, -1);
							break;
					}
				}
				// MoveToAttribute left the reader on the last attribute, and MoveToElement puts it
				// back on the element, where the caller continues.
				reader.MoveToElement();
			}
			return true;
		}
	} //class: CT_headEnd
} //namespace JalvoRia.Xlsx
