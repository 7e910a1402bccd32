/*
 * Holds a dash-preset element whose one known attribute, val, is parsed into a typed field from
 * either an XlsxNode or an XmlReader. Other attributes are routed to LearnAttribute. CT_ln both
 * parses this type and builds it through CreatePrstDash.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
	internal class CT_prstDash : XlsxBase
	{
		//attributes
		internal XlsxBaseAttr val;

		//constructors
		//----------------------------------------------------------------------
		public CT_prstDash() : base()
		{
		} //v10
		//----------------------------------------------------------------------
		public CT_prstDash(XlsxNode node, XlsxBase p)
			: base()
		{
			// The parent is set first, and the bool returned by the parse is discarded.
			SetParent(p, null);
			GetElementData(node);
		} //v10
		//----------------------------------------------------------------------
		public CT_prstDash(XmlReader reader, XlsxBase p)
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
				// The parse returns false on the first attribute that cannot be fetched, and val
				// stays set if it was read before that point.
				if (attrList.GetItem(i) == false)
					return false;
				XlsxAttribute attr = attrList.currentItem;
				switch(attr.sName)
				{
					case "val":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref val, attr);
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
						case "val":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref val, reader);
							break;
						default:
						    LearnAttribute(reader.Name, reader.Value, null, false, -1);
							break;
					}
				}
				// This returns the reader from the last attribute to the element, so the caller
				// continues reading from the element itself.
				reader.MoveToElement();
			}
			return true;
		}
	} //class: CT_prstDash
} //namespace JalvoRia.Xlsx
