/*
 * Reads an element whose content is kept only in generic form: attributes pass through
 * LearnAttribute and child elements are stored in the default node list. The tree loader and the
 * XmlReader loader follow the same steps. Each parsing constructor attaches the object to its
 * parent first and then loads into it.
 */
namespace JalvoRia.Xlsx {
using System.Xml;

	// CT_cNvGraphicFramePr
	internal class CT_cNvGraphicFramePr: XlsxBase {

		public CT_cNvGraphicFramePr() {
		}

		public CT_cNvGraphicFramePr(XlsxNode node, XlsxBase p) {
			SetParent(p);
			GetElementData(node);
		}

		public CT_cNvGraphicFramePr(XmlReader reader, XlsxBase p) {
			SetParent(p);
			GetElementData(reader);
		}

		protected override void Dispose(bool disposing) {
			if (!disposed) {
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
				// If a child cannot be fetched, the load stops with false. Text, comment and other
				// non-element nodes are skipped, not stored.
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
				// Moves the reader back from the last attribute to the element node, so that
				// IsEmptyElement and Read below work on the element itself.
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
	}	// CT_cNvGraphicFramePr
}	// JalvoRia.Xlsx
