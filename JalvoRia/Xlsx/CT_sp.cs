/*
 * Loads and builds a shape drawing. Four attributes get typed slots: fLocksText, fPublished, macro
 * and textlink. Four children get typed fields: non-visual properties, shape properties, style and
 * text body. Everything else goes to LearnAttribute or the default node list, and the node-tree
 * and streaming loaders route names the same way. Each Create method builds one child with default
 * content from an XlsxDrawValue, attaches it under this shape and marks the shape modified.
 */
namespace JalvoRia.Xlsx {
using System.Xml;

	// CT_sp
	internal class CT_sp: XlsxBaseDrw {
		internal      XlsxBaseAttr	fLocksText;
		internal      XlsxBaseAttr	fPublished;
		internal      XlsxBaseAttr	macro;
		internal      XlsxBaseAttr	textlink;
		internal      CT_nvSpPr	nvSpPr;
		internal      CT_spPr	spPr;
		internal      CT_style	style;
		internal      CT_txBody	txBody;

		public CT_sp() {
			optionParam = XlsxDrawType.Shape;
		}

		public CT_sp(XlsxNode node, XlsxBase p) {
			SetParent(p);
			GetElementData(node);
			optionParam = XlsxDrawType.Shape;
		}

		public CT_sp(XmlReader reader, XlsxBase p) {
			SetParent(p);
			GetElementData(reader);
			optionParam = XlsxDrawType.Shape;
		}

		protected override void Dispose(bool disposing) {
			// Releases the four child references only on an explicit dispose, and only the first
			// time.
			if (!disposed) {
				if (disposing) {
					nvSpPr = null;
					spPr = null;
					style = null;
					txBody = null;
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
				// Attribute names are matched without a prefix and child names with xdr:. A name
				// outside these cases is still kept, through LearnAttribute or the default node
				// list.
				switch (attr.sName) {
				case "fLocksText":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fLocksText, attr);
					break;
				case "fPublished":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fPublished, attr);
					break;
				case "macro":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref macro, attr);
					break;
				case "textlink":
					GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref textlink, attr);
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
					switch (N.sName) {
					case "xdr:nvSpPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref nvSpPr, N);
						break;
					case "xdr:spPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref spPr, N);
						break;
					case "xdr:style":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref style, N);
						break;
					case "xdr:txBody":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref txBody, N);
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
					case "fLocksText":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fLocksText, reader);
						break;
					case "fPublished":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fPublished, reader);
						break;
					case "macro":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref macro, reader);
						break;
					case "textlink":
						GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref textlink, reader);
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
				// A self-closing shape element ends here with only its attributes loaded.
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
					case "xdr:nvSpPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref nvSpPr, reader);
						continue;
					case "xdr:spPr":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref spPr, reader);
						continue;
					case "xdr:style":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref style, reader);
						continue;
					case "xdr:txBody":
						GET_ELEMNTDATA_MACRO_CHILD_NODE(ref txBody, reader);
						continue;
					default:
						AppendDefaultNodeListXml(reader);
						continue;
					}
				}
			}
			return true;
		}

		// <xdr:nvSpPr>
		internal CT_nvSpPr CreateNvSpPr(string tagName, XlsxDrawValue drawValue) {
			CT_nvSpPr node = new CT_nvSpPr();
			node.SetParent(this, tagName);
			// The child joins this shape's node list first. The child then builds cNvPr and
			// cNvSpPr itself and holds them in its fields.
			AppendDefaultNodeList(null, node);
			node.cNvPr = node.CreateCNvPr("xdr:cNvPr", drawValue);
			node.cNvSpPr = node.CreateCNvSpPr("xdr:cNvSpPr", drawValue);
			// The modified flag is raised once per created child, after its subtree is complete.
			SetModify();
			return node;
		}
		// <xdr:spPr>
		internal CT_spPr CreateSpPr(string tagName, XlsxDrawValue drawValue) {
			CT_spPr node = new CT_spPr();
			node.SetParent(this, tagName);
			AppendDefaultNodeList(null, node);
			node.xfrm = node.CreateXfrm("a:xfrm", drawValue);
			node.prstGeom = node.CreatePrstGeom("a:prstGeom", drawValue);
			// Exactly one fill element is created. If isNoFill is true, the shape gets a:noFill
			// and this method leaves solidFill unset. If it is false, the shape gets a:solidFill
			// and noFill is left unset.
			if (drawValue.isNoFill) {
				node.noFill = node.CreateNoFill("a:noFill", drawValue);
			} else {
				node.solidFill = node.CreateSolidFill("a:solidFill", drawValue);
			}
			// The line element is added in both cases, after the fill.
			node.ln = node.CreateLn("a:ln", drawValue);
			SetModify();
			return node;
		}
		// <xdr:txBody>
		internal CT_txBody CreateTxBody(string tagName, XlsxDrawValue drawValue) {
			CT_txBody node = new CT_txBody();
			node.SetParent(this, tagName);
			AppendDefaultNodeList(null, node);
			// Body properties and list style are built first, then one paragraph, all from the
			// same drawValue.
			node.bodyPr = node.CreateBodyPr("a:bodyPr", drawValue);
			node.lstStyle = node.CreateLstStyle("a:lstStyle", drawValue);
			// The paragraph is made through CreateP but is not assigned to any field of the text
			// body here.
			node.CreateP("a:p", drawValue);
			SetModify();
			return node;
		}
		// <xdr:style>
		internal CT_style CreateStyle(string tagName, XlsxDrawValue drawValue) {
			CT_style node = new CT_style();
			node.SetParent(this, tagName);
			AppendDefaultNodeList(null, node);
			node.lnRef = node.CreateLnRef("a:lnRef", drawValue);
			// CreateLnRef also builds fillRef and effectRef; only the tag name passed in tells the
			// three apart.
			node.fillRef = node.CreateLnRef("a:fillRef", drawValue);
			node.effectRef = node.CreateLnRef("a:effectRef", drawValue);
			// The font reference is the one style child with its own factory rather than
			// CreateLnRef.
			node.fontRef = node.CreateFontRef("a:fontRef", drawValue);
			SetModify();
			// Like the other factories, this one returns the style without storing it in this
			// shape's style field.
			return node;
		}

	}	// CT_sp
}	// JalvoRia.Xlsx
