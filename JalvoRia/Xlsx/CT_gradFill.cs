/*
 * Parses an element with the flip and rotWithShape attributes and the child elements a:gsLst,
 * a:lin, a:path and a:tileRect into typed fields, from either an XlsxNode or an XmlReader.
 * Children are recognised by their prefixed qualified name, so the same element written under a
 * prefix other than a: goes to the default list instead of its field. Each typed child is built
 * through GET_ELEMNTDATA_MACRO_CHILD_NODE with the field passed by ref, and Dispose later releases
 * those four references.
 */
namespace JalvoRia.Xlsx
{
	internal class CT_gradFill : XlsxBase
	{
		internal XlsxBaseAttr flip;
		internal XlsxBaseAttr rotWithShape;

		internal CT_gsLst gsLst;
		internal CT_lin lin;
		internal CT_path path;
		internal CT_tileRect tileRect;

		public CT_gradFill() { }

		//****************************************************************
		//	CT_gradFill
		//****************************************************************
		public CT_gradFill(
			XlsxNode node,
			XlsxBase p)
		{
			// SetParent comes before GetElementData, so the children built during parsing are
			// created under an object whose parent is already assigned.
			SetParent(p, null);
			GetElementData(node);
		}

		//****************************************************************
		//	CT_gradFill
		//****************************************************************
		public CT_gradFill(
			System.Xml.XmlReader reader,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(reader);
		}

		#region Dispose

		//========================================================================
		//		CT_gradFill.Dispose
		//========================================================================
		protected override void Dispose(bool disposing)
		{
			// Only the four child references are cleared; the attribute fields flip and
			// rotWithShape are left as they are.
			if (!disposed)
			{
				if (disposing)
				{
					gsLst = null;
					lin = null;
					path = null;
					tileRect = null;
				}
			}

			base.Dispose(disposing);
		}
		#endregion Dispose

		#region GetElementData

		//========================================================================
		//	CT_gradFill.GetElementData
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

				// Names match exactly and case-sensitively; for example rotWithShape="1" goes to
				// its field, while an attribute spelled RotWithShape goes to LearnAttribute.
				switch (attr.sName)
				{
				case "flip":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref flip, attr);
					continue;
				case "rotWithShape":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref rotWithShape, attr);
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
				// A failed fetch returns false at once; children before index i have already been
				// built into their fields.
				if (!children.GetItem(i))
					return false;
				if (children.currentItem.nodeType != System.Xml.XmlNodeType.Element)
					continue;
				XlsxNode childNode = children.currentItem;
				// Each case ends in continue so that a recognised child never also reaches
				// AppendDefaultNodeList.
				switch (childNode.sName)
				{
					case "a:gsLst":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_gsLst>(ref gsLst, childNode);
						continue;
					case "a:lin":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_lin>(ref lin, childNode);
						continue;
					case "a:path":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_path>(ref path, childNode);
						continue;
					case "a:tileRect":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_tileRect>(ref tileRect, childNode);
						continue;
				}

				// Any element child outside the four names is kept through the default list.
				AppendDefaultNodeList(childNode);
				continue;
			} // end for each child node

			return true;
		}

		//========================================================================
		//	CT_gradFill.GetElementData - reader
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
					case "flip":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref flip, reader);
						continue;
					case "rotWithShape":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref rotWithShape, reader);
						continue;
					}

					LearnAttribute(reader.Name, reader.Value);
				}
				// MoveToElement puts the reader back on this element, so the IsEmptyElement test
				// below checks the element itself.
				reader.MoveToElement();
			}
			//********************************************************
			//		Children
			//********************************************************
			if (reader.IsEmptyElement)
				return true;
			// Each pass reads one node. After a typed child handler returns, the next Read
			// continues from where that handler left the reader, so the handlers must consume
			// their whole subtree for the EndElement test to mean this element's end.
			while (reader.Read())
			{
				if (reader.NodeType == System.Xml.XmlNodeType.EndElement)
					break;
				if (reader.NodeType != System.Xml.XmlNodeType.Element)
					continue;

				// reader.Name is the qualified name, matched against the same a:-prefixed strings
				// as the node overload, so both input forms fill the same fields.
				switch (reader.Name)
				{
					case "a:gsLst":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_gsLst>(ref gsLst, reader);
						continue;
					case "a:lin":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_lin>(ref lin, reader);
						continue;
					case "a:path":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_path>(ref path, reader);
						continue;
					case "a:tileRect":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_tileRect>(ref tileRect, reader);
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
