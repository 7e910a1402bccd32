/*
 * Reads an element made only of attributes: ang and scaled go to fields, and any other attribute
 * goes to LearnAttribute. Neither overload looks at child nodes. With no child references to
 * release, the class keeps the base Dispose.
 */
namespace JalvoRia.Xlsx
{
	internal class CT_lin : XlsxBase
	{
		internal XlsxBaseAttr ang;
		internal XlsxBaseAttr scaled;

		public CT_lin() { }

		//****************************************************************
		//	CT_lin
		//****************************************************************
		public CT_lin(
			XlsxNode node,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//****************************************************************
		//	CT_lin
		//****************************************************************
		public CT_lin(
			System.Xml.XmlReader reader,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(reader);
		}

		#region GetElementData

		//========================================================================
		//	CT_lin.GetElementData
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

				// Exact-name match. For example, ang="5400000" lands in the ang field as an
				// XlsxBaseAttr, and its value is not converted here.
				switch (attr.sName)
				{
				case "ang":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref ang, attr);
					continue;
				case "scaled":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref scaled, attr);
					continue;
				}

				LearnAttribute(attr.sName, attr.sValue);
			} // end for each attribute

			// Returns true without walking children, so any child element is neither stored nor
			// passed to the default list.
			return true;
		}

		//========================================================================
		//	CT_lin.GetElementData - reader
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
					case "ang":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref ang, reader);
						continue;
					case "scaled":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref scaled, reader);
						continue;
					}

					LearnAttribute(reader.Name, reader.Value);
				}
				// No Read follows, so the reader stays on this element's start tag, and any
				// content inside a non-empty element is left for the caller's reading loop.
				reader.MoveToElement();
			}
			return true;
		}
		#endregion GetElementData
	}
}
