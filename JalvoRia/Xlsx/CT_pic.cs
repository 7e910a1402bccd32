/*
 * Loads and builds a picture drawing. Parsing puts the non-visual picture properties, the image
 * fill and the shape properties into typed fields. Every attribute goes through LearnAttribute,
 * and other elements go to the default node list. Each Create method builds a new child with
 * default content from an XlsxDrawValue. The child is parented under the given tag and added to
 * the default node list. It is then filled with its own children, and the picture is marked
 * modified. The constructors set the type to Picture first.
 */
namespace JalvoRia.Xlsx {
using System.Xml;

	// CT_pic
	internal class CT_pic: XlsxBaseDrw {
		internal      XlsxBaseAttr	Attributes;
		internal      XlsxBaseAttr	fPublished;
		internal      CT_blipFill	blipFill;
		internal      CT_nvPicPr	nvPicPr;
		internal      CT_spPr	spPr;
		internal      CT_style	style;

		public CT_pic() {
			optionParam = XlsxDrawType.Picture;
		}

		public CT_pic(XlsxNode node, XlsxBase p) {
			optionParam = XlsxDrawType.Picture;
			SetParent(p);
			GetElementData(node);
		}

		public CT_pic(XmlReader reader, XlsxBase p) {
			optionParam = XlsxDrawType.Picture;
			SetParent(p);
			GetElementData(reader);
		}

		protected override void Dispose(bool disposing) {
			// Clears the child references only on an explicit dispose, and only once because of
			// the disposed guard.
			if (!disposed) {
				if (disposing) {
					blipFill = null;
					nvPicPr = null;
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
				LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
			}
			XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
			nodesCount = nodeList.length;
			for (int i = 0; i < nodesCount; i++) {
				if (!nodeList.GetItem(i, false)) return false;
				if (nodeList.currentItem.nodeType == XmlNodeType.Element) {
					XlsxNode N = nodeList.currentItem;
					switch (N.sName) {
					case "xdr:nvPicPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref nvPicPr, N);
						break;
					case "xdr:blipFill":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref blipFill, N);
						break;
					case "xdr:spPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref spPr, N);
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
					case "xdr:nvPicPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref nvPicPr, reader);
						continue;
					case "xdr:blipFill":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref blipFill, reader);
						continue;
					case "xdr:spPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref spPr, reader);
						continue;
					default:
						AppendDefaultNodeListXml(reader);
						continue;
					}
				}
			}
			return true;
		}

		// <xdr:nvPicPr>
		internal CT_nvPicPr CreateNvPicPr(string tagName, XlsxDrawValue drawValue) {
			CT_nvPicPr node = new CT_nvPicPr();
			node.SetParent(this, tagName);
			// The new child is added to the default node list before its own children exist, so it
			// is already attached when they are built beneath it.
			AppendDefaultNodeList(null, node);
			// The grandchildren are created by the new node's own factories and kept in its
			// fields; the same drawValue feeds all of them.
			node.cNvPr = node.CreateCNvPr("xdr:cNvPr", drawValue);
			node.cNvPicPr = node.CreateCNvPicPr("xdr:cNvPicPr", drawValue);
			// Marks the picture as changed once the whole subtree is in place.
			SetModify();
			// The result is not stored in nvPicPr here; only the returned reference holds it.
			return node;
		}
		// <xdr:blipFill>
		internal CT_blipFill CreateBlipFill(string tagName, XlsxDrawValue drawValue) {
			CT_blipFill node = new CT_blipFill();
			node.SetParent(this, tagName);
			AppendDefaultNodeList(null, node);
			node.blip = node.CreateBlip("a:blip", drawValue);
			node.stretch = node.CreateStretch("a:stretch", drawValue);
			SetModify();
			return node;
		}
		// <xdr:spPr>
		internal CT_spPr CreateSpPr(string tagName, XlsxDrawValue drawValue) {
			CT_spPr node = new CT_spPr();
			node.SetParent(this, tagName);
			AppendDefaultNodeList(null, node);
			// Position and size go into xfrm and the preset geometry into prstGeom. Unlike the
			// shape version, no fill or line element is added.
			node.xfrm = node.CreateXfrm("a:xfrm", drawValue);
			node.prstGeom = node.CreatePrstGeom("a:prstGeom", drawValue);
			SetModify();
			return node;
		}

	}	// CT_pic
}	// JalvoRia.Xlsx
