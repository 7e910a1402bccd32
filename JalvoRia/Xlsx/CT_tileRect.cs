/*
 * Reads an element made only of attributes. The attributes b, l, r and t go to fields of the same
 * names, and any other attribute goes to LearnAttribute. The type serves both a:tileRect under
 * CT_gradFill and a:fillToRect under CT_path. Neither overload visits children, and there is no
 * Dispose override because no child references are held.
 */
namespace JalvoRia.Xlsx
{
	internal class CT_tileRect : XlsxBase
	{
		internal XlsxBaseAttr b;
		internal XlsxBaseAttr l;
		internal XlsxBaseAttr r;
		internal XlsxBaseAttr t;

		public CT_tileRect() { }

		//****************************************************************
		//	CT_tileRect
		//****************************************************************
		public CT_tileRect(
			XlsxNode node,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(node);
		}

		//****************************************************************
		//	CT_tileRect
		//****************************************************************
		public CT_tileRect(
			System.Xml.XmlReader reader,
			XlsxBase p)
		{
			SetParent(p, null);
			GetElementData(reader);
		}

		#region GetElementData

		//========================================================================
		//	CT_tileRect.GetElementData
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

				// An absent attribute leaves its field unchanged, which is null on a freshly
				// constructed object; for example, <a:tileRect l="0"/> sets only l.
				switch (attr.sName)
				{
				case "b":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref b, attr);
					continue;
				case "l":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref l, attr);
					continue;
				case "r":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r, attr);
					continue;
				case "t":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref t, attr);
					continue;
				}

				LearnAttribute(attr.sName, attr.sValue);
			} // end for each attribute

			// Children are not examined, so nested elements are neither kept nor passed to the
			// default list.
			return true;
		}

		//========================================================================
		//	CT_tileRect.GetElementData - reader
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
					case "b":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref b, reader);
						continue;
					case "l":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref l, reader);
						continue;
					case "r":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r, reader);
						continue;
					case "t":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref t, reader);
						continue;
					}

					LearnAttribute(reader.Name, reader.Value);
				}
				// The reader ends on this element's start tag. Since no Read follows, any content
				// of a non-empty element is left for the caller.
				reader.MoveToElement();
			}
			return true;
		}
		#endregion GetElementData
	}
}
