/*
 * Models a DrawingML a:ln element: four attributes plus optional fill, dash and line-end children,
 * read from an XlsxNode tree or an XmlReader. Both parse paths sort attributes into typed fields
 * or LearnAttribute, then route each child by qualified name to GET_ELEMNTDATA_MACRO_CHILD_NODE
 * with the matching field and type, and send other children to the default node list. Each Create
 * method makes a child, parents it here, appends it to the node list and calls SetModify; all but
 * CreateNoFill fill it from the ln part of an XlsxDrawValue.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
	internal class CT_ln : XlsxBase
	{
		//attributes
		internal XlsxBaseAttr algn;
		internal XlsxBaseAttr cap;
		internal XlsxBaseAttr cmpd;
		internal XlsxBaseAttr w;
		//elements
		internal CT_solidFill solidFill; //minOccurs="0" maxOccurs="1"
		internal CT_prstDash prstDash; //minOccurs="0" maxOccurs="1"
		internal CT_headEnd headEnd; //minOccurs="0" maxOccurs="1"
		/// <summary>
		/// The tail end reuses CT_headEnd because both ends carry the same type, w and len
		/// attributes. Only the field and the tag name differ.
		/// </summary>
		internal CT_headEnd tailEnd; //minOccurs="0" maxOccurs="1"
		/// <summary>
		/// noFill has no dedicated class, so both parse paths and CreateNoFill use a plain
		/// XlsxBase.
		/// </summary>
		internal XlsxBase noFill; // новое в 2007
		internal CT_gradFill gradFill; // новое в 2007

		//constructors
		//----------------------------------------------------------------------
		public CT_ln() : base()
		{
		} //v10
		//----------------------------------------------------------------------
		public CT_ln(XlsxNode node, XlsxBase p)
			: base()
		{
			SetParent(p, null);
			GetElementData(node);
		} //v10
		//----------------------------------------------------------------------
		public CT_ln(XmlReader reader, XlsxBase p)
			: base()
		{
			SetParent(p, null);
			GetElementData(reader);
		} //v10

        /// <summary>
        /// The references are cleared once and only on an explicit dispose. The attribute fields
        /// are left as they are, and base.Dispose runs in every case.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    // Free other state...
                    solidFill = null;
                    prstDash = null;
                    headEnd = null;
                    tailEnd = null;
                    noFill = null;
                    gradFill = null;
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
				if (attrList.GetItem(i) == false)
					return false;
				XlsxAttribute attr = attrList.currentItem;
				switch(attr.sName)
				{
					case "algn":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref algn, attr);
						break;
					case "cap":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref cap, attr);
						break;
					case "cmpd":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref cmpd, attr);
						break;
					case "w":
					    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref w, attr);
						break;
					default:
					    LearnAttribute(attr.sName, attr.sValue, null, false, -1);
						break;
				}
			}
			//elements
			XlsxNodeList nodeList = new XlsxNodeList((System.Xml.XmlElement)(node.node));
			int elementNodeCount = nodeList.length;
			for(int j = 0; j < elementNodeCount; ++j)
			{
				// A failed fetch returns false, with the attributes and any earlier children
				// already assigned.
				if (nodeList.GetItem(j, false) == false)
					return false;
				if (nodeList.currentItem.nodeType != XmlNodeType.Element)
					continue; // skip not-element nodes
				XlsxNode elNode = nodeList.currentItem;
				switch(elNode.sName)
				{
					case "a:solidFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_solidFill>(ref solidFill, elNode);
						break;
					case "a:prstDash":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_prstDash>(ref prstDash, elNode);
						break;
					case "a:headEnd":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_headEnd>(ref headEnd, elNode);
						break;
					case "a:tailEnd":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_headEnd>(ref tailEnd, elNode);
						break;
					case "a:noFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<XlsxBase>(ref noFill, elNode);
						break;
					case "a:gradFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_gradFill>(ref gradFill, elNode);
						break;
					default:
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
						case "algn":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref algn, reader);
							break;
						case "cap":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref cap, reader);
							break;
						case "cmpd":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref cmpd, reader);
							break;
						case "w":
						    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref w, reader);
							break;
						default:
						    LearnAttribute(reader.Name, reader.Value, null, false, -1);
							break;
					}
				}
				// This puts the reader back on the element, so IsEmptyElement below describes the
				// element rather than the last attribute read.
				reader.MoveToElement();
			}
			//elements
			if (reader.IsEmptyElement == true)
				return true;
			// The check above returns early for a self-closing element, which has no end tag to
			// stop this loop. The loop ends at the first EndElement it meets, so each child
			// handler must leave the reader on its child's end tag, or this element's parse would
			// stop inside the child.
			while (reader.Read())
			{
				if (reader.NodeType == XmlNodeType.EndElement)
					break;
				if (reader.NodeType != XmlNodeType.Element)
					continue;
				// XmlReader.Name includes the prefix, so these cases match only children written
				// with the a: prefix. Children with other prefixes reach the default branch.
				switch(reader.Name)
				{
					case "a:solidFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_solidFill>(ref solidFill, reader);
						break;
					case "a:prstDash":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_prstDash>(ref prstDash, reader);
						break;
					case "a:headEnd":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_headEnd>(ref headEnd, reader);
						break;
					case "a:tailEnd":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_headEnd>(ref tailEnd, reader);
						break;
					case "a:noFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<XlsxBase>(ref noFill, reader);
						break;
					case "a:gradFill":
                        this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_gradFill>(ref gradFill, reader);
						break;
					default:
					    AppendDefaultNodeListXml(reader, null, -1, false);
						break;
				}
			}
			return true;
		}
		//otherMethods
		internal CT_solidFill CreateSolidFill(string tagName, XlsxDrawValue drawValue)
		{
			// The colour depends on drawValue.ln.solidFill.srgbClr_val. A non-empty value such as
			// "FF0000" gives an srgbClr child carrying it, while null or "" gives a scheme colour
			// built from the whole drawValue. The result is not stored in the solidFill field
			// here, so the caller assigns it.
			CT_solidFill tag = new CT_solidFill();
			tag.SetParent(this, tagName);
			AppendDefaultNodeList(null, tag, -1, false);
			if (!string.IsNullOrEmpty(drawValue.ln.solidFill.srgbClr_val))
			{
				tag.srgbClr = tag.CreateSrgbClr("a:srgbClr", drawValue.ln.solidFill.srgbClr_val);
			} else {
				tag.schemeClr = tag.CreateSchemeClr("a:schemeClr", drawValue);
			}
			SetModify();
			return tag;
		}
		/// <summary>
		/// Creates an element with the caller's tag name and no attributes, appended to this
		/// element's node list.
		/// </summary>
		internal XlsxBase CreateNoFill(string tagName, XlsxDrawValue drawValue)
		{
			XlsxBase tag = new XlsxBase();
			tag.SetParent(this, tagName);
			AppendDefaultNodeList(null, tag, -1, false);
			SetModify();
			return tag;
		}
		/// <summary>
		/// val is allocated before LearnAttribute because the attribute is registered by passing
		/// the object with a null string, the reverse of parsing, which passes a name and value
		/// with a null object.
		/// </summary>
		internal CT_prstDash CreatePrstDash(string tagName, XlsxDrawValue drawValue)
		{
			CT_prstDash tag = new CT_prstDash();
			tag.val = new XlsxBaseAttr();
			tag.SetParent(this, tagName);
			AppendDefaultNodeList(null, tag, -1, false);
			tag.val.value = drawValue.ln.prstDash;
			tag.LearnAttribute("val", null, tag.val, false, -1);
			SetModify();
			return tag;
		}
		/// <summary>
		/// Fills all three attributes from the headEnd_ values of drawValue.ln and registers them
		/// in type, w, len order.
		/// </summary>
		internal CT_headEnd CreateHeadEnd(string tagName, XlsxDrawValue drawValue)
		{
			CT_headEnd tag = new CT_headEnd();
			tag.type = new XlsxBaseAttr();
			tag.w = new XlsxBaseAttr();
			tag.len = new XlsxBaseAttr();
			tag.SetParent(this, tagName);
			AppendDefaultNodeList(null, tag, -1, false);
			tag.type.value = drawValue.ln.headEnd_type;
			tag.w.value = drawValue.ln.headEnd_w;
			tag.len.value = drawValue.ln.headEnd_len;
			tag.LearnAttribute("type", null, tag.type, false, -1);
			tag.LearnAttribute("w", null, tag.w, false, -1);
			tag.LearnAttribute("len", null, tag.len, false, -1);
			SetModify();
			return tag;
		}
		/// <summary>
		/// This mirrors CreateHeadEnd but reads tailEnd_type, tailEnd_w and tailEnd_len, and the
		/// result is a CT_headEnd like the head end.
		/// </summary>
		internal CT_headEnd CreateTailEnd(string tagName, XlsxDrawValue drawValue)
		{
			CT_headEnd tag = new CT_headEnd();
			tag.type = new XlsxBaseAttr();
			tag.w = new XlsxBaseAttr();
			tag.len = new XlsxBaseAttr();
			tag.SetParent(this, tagName);
			AppendDefaultNodeList(null, tag, -1, false);
			tag.type.value = drawValue.ln.tailEnd_type;
			tag.w.value = drawValue.ln.tailEnd_w;
			tag.len.value = drawValue.ln.tailEnd_len;
			tag.LearnAttribute("type", null, tag.type, false, -1);
			tag.LearnAttribute("w", null, tag.w, false, -1);
			tag.LearnAttribute("len", null, tag.len, false, -1);
			SetModify();
			return tag;
		}
	} //class: CT_ln
} //namespace JalvoRia.Xlsx
