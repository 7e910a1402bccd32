/*
 * Models a DrawingML run-property element: eighteen attribute fields plus optional font, fill,
 * line and blip-fill children, read from an XlsxNode tree or an XmlReader. Each parse path first
 * sorts attributes by name into the typed fields and passes unknown ones to LearnAttribute. It
 * then routes child elements by qualified name to GET_ELEMNTDATA_MACRO_CHILD_NODE with the
 * matching field and type, and sends anything else to the default node list. The a:ln child is a
 * CT_ln, so it gets that class's own attribute-then-children read.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
	internal class CT_rPr : XlsxBase
	{
		//attributes
		internal XlsxBaseAttr altLang;
		internal XlsxBaseAttr b;
		internal XlsxBaseAttr baseline;
		internal XlsxBaseAttr cap;
		internal XlsxBaseAttr dirty;
		internal XlsxBaseAttr err;
		/// <summary>
		/// This field has the same name, i, as the loop counters below, which is why both parse
		/// loops must reach it as this.i.
		/// </summary>
		internal XlsxBaseAttr i;
		internal XlsxBaseAttr kern;
		internal XlsxBaseAttr kumimoji;
		internal XlsxBaseAttr lang;
		internal XlsxBaseAttr noProof;
		internal XlsxBaseAttr normalizeH;
		internal XlsxBaseAttr smtClean;
		internal XlsxBaseAttr smtId;
		internal XlsxBaseAttr spc;
		internal XlsxBaseAttr strike;
		internal XlsxBaseAttr sz;
		internal XlsxBaseAttr u;
		//elements
		internal CT_latin latin; //minOccurs="0" maxOccurs="1"
		/// <summary>
		/// ea shares CT_latin with latin because both carry the same typeface, pitchFamily and
		/// charset attributes.
		/// </summary>
		internal CT_latin ea; //minOccurs="0" maxOccurs="1"
		internal CT_solidFill solidFill; //minOccurs="0" maxOccurs="1"
		internal CT_ln ln; //minOccurs="0" maxOccurs="1"
		/// <summary>
		/// There is no dedicated type here: both parse paths read a:noFill as a plain XlsxBase.
		/// </summary>
		internal XlsxBase noFill; // новое в 2007
		internal CT_gradFill gradFill; // новое в 2007
		internal CT_blipFill blipFill; // новое в 2007 для графики как текстуру на тексте


		//constructors
		//----------------------------------------------------------------------
		public CT_rPr() : base()
		{
		} //v10
		//----------------------------------------------------------------------
		public CT_rPr(XlsxNode node, XlsxBase p)
			: base()
		{
			SetParent(p, null);
			GetElementData(node);
		} //v10
		//----------------------------------------------------------------------
		public CT_rPr(XmlReader reader, XlsxBase p)
			: base()
		{
			SetParent(p, null);
			GetElementData(reader);
		} //v10

		/// <summary>
		/// The references are cleared once and only on an explicit dispose. The attribute fields
		/// are not cleared, and base.Dispose is called whether or not this level did anything.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!disposed)
			{
				if (disposing)
				{
					// Free other state...
                    latin = null;
                    ea = null;
                    solidFill = null;
                    ln = null;
                    noFill = null;
                    gradFill = null;
                    blipFill = null;
				}
			}
			base.Dispose(disposing);
		}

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
				// The first attribute that cannot be fetched ends the parse with false, before any
				// child element is read.
				if (attrList.GetItem(i) == false)
					return false;
				XlsxAttribute attr = attrList.currentItem;
				switch(attr.sName)
				{
					case "altLang":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref altLang, attr);
						break;
					case "b":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref b, attr);
						break;
					case "baseline":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref baseline, attr);
						break;
					case "cap":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref cap, attr);
						break;
					case "dirty":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref dirty, attr);
						break;
					case "err":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref err, attr);
						break;
					case "i":
					    // this.i is required because, inside the for loop, a bare i names the int
					    // counter, not the XlsxBaseAttr field.
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.i, attr);
						break;
					case "kern":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref kern, attr);
						break;
					case "kumimoji":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref kumimoji, attr);
						break;
					case "lang":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref lang, attr);
						break;
					case "noProof":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noProof, attr);
						break;
					case "normalizeH":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref normalizeH, attr);
						break;
					case "smtClean":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref smtClean, attr);
						break;
					case "smtId":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref smtId, attr);
						break;
					case "spc":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref spc, attr);
						break;
					case "strike":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref strike, attr);
						break;
					case "sz":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref sz, attr);
						break;
					case "u":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref u, attr);
						break;
					default:
					    LearnAttribute(attr.sName, attr.sValue, null, false, -1);
						break;
				}
			}
			//elements
			XlsxNodeList nodeList = new XlsxNodeList((System.Xml.XmlElement)(node.node));
			// Children are walked in document order. A GetItem failure returns false with the
			// attributes and earlier children already set.
			int elementNodeCount = nodeList.length;
			for(int j = 0; j < elementNodeCount; ++j)
			{
				if (nodeList.GetItem(j, false) == false)
					return false;
				if (nodeList.currentItem.nodeType != XmlNodeType.Element)
					continue; // skip not-element nodes
				XlsxNode elNode = nodeList.currentItem;
				switch(elNode.sName)
				{
					case "a:latin":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_latin>(ref latin, elNode);
						break;
					case "a:ea":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_latin>(ref ea, elNode);
						break;
					case "a:solidFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_solidFill>(ref solidFill, elNode);
						break;
					case "a:ln":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_ln>(ref ln, elNode);
						break;
					case "a:noFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<XlsxBase>(ref noFill, elNode);
						break;
					case "a:gradFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_gradFill>(ref gradFill, elNode);
						break;
					case "a:blipFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_blipFill>(ref blipFill, elNode);
						break;
					default:
					    // Children not listed above are appended to the default node list from the
					    // node itself rather than dropped.
					    AppendDefaultNodeList(elNode, null, -1, false);
						break;
				}
			}
			return true;
		}
		//----------------------------------------------------------------------
		internal override bool GetElementData(XmlReader reader)
		{
			SetOriginalNodeName(reader);
			//attributes
			if (reader.HasAttributes)
			{
				int attrNodeCount = reader.AttributeCount;
				for(int i = 0; i < attrNodeCount; ++i)
				{
					reader.MoveToAttribute(i);
					switch(reader.Name)
					{
						case "altLang":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref altLang, reader);
							break;
						case "b":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref b, reader);
							break;
						case "baseline":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref baseline, reader);
							break;
						case "cap":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref cap, reader);
							break;
						case "dirty":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref dirty, reader);
							break;
						case "err":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref err, reader);
							break;
						case "i":
						    // As in the node path, the counter i hides the field here.
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.i, reader);
							break;
						case "kern":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref kern, reader);
							break;
						case "kumimoji":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref kumimoji, reader);
							break;
						case "lang":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref lang, reader);
							break;
						case "noProof":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noProof, reader);
							break;
						case "normalizeH":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref normalizeH, reader);
							break;
						case "smtClean":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref smtClean, reader);
							break;
						case "smtId":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref smtId, reader);
							break;
						case "spc":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref spc, reader);
							break;
						case "strike":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref strike, reader);
							break;
						case "sz":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref sz, reader);
							break;
						case "u":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref u, reader);
							break;
						default:
						    LearnAttribute(reader.Name, reader.Value, null, false, -1);
							break;
					}
				}
				// The reader goes back on the element, so IsEmptyElement below reports on the
				// element and not on its last attribute.
				reader.MoveToElement();
			}
			//elements
			if (reader.IsEmptyElement == true)
				return true;
			// A self-closing element has no end tag, so the early return above keeps this loop
			// from reading into the parent. The loop stops at the first EndElement, which relies
			// on each child handler leaving the reader on its own end tag. A handler that stopped
			// earlier would end this element's parse at the child's end tag.
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.EndElement)
					break;
				if (reader.NodeType != XmlNodeType.Element)
					continue;
				switch(reader.Name)
				{
					case "a:latin":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_latin>(ref latin, reader);
						break;
					case "a:ea":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_latin>(ref ea, reader);
						break;
					case "a:solidFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_solidFill>(ref solidFill, reader);
						break;
					case "a:ln":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_ln>(ref ln, reader);
						break;
					case "a:noFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<XlsxBase>(ref noFill, reader);
						break;
					case "a:gradFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_gradFill>(ref gradFill, reader);
						break;
					case "a:blipFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_blipFill>(ref blipFill, reader);
						break;
					default:
					    // Unknown children are handed over with the reader on their start tag.
					    AppendDefaultNodeListXml(reader, null, -1, false);
						break;
				}
			}
			return true;
		}
	} //class: CT_rPr
} //namespace JalvoRia.Xlsx
