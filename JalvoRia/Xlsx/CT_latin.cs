/*
 * Reads a font element's typeface, pitchFamily and charset attributes from an XlsxNode into typed
 * fields. Any other attribute goes to LearnAttribute by raw name and value, and CT_rPr uses this
 * type for both its a:latin and a:ea children.
 */
namespace JalvoRia.Xlsx
{
	internal class CT_latin : XlsxBase
	{
		//attributes
		internal XlsxBaseAttr typeface;
		internal XlsxBaseAttr pitchFamily;
		internal XlsxBaseAttr charset;

		//constructors
		//----------------------------------------------------------------------
		public CT_latin() : base()
		{
		} //v10
		//----------------------------------------------------------------------
		public CT_latin(XlsxNode node, XlsxBase p)
			: base()
		{
			SetParent(p, null);
			GetElementData(node);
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
				// A failed fetch ends the parse with false and keeps the attributes already read,
				// and the constructor ignores that result.
				if (attrList.GetItem(i) == false)
					return false;
				XlsxAttribute attr = attrList.currentItem;
				switch(attr.sName)
				{
					case "typeface":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref typeface, attr);
						break;
					case "pitchFamily":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref pitchFamily, attr);
						break;
					case "charset":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref charset, attr);
						break;
					default:
					    LearnAttribute(attr.sName, attr.sValue, null, false, -1);
						break;
				}
			}
			return true;
		}
	} //class: CT_latin
} //namespace JalvoRia.Xlsx
