/*
 * Loads the non-visual wrapper of a connector. Its connector-specific properties and its common
 * non-visual properties are kept as typed children. Unknown children go to the default node list,
 * and all attributes go through LearnAttribute. The tree loader and the streaming loader use the
 * same name routing. Either one runs from a constructor right after the parent is set.
 */
namespace JalvoRia.Xlsx {
using System.Xml;

	// CT_nvCxnSpPr
	internal class CT_nvCxnSpPr: XlsxBase {
		internal      CT_cNvCxnSpPr	cNvCxnSpPr;
		internal      CT_cNvPr	cNvPr;

		public CT_nvCxnSpPr() {
		}

		public CT_nvCxnSpPr(XlsxNode node, XlsxBase p) {
			SetParent(p);
			GetElementData(node);
		}

		public CT_nvCxnSpPr(XmlReader reader, XlsxBase p) {
			SetParent(p);
			GetElementData(reader);
		}

		protected override void Dispose(bool disposing) {
			// The disposed guard stops a second call from repeating the clean-up. Children are
			// released only when disposing is true.
			if (!disposed) {
				if (disposing) {
					cNvCxnSpPr = null;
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
				if (!nodeList.GetItem(i, false)) return false;
				if (nodeList.currentItem.nodeType == XmlNodeType.Element) {
					XlsxNode N = nodeList.currentItem;
					// Matching is on the full prefixed name, so the order of cNvCxnSpPr and cNvPr
					// in the file does not matter; each one found is routed to its own field.
					switch (N.sName) {
					case "xdr:cNvCxnSpPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref cNvCxnSpPr, N);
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
				// Returns the reader to the element so that the empty-element check describes the
				// element and not its last attribute.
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
					break;
				}
				// Element
				if (reader.NodeType == XmlNodeType.Element) {
					switch (reader.Name) {
					case "xdr:cNvCxnSpPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref cNvCxnSpPr, reader);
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
	}	// CT_nvCxnSpPr
}	// JalvoRia.Xlsx
