/*
 * Parses a list element whose only recognised children are a:gs elements. Each one is handed to
 * GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_gs> rather than to a single field, so the element has no
 * per-child fields. It keeps none of its own attributes either: every attribute goes to
 * LearnAttribute. Dispose has no references of its own to release and passes straight on to the
 * base class.
 */
namespace JalvoRia.Xlsx
{
	internal class CT_gsLst : XlsxBase
	{
		public CT_gsLst() { }

		//****************************************************************
		//	CT_gsLst
		//****************************************************************
		public CT_gsLst(
			XlsxNode node,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//****************************************************************
		//	CT_gsLst
		//****************************************************************
		public CT_gsLst(
			System.Xml.XmlReader reader,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(reader);
		}

		#region Dispose

		//========================================================================
		//		CT_gsLst.Dispose
		//========================================================================
		protected override void Dispose(bool disposing)
		{
			if (!disposed)
			{
				if (disposing)
				{
				}
			}

			base.Dispose(disposing);
		}
		#endregion Dispose

		#region GetElementData

		//========================================================================
		//	CT_gsLst.GetElementData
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
				// A failed fetch returns false before any child is read.
				if (!map.GetItem(i))
					return false;
				XlsxAttribute attr = map.currentItem;

				// No attribute name is recognised here, so every attribute is passed to
				// LearnAttribute whatever its name.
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
				if (children.currentItem.nodeType != System.Xml.XmlNodeType.Element)
					continue;
				XlsxNode childNode = children.currentItem;
				// a:gs children are passed in document order; for example, three a:gs children
				// give three calls to the array helper, and other elements go to the default list.
				switch (childNode.sName)
				{
					case "a:gs":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_gs>(childNode);
						continue;
				}

				AppendDefaultNodeList(childNode);
				continue;
			} // end for each child node

			return true;
		}

		//========================================================================
		//	CT_gsLst.GetElementData - reader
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
					// Attributes are visited by index from 0 to AttributeCount - 1.
					LearnAttribute(reader.Name, reader.Value);
				}
				// MoveToElement is needed so that IsEmptyElement below tests the list element and
				// not its last attribute.
				reader.MoveToElement();
			}
			//********************************************************
			//		Children
			//********************************************************
			if (reader.IsEmptyElement)
				return true;
			// For a non-empty list, Read moves through the children until the list's own
			// EndElement.
			while (reader.Read())
			{
				if (reader.NodeType == System.Xml.XmlNodeType.EndElement)
					break;
				if (reader.NodeType != System.Xml.XmlNodeType.Element)
					continue;

				switch (reader.Name)
				{
					case "a:gs":
						GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_gs>(reader);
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
