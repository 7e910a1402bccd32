/*
 * Parses an element with the pos and corresponds attributes and the colour children a:hslClr,
 * a:prstClr, a:schemeClr, a:scrgbClr, a:srgbClr and a:sysClr, each routed to its own field.
 * CT_gsLst creates an instance for each a:gs child it meets. Five of the six colour elements are
 * parsed with the CT_schemeClr type; only a:scrgbClr uses CT_scrgbClr. The node and reader
 * overloads match identical names, so both input forms fill the same fields.
 */
namespace JalvoRia.Xlsx
{
	internal class CT_gs : XlsxBase
	{
		/// <summary>
		/// Holds the raw pos attribute as an XlsxBaseAttr; this class does no numeric parsing of
		/// it.
		/// </summary>
		internal XlsxBaseAttr pos;
		internal XlsxBaseAttr corresponds;

		internal CT_schemeClr hslClr;
		internal CT_schemeClr prstClr;
		internal CT_schemeClr schemeClr;
		internal CT_scrgbClr scrgbClr;
		internal CT_schemeClr srgbClr;
		internal CT_schemeClr sysClr;
		public CT_gs() { }

		//****************************************************************
		//	CT_gs
		//****************************************************************
		public CT_gs(
			XlsxNode node,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//****************************************************************
		//	CT_gs
		//****************************************************************
		public CT_gs(
			System.Xml.XmlReader reader,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(reader);
		}

		#region Dispose

		//========================================================================
		//		CT_gs.Dispose
		//========================================================================
		protected override void Dispose(bool disposing)
		{
			// All six colour references are released on the first call with disposing true; pos
			// and corresponds are not touched.
			if (!disposed)
			{
				if (disposing)
				{
					hslClr = null;
					prstClr = null;
					schemeClr = null;
					scrgbClr = null;
					srgbClr = null;
					sysClr = null;
				}
			}

			base.Dispose(disposing);
		}
		#endregion Dispose

		#region GetElementData

		//========================================================================
		//	CT_gs.GetElementData
		//========================================================================
		internal override bool GetElementData(
			XlsxNode node)
		{
			SetOriginalNodeName(node);

			//********************************************************
			//		Attributes
			//********************************************************

			XlsxAttributeNodeMap map =
				new XlsxAttributeNodeMap(node.node);

			int mapLength = map.length;
			int i;
			for (i = 0; i < mapLength; i++)
			{
				if (!map.GetItem(i))
					return false;
				XlsxAttribute attr = map.currentItem;

				// pos and corresponds are the only attributes kept as fields; any other name goes
				// on to LearnAttribute.
				switch (attr.sName)
				{
				case "pos":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref pos, attr);
					continue;
				case "corresponds":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref corresponds, attr);
					continue;
				}

				LearnAttribute(attr.sName, attr.sValue);
			} // end for each attribute

			//********************************************************
			//		Children
			//********************************************************
			XlsxNodeList children = new XlsxNodeList(node.node);

			mapLength = children.length;
			for (i = 0; i < mapLength; i++)
			{
				if (!children.GetItem(i))
					return false;
				// Non-element nodes, such as whitespace between colour elements, are skipped
				// before the name switch.
				if (children.currentItem.nodeType != System.Xml.XmlNodeType.Element)
					continue;
				XlsxNode childNode = children.currentItem;
				// Nothing here picks one colour over another. For example, a:schemeClr followed by
				// a:srgbClr leaves both the schemeClr and srgbClr fields set.
				switch (childNode.sName)
				{
					case "a:hslClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_schemeClr>(ref hslClr, childNode);
						continue;
					case "a:prstClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_schemeClr>(ref prstClr, childNode);
						continue;
					case "a:schemeClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_schemeClr>(ref schemeClr, childNode);
						continue;
					case "a:scrgbClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_scrgbClr>(ref scrgbClr, childNode);
						continue;
					case "a:srgbClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_schemeClr>(ref srgbClr, childNode);
						continue;
					case "a:sysClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_schemeClr>(ref sysClr, childNode);
						continue;
				}

				AppendDefaultNodeList(childNode);
				continue;
			} // end for each child node

			return true;
		}

		//========================================================================
		//	CT_gs.GetElementData - reader
		//========================================================================
		internal override bool GetElementData(
			System.Xml.XmlReader reader)
		{
			SetOriginalNodeName(reader);

			//********************************************************
			//		Attributes
			//********************************************************
			if (reader.HasAttributes)
			{
				int attributesLength = reader.AttributeCount;

				int i;
				for (i = 0; i < attributesLength; i++)
				{
					reader.MoveToAttribute(i);
					switch (reader.Name)
					{
					case "pos":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref pos, reader);
						continue;
					case "corresponds":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref corresponds, reader);
						continue;
					}

					LearnAttribute(reader.Name, reader.Value);
				}
				// Returns to the start tag so the empty-element check and the first Read work from
				// the element and not from an attribute.
				reader.MoveToElement();
			}
			//********************************************************
			//		Children
			//********************************************************
			if (reader.IsEmptyElement)
				return true;
			// The loop ends at the first EndElement read here, which must be this element's close
			// tag.
			while (reader.Read())
			{
				if (reader.NodeType == System.Xml.XmlNodeType.EndElement)
					break;
				if (reader.NodeType != System.Xml.XmlNodeType.Element)
					continue;

				// Uses the same six names as the node overload; any unlisted element goes to
				// AppendDefaultNodeListXml.
				switch (reader.Name)
				{
					case "a:hslClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_schemeClr>(ref hslClr, reader);
						continue;
					case "a:prstClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_schemeClr>(ref prstClr, reader);
						continue;
					case "a:schemeClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_schemeClr>(ref schemeClr, reader);
						continue;
					case "a:scrgbClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_scrgbClr>(ref scrgbClr, reader);
						continue;
					case "a:srgbClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_schemeClr>(ref srgbClr, reader);
						continue;
					case "a:sysClr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_schemeClr>(ref sysClr, reader);
						continue;
				}

				AppendDefaultNodeListXml(reader);
				continue;
			}
			return true;
		}
		#endregion GetElementData
	}
}
