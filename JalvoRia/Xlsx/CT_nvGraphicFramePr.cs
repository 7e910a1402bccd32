/*
 * Loads the non-visual wrapper of a graphic frame. The frame-specific properties and the shared
 * non-visual properties are held as typed children. Every attribute is learned generically, and
 * any other child element goes to the default node list. The node-tree loader and the XmlReader
 * loader share this routing, and the parsing constructors run one of them right after the parent
 * is set.
 */
namespace JalvoRia.Xlsx {
using System.Xml;

	// CT_nvGraphicFramePr
	internal class CT_nvGraphicFramePr: XlsxBase {
		internal      CT_cNvGraphicFramePr	cNvGraphicFramePr;
		internal      CT_cNvPr	cNvPr;

		public CT_nvGraphicFramePr() {
		}

		public CT_nvGraphicFramePr(XlsxNode node, XlsxBase p) {
			SetParent(p);
			GetElementData(node);
		}

		public CT_nvGraphicFramePr(XmlReader reader, XlsxBase p) {
			SetParent(p);
			GetElementData(reader);
		}

		protected override void Dispose(bool disposing) {
			if (!disposed) {
				if (disposing) {
					cNvGraphicFramePr = null;
					cNvPr = null;
				}
			}
			base.Dispose(disposing);
		}

		internal override bool GetElementData(XlsxNode node) {
			SetOriginalNodeName(node);
			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
			int nodesCount = attrMap.length;
			for (int i = 0; i < nodesCount; i++) {
				if (!attrMap.GetItem(i)) return false;
				LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
			}
			XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
			nodesCount = nodeList.length;
			for (int i = 0; i < nodesCount; i++) {
				// Stops with false if a child cannot be fetched; the fields filled so far stay in
				// place.
				if (!nodeList.GetItem(i, false)) return false;
				if (nodeList.currentItem.nodeType == XmlNodeType.Element) {
					XlsxNode N = nodeList.currentItem;
					switch (N.sName) {
					case "xdr:cNvGraphicFramePr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref cNvGraphicFramePr, N);
						break;
					case "xdr:cNvPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref cNvPr, N);
						break;
					default:
						AppendDefaultNodeList(N);
						break;
					}
				}
			}
			return true;
		}

		internal override bool GetElementData(XmlReader reader) {
			SetOriginalNodeName(reader);
			if (reader.HasAttributes) {
				int attrCount = reader.AttributeCount;
				for (int i = 0; i < attrCount; i++) {
					reader.MoveToAttribute(i);
					LearnAttribute(reader.Name, reader.Value, null, false);
				}
				// Moves back from the attribute to the element. Otherwise IsEmptyElement would not
				// describe the element.
				reader.MoveToElement();
			}
			// Empty Check
			if (reader.IsEmptyElement) {
				return true;
			}
			// Read
			while (reader.Read()) {
				// End Tag
				if (reader.NodeType == XmlNodeType.EndElement) {
					// The first end tag met ends this element. That holds only if every child case
					// has moved the reader through that child's end.
					break;
				}
				// Element
				if (reader.NodeType == XmlNodeType.Element) {
					switch (reader.Name) {
					case "xdr:cNvGraphicFramePr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref cNvGraphicFramePr, reader);
						continue;
					case "xdr:cNvPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref cNvPr, reader);
						continue;
					default:
						AppendDefaultNodeListXml(reader);
						continue;
					}
				}
			}
			return true;
		}
	}	// CT_nvGraphicFramePr
}	// JalvoRia.Xlsx
