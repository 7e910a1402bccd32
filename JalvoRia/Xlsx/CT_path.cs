/*
 * Parses an element with one recognised attribute, path, and one recognised child, a:fillToRect.
 * That child is built with the CT_tileRect type, so it gets the same b, l, r and t attribute
 * handling as a:tileRect. CT_gradFill reaches this class through its a:path child. The node and
 * reader overloads share names and order: attributes go to fields or LearnAttribute, then children
 * go to fillToRect or the default node list.
 */
namespace JalvoRia.Xlsx
{
	internal class CT_path : XlsxBase
	{
		/// <summary>
		/// Holds the attribute named path, not a child element.
		/// </summary>
		internal XlsxBaseAttr path;

		internal CT_tileRect fillToRect;

		public CT_path() { }

		//****************************************************************
		//	CT_path
		//****************************************************************
		public CT_path(
			XlsxNode node,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//****************************************************************
		//	CT_path
		//****************************************************************
		public CT_path(
			System.Xml.XmlReader reader,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(reader);
		}

		#region Dispose

		//========================================================================
		//		CT_path.Dispose
		//========================================================================
		protected override void Dispose(bool disposing)
		{
			if (!disposed)
			{
				if (disposing)
				{
					// Clears fillToRect on the first call with disposing true; the path attribute
					// field is kept.
					fillToRect = null;
				}
			}

			base.Dispose(disposing);
		}
		#endregion Dispose

		#region GetElementData

		//========================================================================
		//	CT_path.GetElementData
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

				// Only path is mapped to a field; an attribute with any other name goes to
				// LearnAttribute.
				switch (attr.sName)
				{
				case "path":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref path, attr);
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
				// A failed fetch returns false, and fillToRect may already have been built from an
				// earlier child.
				if (!children.GetItem(i))
					return false;
				if (children.currentItem.nodeType != System.Xml.XmlNodeType.Element)
					continue;
				XlsxNode childNode = children.currentItem;
				// fillToRect is the only named child, and the a: prefix must match exactly.
				switch (childNode.sName)
				{
					case "a:fillToRect":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_tileRect>(ref fillToRect, childNode);
						continue;
				}

				AppendDefaultNodeList(childNode);
				continue;
			} // end for each child node

			return true;
		}

		//========================================================================
		//	CT_path.GetElementData - reader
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
					case "path":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref path, reader);
						continue;
					}

					LearnAttribute(reader.Name, reader.Value);
				}
				// Needed so the IsEmptyElement test looks at the element; while positioned on an
				// attribute, it would not report an empty element.
				reader.MoveToElement();
			}
			//********************************************************
			//		Children
			//********************************************************
			if (reader.IsEmptyElement)
				return true;
			// Reads child nodes until the first EndElement, which is treated as the close of this
			// element.
			while (reader.Read())
			{
				if (reader.NodeType == System.Xml.XmlNodeType.EndElement)
					break;
				if (reader.NodeType != System.Xml.XmlNodeType.Element)
					continue;

				switch (reader.Name)
				{
					case "a:fillToRect":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_tileRect>(ref fillToRect, reader);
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
