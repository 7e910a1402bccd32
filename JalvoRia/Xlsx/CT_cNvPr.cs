/*
 * Reads an element's id, name, descr and hidden attributes into fields, from either a DOM-style
 * XlsxNode or a forward-only XmlReader. Each constructor calls SetParent first and then the
 * matching GetElementData overload, so parsing runs on an object whose parent is already set. Both
 * overloads send the four known attributes to their fields and every other attribute to
 * LearnAttribute. No child name is matched here, so every element child goes to the default node
 * list.
 */
namespace JalvoRia.Xlsx
{
	internal class CT_cNvPr : XlsxBase
	{
		internal XlsxBaseAttr descr;
		internal XlsxBaseAttr hidden;
		internal XlsxBaseAttr id;
		internal XlsxBaseAttr name;

		internal CT_ext ext;

		public CT_cNvPr() { }

		//****************************************************************
		//	CT_cNvPr
		//****************************************************************
		public CT_cNvPr(
			XlsxNode node,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//****************************************************************
		//	CT_cNvPr
		//****************************************************************
		public CT_cNvPr(
			System.Xml.XmlReader reader,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(reader);
		}

		#region Dispose

		//========================================================================
		//		CT_cNvPr.Dispose
		//========================================================================
		protected override void Dispose(bool disposing)
		{
			// Child references are dropped only on the first call with disposing true, but
			// base.Dispose runs on every call.
			if (!disposed)
			{
				if (disposing)
				{
					ext = null;
				}
			}

			base.Dispose(disposing);
		}
		#endregion Dispose

		#region GetElementData

		//========================================================================
		//	CT_cNvPr.GetElementData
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
				// A failed fetch returns false at once; attributes read before index i stay in
				// their fields, and no children are visited.
				if (!map.GetItem(i))
					return false;
				XlsxAttribute attr = map.currentItem;

				// Matching is on the exact, case-sensitive attribute name, and each case ends in
				// continue so that a recognised attribute is not also passed to LearnAttribute.
				switch (attr.sName)
				{
				case "id":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref id, attr);
					continue;
				case "name":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref name, attr);
					continue;
				case "descr":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref descr, attr);
					continue;
				case "hidden":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref hidden, attr);
					continue;
				}

				// Reached only for names outside the four cases above.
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
				// Text, whitespace and comment nodes are skipped, so only elements reach the
				// default list.
				if (children.currentItem.nodeType != System.Xml.XmlNodeType.Element)
					continue;
				XlsxNode childNode = children.currentItem;

				AppendDefaultNodeList(childNode);
				continue;
			} // end for each child node

			return true;
		}

		//========================================================================
		//	CT_cNvPr.GetElementData - reader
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
					// MoveToAttribute puts the reader on attribute i, so reader.Name and
					// reader.Value refer to that attribute and not to the element.
					reader.MoveToAttribute(i);
					switch (reader.Name)
					{
					case "id":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref id, reader);
						continue;
					case "name":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref name, reader);
						continue;
					case "descr":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref descr, reader);
						continue;
					case "hidden":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref hidden, reader);
						continue;
					}

					LearnAttribute(reader.Name, reader.Value);
				}
				// IsEmptyElement applies to element nodes, so the reader must return to the
				// element first; left on an attribute, an empty element would fall into the read
				// loop below.
				reader.MoveToElement();
			}
			//********************************************************
			//		Children
			//********************************************************
			if (reader.IsEmptyElement)
				return true;
			// For an empty element there is no end tag, and the early return keeps Read from
			// consuming the next sibling. Otherwise the loop runs until the first EndElement it
			// reads, which is taken to be this element's close. That holds only if
			// AppendDefaultNodeListXml leaves the reader at the end of the child it handled.
			while (reader.Read())
			{
				if (reader.NodeType == System.Xml.XmlNodeType.EndElement)
					break;
				if (reader.NodeType != System.Xml.XmlNodeType.Element)
					continue;

				AppendDefaultNodeListXml(reader);
				continue;
			}
			return true;
		}
		#endregion GetElementData
	}
}
