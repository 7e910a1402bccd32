/*
 * Loads one element that has no typed fields of its own: every attribute goes to LearnAttribute
 * and every child element goes to the default node list. There are two loaders with the same
 * result. One walks a node tree that is already built, and the other streams from an XmlReader.
 * Each parsing constructor sets the parent before it loads, so whatever is learned attaches under
 * that parent.
 */
namespace JalvoRia.Xlsx {
using System.Xml;

	// CT_cNvCxnSpPr
	internal class CT_cNvCxnSpPr: XlsxBase {

		public CT_cNvCxnSpPr() {
		}

		public CT_cNvCxnSpPr(XlsxNode node, XlsxBase p) {
			SetParent(p);
			GetElementData(node);
		}

		public CT_cNvCxnSpPr(XmlReader reader, XlsxBase p) {
			SetParent(p);
			GetElementData(reader);
		}

		protected override void Dispose(bool disposing) {
			// There is nothing of its own to release, but the base call still runs on every path.
			if (!disposed) {
			}
			base.Dispose(disposing);
		}

		internal override bool GetElementData(XlsxNode node) {
			SetOriginalNodeName(node);
			XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
			int nodesCount = attrMap.length;
			for (int i = 0; i < nodesCount; i++) {
				// If an attribute cannot be fetched, the load stops and returns false; the
				// attributes learned before it are kept.
				if (!attrMap.GetItem(i)) return false;
				LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
			}
			XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
			nodesCount = nodeList.length;
			for (int i = 0; i < nodesCount; i++) {
				if (!nodeList.GetItem(i, false)) return false;
				if (nodeList.currentItem.nodeType == XmlNodeType.Element) {
					XlsxNode N = nodeList.currentItem;
					AppendDefaultNodeList(N);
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
					default:
						AppendDefaultNodeListXml(reader);
						continue;
					}
				}
			}
			return true;
		}
	}	// CT_cNvCxnSpPr
}	// JalvoRia.Xlsx
