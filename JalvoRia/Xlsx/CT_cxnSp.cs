/*
 * Loads a connector drawing. The fPublished and macro attributes get their own slots. The
 * non-visual properties, shape properties and style children are parsed into typed fields. All
 * other attributes and elements fall back to LearnAttribute and the default node list. Both
 * loaders use this routing, so an object built from a tree and one built from a stream end up with
 * the same fields filled. Every constructor sets the drawing type to Connect, and the parsing
 * constructors do so before they load.
 */
namespace JalvoRia.Xlsx {
using System.Xml;

	// CT_cxnSp
	internal class CT_cxnSp: XlsxBaseDrw {
		internal      XlsxBaseAttr	fPublished;
		internal      XlsxBaseAttr	macro;
		internal      CT_nvCxnSpPr	nvCxnSpPr;
		internal      CT_spPr	spPr;
		internal      CT_style	style;

		public CT_cxnSp() {
			optionParam = XlsxDrawType.Connect;
		}

		public CT_cxnSp(XlsxNode node, XlsxBase p) {
			optionParam = XlsxDrawType.Connect;
			SetParent(p);
			GetElementData(node);
		}

		public CT_cxnSp(XmlReader reader, XlsxBase p) {
			optionParam = XlsxDrawType.Connect;
			SetParent(p);
			GetElementData(reader);
		}

		/// <summary>
		/// Drops the references to the three parsed children only on an explicit dispose, and only
		/// once because of the disposed flag.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (!disposed) {
				if (disposing) {
					nvCxnSpPr = null;
					spPr = null;
					style = null;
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
				XlsxAttribute attr = attrMap.currentItem;
				switch (attr.sName) {
				case "fPublished":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fPublished, attr);
					break;
				case "macro":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref macro, attr);
					break;
				default:
					LearnAttribute(attr.sName, attr.sValue, null, false);
					break;
				}
			}
			XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
			nodesCount = nodeList.length;
			for (int i = 0; i < nodesCount; i++) {
				if (!nodeList.GetItem(i, false)) return false;
				if (nodeList.currentItem.nodeType == XmlNodeType.Element) {
					XlsxNode N = nodeList.currentItem;
					// Names are matched exactly as written, with the xdr prefix. The same element
					// under any other prefix lands in the default node list.
					switch (N.sName) {
					case "xdr:nvCxnSpPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref nvCxnSpPr, N);
						break;
					case "xdr:spPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref spPr, N);
						break;
					case "xdr:style":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref style, N);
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
					switch (reader.Name) {
					case "fPublished":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fPublished, reader);
						break;
					case "macro":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref macro, reader);
						break;
					default:
						LearnAttribute(reader.Name, reader.Value, null, false);
						break;
					}
				}
				reader.MoveToElement();
			}
			// Empty Check
			if (reader.IsEmptyElement) {
				// A self-closing tag has no end tag. Calling Read here would walk on into the
				// content that follows it in the parent.
				return true;
			}
			// Read
			while (reader.Read()) {
				// End Tag
				if (reader.NodeType == XmlNodeType.EndElement) {
					// The loop stops at the first end tag it meets. For that tag to be the
					// connector's own closing tag, each child case must leave the reader at or
					// past its child's end.
					break;
				}
				// Element
				if (reader.NodeType == XmlNodeType.Element) {
					switch (reader.Name) {
					case "xdr:nvCxnSpPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref nvCxnSpPr, reader);
						continue;
					case "xdr:spPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref spPr, reader);
						continue;
					case "xdr:style":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref style, reader);
						continue;
					default:
						AppendDefaultNodeListXml(reader);
						continue;
					}
				}
			}
			return true;
		}
	}	// CT_cxnSp
}	// JalvoRia.Xlsx
