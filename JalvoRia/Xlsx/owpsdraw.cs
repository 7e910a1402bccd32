/*
 * Models prefixed drawing XML elements as XlsxBase subclasses that can both parse and build
 * markup: a text run, a paragraph, a list style, a shape style, non-visual picture properties and
 * a from anchor. Each class parses either from an XlsxNode tree or from a forward-only XmlReader,
 * and both paths do the same steps in the same order. They record the source name, learn every
 * attribute, then walk the child elements, sending known names to typed fields or lists and
 * keeping all others in the default node list. The Create methods work the other way: they build a
 * child from write data or fixed values, attach it, learn its attributes in a set order and
 * usually call SetModify.
 */
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Xml;
using JalvoRia.ExcelCreator;
namespace JalvoRia.Xlsx
{
    internal partial class CT_r : XlsxBase
    {
        /// <summary>
        /// Run properties. Set by parsing an rPr child or by CreateR, which stores the object
        /// returned by CreateRPr, and cleared on dispose.
        /// </summary>
        internal CT_rPr rPr;
        /// <summary>
        /// Run text. Its nodeValue carries the string, both after parsing and after CreateT.
        /// </summary>
        internal CT_t t;
        /// <summary>
        /// Used by the Create methods, which call SetParent themselves right after construction.
        /// </summary>
        public CT_r() : base()
        {
        }
        /// <summary>
        /// SetParent runs before parsing, so the parent link already exists while attributes and
        /// children are learned.
        /// </summary>
        public CT_r(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            // The success flag is dropped. A failed parse still leaves an object holding whatever
            // was read before the failure.
            bool bRes = GetElementData(node);
        }
        /// <summary>
        /// The reader must be positioned on the run's start tag. Parsing then consumes everything
        /// through the run's end tag, or nothing more if the element is self-closing.
        /// </summary>
        public CT_r(XmlReader reader, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            bool bRes = GetElementData(reader);
        }
        /// <summary>
        /// Field references are dropped only on a disposing call made while disposed is still
        /// false. The base Dispose is called in every case.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    rPr = null;
                    t = null;
                }
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Returns false only when an attribute or child fetch fails. An element with no recognised
        /// children still returns true and leaves rPr and t null.
        /// </summary>
        internal override bool GetElementData(XlsxNode node)
        {
            // Records the element's source name before any attribute or child is read.
            SetOriginalNodeName(node);

            // Each attribute is learned by its name and raw text in map order. No typed attribute
            // object is passed, so the value is kept as text.
            XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
            int nLength = attrMap.length;
            for (int i = 0; i < nLength; i++)
            {
                // A failed attribute fetch stops the parse with false. Attributes learned before
                // it stay on the object, and no children are read.
                if (!(attrMap.GetItem(i)))
                    return false;
                LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
            }
            // The cast requires the wrapped node to be an XmlElement. The element's children are
            // then fetched one by one by index.
            XlsxNodeList nodeMap = new XlsxNodeList((XmlElement)node.node);
            nLength = nodeMap.length;
            // In the node path, the child names depend on this element's own name. Under "a:r"
            // only the prefixed "a:rPr" and "a:t" are matched, and otherwise only the bare "rPr"
            // and "t". In the reader path, one switch accepts both forms.
            if (string.Compare(nodeName, "a:r") == 0)
            {
                for (int i = 0; i < nLength; i++)
                {
                    // A failed child fetch returns false at once. Children already placed in rPr,
                    // t or the default list stay on the object.
                    if (!(nodeMap.GetItem(i, true)))
                        return false;
                    // Text, comment and other non-element children are passed over and not stored
                    // anywhere.
                    if (nodeMap.currentItem.nodeType == XmlNodeType.Element)
                    {
                        XlsxNode tempNode = nodeMap.currentItem;
                        switch (tempNode.sName)
                        {
                            case "a:rPr":
                                // There is one rPr field, so a repeated a:rPr is handed to the
                                // helper with the same field again.
                                GET_ELEMNTDATA_MACRO_CHILD_NODE(ref rPr, tempNode);
                                break;
                            case "a:t":
                                GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE(ref t, tempNode);
                                break;
                            default:
                                // Children without a dedicated field are kept in the default node
                                // list rather than dropped.
                                AppendDefaultNodeList(tempNode, null);
                                break;
                        }
                    }
                }
            }
            else
            {
                for (int i = 0; i < nLength; i++)
                {
                    // Same fetch and early false return as the prefixed branch. Only the names in
                    // the switch differ.
                    if (!(nodeMap.GetItem(i, true)))
                        return false;
                    if (nodeMap.currentItem.nodeType == XmlNodeType.Element)
                    {
                        XlsxNode tempNode = nodeMap.currentItem;
                        switch (tempNode.sName)
                        {
                            case "rPr":
                                GET_ELEMNTDATA_MACRO_CHILD_NODE(ref rPr, tempNode);
                                break;
                            case "t":
                                GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE(ref t, tempNode);
                                break;
                            default:
                                AppendDefaultNodeList(tempNode, null);
                                break;
                        }
                    }
                }
            }
            // Reaching here means every attribute and child was fetched. Unmatched child elements
            // sit in the default node list in document order.
            return true;
        }
        /// <summary>
        /// Streams the run from the reader. There are no failure checks on this path, so the method
        /// returns true whenever it finishes, including when the input runs out before an end tag.
        /// </summary>
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                // AttributeCount counts namespace declarations as attributes, so any xmlns
                // attribute on the run is learned like the others.
                int nAttrs = reader.AttributeCount;
                for (int i = 0; i < nAttrs; i++)
                {
                    // After MoveToAttribute, Name and Value describe that attribute. Name is the
                    // qualified name as written in the source.
                    reader.MoveToAttribute(i);
                    LearnAttribute(reader.Name, reader.Value, null, false);
                }
                // Returns the reader from the last attribute to the element itself, so that
                // IsEmptyElement and Read start from the element.
                reader.MoveToElement();
            }
            // A self-closing element has no children and no end tag. Reading on from here would
            // consume the content of the next sibling.
            if (reader.IsEmptyElement)
                return true;
            // When Read returns false at the end of input, the loop ends without an end tag and
            // the method still reports success.
            while (reader.Read())
            {
                // The loop stops at the first end tag it meets. Each child handler must therefore
                // read its child through to that child's own end, or this element ends too early.
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                // Whitespace, text and comment nodes between child elements are skipped without
                // being kept.
                if (reader.NodeType != XmlNodeType.Element)
                    continue;
                // Name is the qualified name as written, so the match depends on the source
                // prefix. Only "a:" and unprefixed forms are listed, and any other prefix goes to
                // the default case.
                switch (reader.Name)
                {
                    case "a:rPr":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE(ref rPr, reader);
                        break;
                    case "a:t":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE(ref t, reader);
                        break;
                    case "rPr":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE(ref rPr, reader);
                        break;
                    case "t":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE(ref t, reader);
                        break;
                    default:
                        // The reader itself is passed, so the unmatched element is taken from the
                        // reader's current position.
                        AppendDefaultNodeListXml(reader, null);
                        break;
                }
            }
            return true;
        }
        /// <summary>
        /// Builds the run text from the write data's t string and appends it to this run's default
        /// node list. The caller stores the result in the t field, as CreateR does.
        /// </summary>
        internal CT_t CreateT(string tagName, XlsxDrawValue drawValue)
        {
            CT_t _t = new CT_t();
            _t.SetParent(this, tagName);
            // The text becomes the element's node value rather than an attribute, so no
            // LearnAttribute call is needed here.
            _t.nodeValue = drawValue.txBody.writeStringData.t;
            AppendDefaultNodeList(null, _t);
            // Marks this run, the parent of the new text, as modified.
            SetModify();
            return _t;
        }
        /// <summary>
        /// Builds a run property with fixed kumimoji "1", lang "en-US" and altLang "ja-JP", and
        /// takes the size from the write data as text. For example, sz 1100 is stored as "1100".
        /// </summary>
        internal CT_rPr CreateRPr(string tagName, XlsxDrawValue drawValue)
        {
            // The four always-present attribute objects are made up front. b, i and u are made
            // later, only when the write data asks for them.
            CT_rPr _rPr = new CT_rPr();
            _rPr.kumimoji = new XlsxBaseAttr();
            _rPr.lang = new XlsxBaseAttr();
            _rPr.altLang = new XlsxBaseAttr();
            _rPr.sz = new XlsxBaseAttr();
            _rPr.SetParent(this, tagName);
            // The new properties object is attached to this run before its values are filled in.
            // The values are set on that same object afterwards.
            AppendDefaultNodeList(null, _rPr);
            _rPr.kumimoji.value = "1";
            _rPr.lang.value = "en-US";
            _rPr.altLang.value = "ja-JP";
            // Unlike u and the fonts, sz has no empty or zero check, so the sz attribute is
            // written for every size.
            _rPr.sz.value = drawValue.txBody.writeStringData.sz.ToString();
            // Attributes are learned in the order kumimoji, lang, altLang, sz, then optional b, i
            // and u. Keep this order when adding more.
            _rPr.LearnAttribute("kumimoji", null, _rPr.kumimoji, false);
            _rPr.LearnAttribute("lang", null, _rPr.lang, false);
            _rPr.LearnAttribute("altLang", null, _rPr.altLang, false);
            _rPr.LearnAttribute("sz", null, _rPr.sz, false);
            // Bold is emitted only for a nonzero flag and then always as "1". A zero flag writes
            // no b attribute at all.
            if (drawValue.txBody.writeStringData.b != 0)
            {
                _rPr.b = new XlsxBaseAttr();
                _rPr.b.value = "1";
                _rPr.LearnAttribute("b", null, _rPr.b, false);
            }
            // Italic follows the same rule as bold. Any nonzero value, such as 2 or -1, writes i
            // as "1".
            if (drawValue.txBody.writeStringData.i != 0)
            {
                _rPr.i = new XlsxBaseAttr();
                _rPr.i.value = "1";
                _rPr.LearnAttribute("i", null, _rPr.i, false);
            }
            // Underline is copied verbatim and only when it is non-empty. Null and "" both omit
            // the attribute.
            if (!string.IsNullOrEmpty(drawValue.txBody.writeStringData.u))
            {
                _rPr.u = new XlsxBaseAttr();
                _rPr.u.value = drawValue.txBody.writeStringData.u;
                _rPr.LearnAttribute("u", null, _rPr.u, false);
            }
            // The fill, latin font and ea font children are appended in that order, each only when
            // its source string is non-empty.
            if (!string.IsNullOrEmpty(drawValue.txBody.writeStringData.rPr_solidFill.srgbClr_val))
            {
                // The fill is parented to the run properties, not to this run. It is kept in the
                // solidFill field and also appended to the properties' default node list.
                CT_solidFill _solidFill = new CT_solidFill();
                _solidFill.SetParent(_rPr, "a:solidFill");
                // The colour text is handed to CreateSrgbClr exactly as stored. This method does
                // no format check on it.
                _solidFill.srgbClr = _solidFill.CreateSrgbClr("a:srgbClr", drawValue.txBody.writeStringData.rPr_solidFill.srgbClr_val);
                _rPr.solidFill = _solidFill;
                _rPr.AppendDefaultNodeList(null, _solidFill);
            }
            if (!string.IsNullOrEmpty(drawValue.txBody.writeStringData.latin.typeface))
            {
                // All three attribute objects are made before SetParent. Only typeface is tested
                // for emptiness, and pitchFamily and charset are always written once the latin
                // element exists.
                CT_latin _latin = new CT_latin();
                _latin.typeface = new XlsxBaseAttr();
                _latin.pitchFamily = new XlsxBaseAttr();
                _latin.charset = new XlsxBaseAttr();
                _latin.SetParent(_rPr, "a:latin");
                _latin.typeface.value = drawValue.txBody.writeStringData.latin.typeface;
                // pitchFamily and charset are written as decimal text of the stored numbers.
                _latin.pitchFamily.value = drawValue.txBody.writeStringData.latin.pitchFamily.ToString();
                _latin.charset.value = drawValue.txBody.writeStringData.latin.charset.ToString();
                _latin.LearnAttribute("typeface", null, _latin.typeface, false);
                _latin.LearnAttribute("pitchFamily", null, _latin.pitchFamily, false);
                _latin.LearnAttribute("charset", null, _latin.charset, false);
                // As with the fill, the element is kept in its field and also appended, so both
                // field access and node list order include it.
                _rPr.latin = _latin;
                _rPr.AppendDefaultNodeList(null, _latin);
            }
            // The East Asian font reuses the CT_latin type and differs only by its tag "a:ea".
            if (!string.IsNullOrEmpty(drawValue.txBody.writeStringData.ea.typeface))
            {
                CT_latin _ea = new CT_latin();
                _ea.typeface = new XlsxBaseAttr();
                _ea.pitchFamily = new XlsxBaseAttr();
                _ea.charset = new XlsxBaseAttr();
                _ea.SetParent(_rPr, "a:ea");
                _ea.typeface.value = drawValue.txBody.writeStringData.ea.typeface;
                // Same conversion as for latin. For example, a stored charset of 1 becomes "1".
                _ea.pitchFamily.value = drawValue.txBody.writeStringData.ea.pitchFamily.ToString();
                _ea.charset.value = drawValue.txBody.writeStringData.ea.charset.ToString();
                _ea.LearnAttribute("typeface", null, _ea.typeface, false);
                _ea.LearnAttribute("pitchFamily", null, _ea.pitchFamily, false);
                _ea.LearnAttribute("charset", null, _ea.charset, false);
                _rPr.ea = _ea;
                _rPr.AppendDefaultNodeList(null, _ea);
            }
            // SetModify is called on this run, not on the new properties object.
            SetModify();
            return _rPr;
        }
    }
    internal partial class CT_p : XlsxBase
    {
        /// <summary>
        /// Paragraph properties, the only child kept in a field. Runs and end-paragraph properties
        /// go through the array helper instead.
        /// </summary>
        internal CT_pPr pPr;
        public CT_p() : base()
        {
        }

        /// <summary>
        /// Attaches to the parent first, then parses the paragraph, its runs and its properties
        /// from the node.
        /// </summary>
        public CT_p(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            bool bRes = GetElementData(node);
        }
        /// <summary>
        /// The reader must sit on the paragraph's start tag. Parsing stops after the matching end
        /// tag.
        /// </summary>
        public CT_p(XmlReader reader, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            bool bRes = GetElementData(reader);
        }
        /// <summary>
        /// Only pPr is cleared here. Runs collected by the array helper are not touched in this
        /// override.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    pPr = null;
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Returns false on the first failed attribute or child fetch. Otherwise it returns true,
        /// with known children typed and the rest in the default list.
        /// </summary>
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
            int nLength = attrMap.length;
            for (int i = 0; i < nLength; i++)
            {
                if (!(attrMap.GetItem(i)))
                    return false;
                LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
            }
            XlsxNodeList nodeMap = new XlsxNodeList((XmlElement)node.node);
            nLength = nodeMap.length;
            // Children are visited in document order, so runs are handed to the array helper in
            // the order they appear.
            for (int i = 0; i < nLength; i++)
            {
                if (!(nodeMap.GetItem(i, false)))
                    return false;
                if (nodeMap.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tempNode = nodeMap.currentItem;
                    switch (tempNode.sName)
                    {
                        // Both paths match only prefixed names, so an unprefixed pPr or r falls to
                        // the default node list.
                        case "a:pPr":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE(ref pPr, tempNode);
                            break;
                        case "a:endParaRPr":
                            // endParaRPr and r may repeat and are collected as lists, while pPr is
                            // held in a single field.
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_rPr>(tempNode);
                            break;
                        case "a:r":
                            // Each a:r is handed to the array helper typed as CT_r, the run class
                            // above.
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_r>(tempNode);
                            break;
                        default:
                            AppendDefaultNodeList(tempNode, null);
                            break;
                    }
                }
            }
            return true;
        }
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                int nAttrs = reader.AttributeCount;
                for (int i = 0; i < nAttrs; i++)
                {
                    reader.MoveToAttribute(i);
                    LearnAttribute(reader.Name, reader.Value, null, false);
                }
                reader.MoveToElement();
            }
            if (reader.IsEmptyElement)
                return true;
            // As in the run, the loop ends at the first end tag it meets, so each child handler
            // must read its own child through to that child's end.
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                if (reader.NodeType != XmlNodeType.Element)
                    continue;
                switch (reader.Name)
                {
                    // The reader switch matches exactly the same three names as the node path.
                    case "a:pPr":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE(ref pPr, reader);
                        break;
                    case "a:endParaRPr":
                        GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_rPr>(reader);
                        break;
                    case "a:r":
                        GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_r>(reader);
                        break;
                    default:
                        AppendDefaultNodeListXml(reader, null);
                        break;
                }
            }
            return true;
        }
        /// <summary>
        /// Unlike CreateRPr, this carries only the four fixed attributes, with no bold, italic,
        /// underline, fill or font children. It is attached with AddChild instead of the default
        /// node list.
        /// </summary>
        internal CT_rPr CreateEndParaRPr(string tagName, XlsxDrawValue drawValue)
        {
            CT_rPr _rPr = new CT_rPr();
            _rPr.kumimoji = new XlsxBaseAttr();
            _rPr.lang = new XlsxBaseAttr();
            _rPr.altLang = new XlsxBaseAttr();
            _rPr.sz = new XlsxBaseAttr();
            _rPr.SetParent(this, tagName);
            // The child is attached before its attribute values are set, the same order CreateRPr
            // uses.
            AddChild(_rPr, -1, null);
            _rPr.kumimoji.value = "1";
            _rPr.lang.value = "en-US";
            _rPr.altLang.value = "ja-JP";
            // The size comes from the same write data field that CreateRPr uses, so
            // end-of-paragraph properties built from one drawValue match the runs built from it.
            _rPr.sz.value = drawValue.txBody.writeStringData.sz.ToString();
            _rPr.LearnAttribute("kumimoji", null, _rPr.kumimoji, false);
            _rPr.LearnAttribute("lang", null, _rPr.lang, false);
            _rPr.LearnAttribute("altLang", null, _rPr.altLang, false);
            _rPr.LearnAttribute("sz", null, _rPr.sz, false);
            SetModify();
            return _rPr;
        }
        /// <summary>
        /// Appends a new run at the end of this paragraph, then builds its properties before its
        /// text, so rPr precedes t among the run's children.
        /// </summary>
        internal CT_r CreateR(string tagName, XlsxDrawValue drawValue)
        {
            CT_r _r = new CT_r();
            _r.SetParent(this, tagName);
            // The run is attached to this paragraph before its children are made. CreateRPr and
            // CreateT therefore work on a run that already has its parent.
            AddChild(_r, -1, null);
            // The returned objects go into the run's fields and also into its node list through
            // the Create methods, so later code can reach them by field.
            _r.rPr = _r.CreateRPr("a:rPr", drawValue);
            _r.t = _r.CreateT("a:t", drawValue);
            SetModify();
            return _r;
        }
        /// <summary>
        /// Sets only the algn attribute, using the caller's text as given.
        /// </summary>
        internal CT_pPr CreatePPr(string algnpos)
        {
            CT_pPr _pPr = new CT_pPr();
            _pPr.algn = new XlsxBaseAttr();
            _pPr.SetParent(this, "a:pPr");
            // The text is used as given. For example, "ctr" is written as algn="ctr".
            _pPr.algn.value = algnpos;
            _pPr.LearnAttribute("algn", null, _pPr.algn, false);
            // The new properties object is appended and returned, but this method does not set the
            // pPr field. The caller assigns it if the field is needed.
            AppendDefaultNodeList(null, _pPr);
            SetModify();
            return _pPr;
        }
    }
    internal partial class CT_lstStyle : XlsxBase
    {
        /// <summary>
        /// Has no typed fields. Its whole content lives in attributes and the default node list.
        /// </summary>
        public CT_lstStyle() : base()
        {
        }
        
        public CT_lstStyle(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            bool bRes = GetElementData(node);
        }
        public CT_lstStyle(XmlReader reader, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            bool bRes = GetElementData(reader);
        }
        /// <summary>
        /// There are no fields to clear, so disposal goes straight to the base.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }
        /// <summary>
        /// Every attribute is learned and every child element goes to the default node list. No
        /// child name is recognised by type.
        /// </summary>
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
            int nLength = attrMap.length;
            for (int i = 0; i < nLength; i++)
            {
                if (!(attrMap.GetItem(i)))
                    return false;
                LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
            }
            XlsxNodeList nodeMap = new XlsxNodeList((XmlElement)node.node);
            nLength = nodeMap.length;
            for (int i = 0; i < nLength; i++)
            {
                // A failed child fetch returns false. Elements stored before the failure remain in
                // the default node list.
                if (!(nodeMap.GetItem(i, false)))
                    return false;
                if (nodeMap.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tempNode = nodeMap.currentItem;
                    AppendDefaultNodeList(tempNode, null);
                }
            }
            return true;
        }
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                int nAttrs = reader.AttributeCount;
                for (int i = 0; i < nAttrs; i++)
                {
                    reader.MoveToAttribute(i);
                    LearnAttribute(reader.Name, reader.Value, null, false);
                }
                reader.MoveToElement();
            }
            if (reader.IsEmptyElement)
                return true;
            // Each child element is handed to the default list in reader order, and the loop stops
            // at the first end tag.
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                if (reader.NodeType != XmlNodeType.Element)
                    continue;
                AppendDefaultNodeListXml(reader, null);
            }
            return true;
        }
    }
    internal partial class CT_style : XlsxBase
    {
        /// <summary>
        /// All four references share the CT_lnRef type, including the effect, fill and font
        /// references.
        /// </summary>
        internal CT_lnRef lnRef;
        internal CT_lnRef effectRef;
        internal CT_lnRef fillRef;
        internal CT_lnRef fontRef;
        public CT_style()
            : base()
        {
        }

        public CT_style(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            bool bRes = GetElementData(node);
        }

        public CT_style(XmlReader reader, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            bool bRes = GetElementData(reader);
        }
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    lnRef = null;
                    effectRef = null;
                    fillRef = null;
                    fontRef = null;
                }
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Recognises the four prefixed reference names and keeps any other child in the default
        /// list. It returns false on the first failed fetch.
        /// </summary>
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
            int nLength = attrMap.length;
            for (int i = 0; i < nLength; i++)
            {
                if (!(attrMap.GetItem(i)))
                    return false;
                LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
            }
            XlsxNodeList nodeMap = new XlsxNodeList((XmlElement)node.node);
            nLength = nodeMap.length;
            for (int i = 0; i < nLength; i++)
            {
                if (!(nodeMap.GetItem(i, false)))
                    return false;
                if (nodeMap.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tempNode = nodeMap.currentItem;
                    switch (tempNode.sName)
                    {
                        // Each name goes to its own field. An unprefixed or differently prefixed
                        // name goes to the default list.
                        case "a:lnRef":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE(ref lnRef, tempNode);
                            break;
                        case "a:effectRef":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE(ref effectRef, tempNode);
                            break;
                        case "a:fillRef":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE(ref fillRef, tempNode);
                            break;
                        case "a:fontRef":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE(ref fontRef, tempNode);
                            break;
                        default:
                            AppendDefaultNodeList(tempNode, null);
                            break;
                    }
                }
            }
            return true;
        }
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                int nAttrs = reader.AttributeCount;
                for (int i = 0; i < nAttrs; i++)
                {
                    reader.MoveToAttribute(i);
                    LearnAttribute(reader.Name, reader.Value, null, false);
                }
                reader.MoveToElement();
            }
            if (reader.IsEmptyElement)
                return true;
            // Uses the same four prefixed names as the node path. Whitespace and text between them
            // are skipped.
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                if (reader.NodeType != XmlNodeType.Element)
                    continue;
                switch (reader.Name)
                {
                    case "a:lnRef":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE(ref lnRef, reader);
                        break;
                    case "a:effectRef":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE(ref effectRef, reader);
                        break;
                    case "a:fillRef":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE(ref fillRef, reader);
                        break;
                    case "a:fontRef":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE(ref fontRef, reader);
                        break;
                    default:
                        AppendDefaultNodeListXml(reader, null);
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// The font reference is fixed to idx "minor" with scheme colour "dk1". The drawValue
        /// argument does not affect it.
        /// </summary>
        internal CT_lnRef CreateFontRef(string tagName, XlsxDrawValue drawValue)
        {
            CT_lnRef _ln = new CT_lnRef();
            _ln.idx = new XlsxBaseAttr();
            _ln.SetParent(this, tagName);
            AppendDefaultNodeList(null, _ln);
            // idx is set and learned on the reference before its scheme colour child is made.
            _ln.idx.value = "minor";
            _ln.LearnAttribute("idx", null, _ln.idx, false);
            _ln.schemeClr = _ln.CreateSchemeClr("a:schemeClr", null);
            // The value is set after the scheme colour is created, overwriting whatever
            // CreateSchemeClr placed there.
            _ln.schemeClr.val.value = "dk1";
            SetModify();
            return _ln;
        }
        /// <summary>
        /// The line reference always gets idx "0" and an scrgbClr child built by the child's own
        /// CreateScrgbClr.
        /// </summary>
        internal CT_lnRef CreateLnRef(string tagname, XlsxDrawValue pDrawValue)
        {
            CT_lnRef _lnRef = new CT_lnRef();
            _lnRef.idx = new XlsxBaseAttr();
            _lnRef.SetParent(this, tagname);
            AppendDefaultNodeList(null, _lnRef);
            // The colour child is made before idx is given a value, the reverse of the order in
            // CreateFontRef. The idx attribute is still learned on the reference itself.
            _lnRef.scrgbClr = _lnRef.CreateScrgbClr("a:scrgbClr");
            _lnRef.idx.value = "0";
            _lnRef.LearnAttribute("idx", null, _lnRef.idx, false);
            SetModify();
            return _lnRef;
        }
        /// <summary>
        /// Builds a colour with r, g and b all "0". The drawValue argument does not affect it.
        /// </summary>
        internal CT_scrgbClr CreateScrgbClr(string tagName, XlsxDrawValue drawValue)
        {
            CT_scrgbClr _scrgbClr = new CT_scrgbClr();
            _scrgbClr.r = new XlsxBaseAttr();
            _scrgbClr.g = new XlsxBaseAttr();
            _scrgbClr.b = new XlsxBaseAttr();
            _scrgbClr.SetParent(this, tagName);
            // The colour is parented to and appended to this style object, so it becomes a child
            // of the style rather than of any reference.
            AppendDefaultNodeList(null, _scrgbClr);
            _scrgbClr.r.value = "0";
            _scrgbClr.g.value = "0";
            _scrgbClr.b.value = "0";
            _scrgbClr.LearnAttribute("r", null, _scrgbClr.r, false);
            _scrgbClr.LearnAttribute("g", null, _scrgbClr.g, false);
            _scrgbClr.LearnAttribute("b", null, _scrgbClr.b, false);
            SetModify();
            return _scrgbClr;
        }
    }
    internal partial class CT_cNvPicPr : XlsxBase
    {
        /// <summary>
        /// Picture locks child. It is filled by parsing a:picLocks, and cleared on dispose.
        /// </summary>
        internal CT_picLocks picLocks;
        public CT_cNvPicPr()
            : base()
        {
        }
        public CT_cNvPicPr(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            bool bRes = GetElementData(node);
        }

        public CT_cNvPicPr(XmlReader reader, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            bool bRes = GetElementData(reader);
        }
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    picLocks = null;
                }
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Recognises only a:picLocks. Every other child element goes to the default list, and the
        /// method returns false on the first failed fetch.
        /// </summary>
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
            int nLength = attrMap.length;
            for (int i = 0; i < nLength; i++)
            {
                if (!(attrMap.GetItem(i)))
                    return false;
                LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
            }
            XlsxNodeList nodeMap = new XlsxNodeList((XmlElement)node.node);
            nLength = nodeMap.length;
            for (int i = 0; i < nLength; i++)
            {
                if (!(nodeMap.GetItem(i, false)))
                    return false;
                if (nodeMap.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tempNode = nodeMap.currentItem;
                    switch (tempNode.sName)
                    {
                        case "a:picLocks":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE(ref picLocks, tempNode);
                            break;
                        default:
                            AppendDefaultNodeList(tempNode, null);
                            break;
                    }
                }
            }
            return true;
        }
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                int nAttrs = reader.AttributeCount;
                for (int i = 0; i < nAttrs; i++)
                {
                    reader.MoveToAttribute(i);
                    LearnAttribute(reader.Name, reader.Value, null, false);
                }
                reader.MoveToElement();
            }
            if (reader.IsEmptyElement)
                return true;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                if (reader.NodeType != XmlNodeType.Element)
                    continue;
                switch (reader.Name)
                {
                    // The reader path matches the same single prefixed name, so an unprefixed
                    // picLocks goes to the default list.
                    case "a:picLocks":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE(ref picLocks, reader);
                        break;
                    default:
                        AppendDefaultNodeListXml(reader, null);
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// The picture lock always sets noChangeAspect to "1", so the aspect ratio is locked.
        /// </summary>
        internal CT_picLocks CreatePicLocks(string tagName, XlsxDrawValue drawValue)
        {
            CT_picLocks _picLocks = new CT_picLocks();
            _picLocks.noChangeAspect = new XlsxBaseAttr();
            _picLocks.SetParent(this, tagName);
            // The lock object is appended before its attribute value is set, and it is returned
            // without being stored in the picLocks field.
            AppendDefaultNodeList(null, _picLocks);
            _picLocks.noChangeAspect.value = "1";
            _picLocks.LearnAttribute("noChangeAspect", null, _picLocks.noChangeAspect, false);
            return _picLocks;
        }
    }
    internal partial class CT_from : XlsxBase
    {
        /// <summary>
        /// Column, column offset, row and row offset of the anchor. Each is an integer-valued child
        /// whose text is in nodeValue.
        /// </summary>
        internal CT_COMMON_has_int_only col;
        internal CT_COMMON_has_int_only colOff;
        internal CT_COMMON_has_int_only row;
        internal CT_COMMON_has_int_only rowOff;
        /// <summary>
        /// Filled only at the end of a successful GetElementData, from the four parsed child
        /// values. It is not updated when children are later made with CreateChild.
        /// </summary>
        private XlsxDrawRect drawRect = new XlsxDrawRect();
        public CT_from()
            : base()
        {
        }
        public CT_from(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            bool bRes = GetElementData(node);
        }

        public CT_from(XmlReader reader, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            bool bRes = GetElementData(reader);
        }
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    col = null;
                    colOff = null;
                    row = null;
                    rowOff = null;
                }
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Parses attributes and the four prefixed position children, then converts their text into
        /// drawRect. It returns false on any failed fetch before the conversion runs.
        /// </summary>
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);
            int nLength = attrMap.length;
            for (int i = 0; i < nLength; i++)
            {
                if (!(attrMap.GetItem(i)))
                    return false;
                LearnAttribute(attrMap.currentItem.sName, attrMap.currentItem.sValue, null, false);
            }
            XlsxNodeList nodeMap = new XlsxNodeList((XmlElement)node.node);
            nLength = nodeMap.length;
            for (int i = 0; i < nLength; i++)
            {
                // Same child fetch call as in the run's node path. A failure returns false and
                // skips the drawRect conversion.
                if (!(nodeMap.GetItem(i, true)))
                    return false;
                if (nodeMap.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tempNode = nodeMap.currentItem;
                    switch (tempNode.sName)
                    {
                        // Each position child uses the value variant of the helper, so its text
                        // content is available in nodeValue for the conversion below.
                        case "xdr:col":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE(ref col, tempNode);
                            break;
                        case "xdr:colOff":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE(ref colOff, tempNode);
                            break;
                        case "xdr:row":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE(ref row, tempNode);
                            break;
                        case "xdr:rowOff":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE(ref rowOff, tempNode);
                            break;
                        default:
                            AppendDefaultNodeList(tempNode, null);
                            break;
                    }
                }
            }
            // int.TryParse writes 0 into the target when the text is not a valid integer, and its
            // result is ignored, so an unreadable col, colOff, row or rowOff becomes 0 in
            // drawRect.
            int.TryParse(col.nodeValue, out drawRect.col);
            int.TryParse(colOff.nodeValue, out drawRect.colOff);
            int.TryParse(row.nodeValue, out drawRect.row);
            int.TryParse(rowOff.nodeValue, out drawRect.rowOff);
            return true;
        }
        /// <summary>
        /// The reader variant recognises the same four names. After the end tag, it runs the same
        /// conversion into drawRect.
        /// </summary>
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                int nAttrs = reader.AttributeCount;
                for (int i = 0; i < nAttrs; i++)
                {
                    reader.MoveToAttribute(i);
                    LearnAttribute(reader.Name, reader.Value, null, false);
                }
                reader.MoveToElement();
            }
            // For a self-closing element, the method returns before the conversion, so drawRect
            // keeps its initial values.
            if (reader.IsEmptyElement)
                return true;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                if (reader.NodeType != XmlNodeType.Element)
                    continue;
                switch (reader.Name)
                {
                    case "xdr:col":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE(ref col, reader);
                        break;
                    case "xdr:colOff":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE(ref colOff, reader);
                        break;
                    case "xdr:row":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE(ref row, reader);
                        break;
                    case "xdr:rowOff":
                        GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE(ref rowOff, reader);
                        break;
                    default:
                        AppendDefaultNodeListXml(reader, null);
                        break;
                }
            }
            // Same conversion as the node path. A non-numeric value gives 0, for example "abc"
            // becomes 0.
            int.TryParse(col.nodeValue, out drawRect.col);
            int.TryParse(colOff.nodeValue, out drawRect.colOff);
            int.TryParse(row.nodeValue, out drawRect.row);
            int.TryParse(rowOff.nodeValue, out drawRect.rowOff);
            return true;
        }
        /// <summary>
        /// Creates an empty integer child with the given tag and appends it. The caller sets its
        /// value and any matching field.
        /// </summary>
        internal CT_COMMON_has_int_only CreateChild(string tagName)
        {
            // The child is not stored in col, colOff, row or rowOff, so those fields and drawRect
            // stay as they were.
            CT_COMMON_has_int_only child = new CT_COMMON_has_int_only();
            child.SetParent(this, tagName);
            // Each call appends after the earlier ones, so the default node list holds the
            // children in the order CreateChild was called.
            AppendDefaultNodeList(null, child);
            return child;
        }
    }
}
