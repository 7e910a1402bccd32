/*
 * Builds from an XlsxNode only. The attributes b, g and r go to fields of the same names, and an
 * a:alpha child is parsed as CT_shade into alpha. Any other attribute reaches LearnAttribute and
 * any other element child reaches the default node list; Dispose releases alpha.
 */
namespace JalvoRia.Xlsx
{
	internal class CT_scrgbClr : XlsxBase
	{
		internal XlsxBaseAttr b;
		internal XlsxBaseAttr g;
		internal XlsxBaseAttr r;

		internal CT_shade alpha;

		public CT_scrgbClr() { }

		//****************************************************************
		//	CT_scrgbClr
		//****************************************************************
		public CT_scrgbClr(
			XlsxNode node,
			XlsxBase p)
		{
			// SetParent runs before GetElementData, so the object already has its parent while its
			// alpha child is built.
			SetParent(p, null);
			GetElementData(node);
		}

		#region Dispose

		//========================================================================
		//		CT_scrgbClr.Dispose
		//========================================================================
		protected override void Dispose(bool disposing)
		{
			if (!disposed)
			{
				if (disposing)
				{
					alpha = null;
				}
			}

			base.Dispose(disposing);
		}
		#endregion Dispose

		#region GetElementData

		//========================================================================
		//	CT_scrgbClr.GetElementData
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

				// Names match exactly and case-sensitively; for example, r="50000" fills the r
				// field, while an attribute named R would go to LearnAttribute.
				switch (attr.sName)
				{
				case "b":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref b, attr);
					continue;
				case "g":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref g, attr);
					continue;
				case "r":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r, attr);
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
				// A failed fetch returns false, and b, g and r may already be set from the
				// attribute pass.
				if (!children.GetItem(i))
					return false;
				if (children.currentItem.nodeType != System.Xml.XmlNodeType.Element)
					continue;
				XlsxNode childNode = children.currentItem;
				// Only a:alpha is typed, and it is held as CT_shade; every other element child
				// goes to the default list.
				switch (childNode.sName)
				{
					case "a:alpha":
						GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_shade>(ref alpha, childNode);
						continue;
				}

				AppendDefaultNodeList(childNode);
				continue;
			} // end for each child node

			return true;
		}
		#endregion GetElementData
	}
}
