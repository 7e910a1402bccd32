/*
 * Parses a container element whose one recognised child, xdr:cNvPr, is built as CT_cNvPr into the
 * cNvPr field. Other element children go to the default node list, and every attribute goes to
 * LearnAttribute. Both overloads run in the same order: all attributes first, then the children.
 * The xdr: prefix is part of the match, unlike the a:-prefixed names the other classes here look
 * for.
 */
namespace JalvoRia.Xlsx
{
	internal class CT_nvGrpSpPr : XlsxBase
	{

		internal CT_cNvPr cNvPr;

		public CT_nvGrpSpPr() { }

		//****************************************************************
		//	CT_nvGrpSpPr
		//****************************************************************
		public CT_nvGrpSpPr(
			XlsxNode node,
			XlsxBase p)
		{
			// The parent link is set first; parsing then fills cNvPr from the node.
			SetParent(p, null);
			GetElementData(node);
		}

		//****************************************************************
		//	CT_nvGrpSpPr
		//****************************************************************
		public CT_nvGrpSpPr(
			System.Xml.XmlReader reader,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(reader);
		}

		#region Dispose

		//========================================================================
		//		CT_nvGrpSpPr.Dispose
		//========================================================================
		protected override void Dispose(bool disposing)
		{
			// Only the cNvPr reference is released, and only on the first call with disposing
			// true.
			if (!disposed)
			{
				if (disposing)
				{
					cNvPr = null;
				}
			}

			base.Dispose(disposing);
		}
		#endregion Dispose

		#region GetElementData

		//========================================================================
		//	CT_nvGrpSpPr.GetElementData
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

				// No attribute is mapped to a field here, so each one goes to LearnAttribute.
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
				// A second xdr:cNvPr child would be passed to the same ref field, cNvPr, as the
				// first one.
				switch (childNode.sName)
				{
					case "xdr:cNvPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cNvPr>(ref cNvPr, childNode);
						continue;
				}

				AppendDefaultNodeList(childNode);
				continue;
			} // end for each child node

			return true;
		}

		//========================================================================
		//	CT_nvGrpSpPr.GetElementData - reader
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
					LearnAttribute(reader.Name, reader.Value);
				}
				// Puts the reader back on the element so IsEmptyElement reflects this element and
				// not an attribute.
				reader.MoveToElement();
			}
			//********************************************************
			//		Children
			//********************************************************
			if (reader.IsEmptyElement)
				return true;
			while (reader.Read())
			{
				if (reader.NodeType == System.Xml.XmlNodeType.EndElement)
					break;
				if (reader.NodeType != System.Xml.XmlNodeType.Element)
					continue;

				// The match uses the qualified name, so a cNvPr element written under a prefix
				// other than xdr: goes to AppendDefaultNodeListXml.
				switch (reader.Name)
				{
					case "xdr:cNvPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_cNvPr>(ref cNvPr, reader);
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
