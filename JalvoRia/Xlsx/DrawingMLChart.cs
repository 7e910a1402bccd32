/*
 * Maps a set of DrawingML elements onto XlsxBase objects: a chart reference, graphic data,
 * graphic, scheme colour with its shade-style modifiers, bevel, backdrop, rotation, light rig,
 * camera and cx/cy extent. Each object can be filled from an XlsxNode tree or from a forward-only
 * XmlReader. In both paths a constructor first attaches the parent and then calls GetElementData.
 * GetElementData stores recognised attributes in XlsxBaseAttr fields and hands every other
 * attribute to LearnAttribute; container types also send recognised child elements to nested types
 * and the rest to the default node list. Nesting runs CT_graphic to CT_graphicData to CT_chart,
 * while CT_schemeClr, CT_lightRig and CT_camera hold single CT_shade or CT_rot children, and
 * CreateShade adds a shade-type child from code and marks the owner modified.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    /// CT_chart
    internal class CT_chart : XlsxBase
    {
        /// <summary>
        /// Holds the r:id attribute. It is filled only when an attribute whose full name string is
        /// exactly "r:id" is met in either parse path.
        /// </summary>
        internal XlsxBaseAttr r_id;

        /// CT_chart
        public CT_chart () : base () { }

        /// CT_chart
        public CT_chart (XlsxNode node, XlsxBase p)
        {
            // The parent is attached before GetElementData runs. The bool that GetElementData
            // returns is not kept, so a read that stops early still leaves a constructed, partly
            // filled object.
            SetParent(p);
            this.GetElementData (node);
        }


        /// CT_chart
        public CT_chart (XmlReader reader, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (reader);
        }


        /// <summary>
        /// Reads attributes from a DOM node. The count is taken once, and each index is loaded
        /// through GetItem into currentItem. A failed load returns false at once, with the
        /// attributes before that index already handled; for example, with three attributes and a
        /// failure at index 1, only the first has been stored or learnt.
        /// </summary>
        internal override bool GetElementData (XlsxNode node)
        {
            SetOriginalNodeName (node);
            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
            for(int i = 0, iMax = attrs.length; i < iMax; ++i)
            {
                if (!attrs.GetItem(i))
                    return false;
                XlsxAttribute attr = attrs.currentItem;
                switch (attr.sName)
                {
                    // Matching is on the whole name string, prefix included. The same attribute
                    // written under another prefix, such as "rel:id", does not match and falls to
                    // LearnAttribute.
                    case "r:id":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref r_id, attr);
                        break;
                    default:
                        // An unrecognised attribute is passed to LearnAttribute by name and value
                        // instead of being skipped.
                        LearnAttribute (attr.sName, attr.sValue);
                        break;
                }
            }
            return true;
        }


        /// <summary>
        /// Streaming counterpart of the DOM reader. CT_chart has no child loop, so only attributes
        /// are consumed and the reader is left on this element's start tag.
        /// </summary>
        internal override bool GetElementData (XmlReader reader)
        {
            SetOriginalNodeName (reader);
            if (reader.HasAttributes)
            {
                int iMax = reader.AttributeCount;
                for(int i = 0; i < iMax; ++i)
                {
                    // MoveToAttribute repositions the reader itself, so reader.Name and
                    // reader.Value below describe attribute i, not the element. reader.Name is the
                    // prefixed qualified name, so the "r:id" case depends on the literal prefix.
                    reader.MoveToAttribute (i);
                    switch (reader.Name)
                    {
                        case "r:id":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref r_id, reader);
                            break;
                        default:
                            LearnAttribute (reader.Name, reader.Value);
                            break;
                    }
                }
                // Returns the reader to the element node after the attribute walk. Without this
                // the caller would continue from an attribute node, where node-type and
                // empty-element checks report the attribute, not the element.
                reader.MoveToElement ();
            }
            return true;
        }


    }


    /// CT_graphicData
    internal class CT_graphicData : XlsxBase
    {
        /// <summary>
        /// Holds the uri attribute read in either path; it is the only attribute given its own
        /// field.
        /// </summary>
        internal XlsxBaseAttr uri;

        /// CT_graphicData
        public CT_graphicData () : base () { }

        /// CT_graphicData
        public CT_graphicData (XlsxNode node, XlsxBase p)
        {
            // Parent first, then parsing; the success flag from GetElementData is dropped here as
            // in the other constructors.
            SetParent(p);
            this.GetElementData (node);
        }


        /// CT_graphicData
        public CT_graphicData (XmlReader reader, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (reader);
        }


        /// <summary>
        /// Reads attributes first, then element children, reusing i and iMax for both loops. Either
        /// loop returns false as soon as GetItem fails, so a failure among the children still
        /// leaves uri already stored.
        /// </summary>
        internal override bool GetElementData (XlsxNode node)
        {
            SetOriginalNodeName (node);
            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
            int i, iMax;
            for(i = 0, iMax = attrs.length; i < iMax; ++i)
            {
                if (!attrs.GetItem(i))
                    return false;
                XlsxAttribute attr = attrs.currentItem;
                switch (attr.sName)
                {
                    case "uri":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref uri, attr);
                        break;
                    default:
                        LearnAttribute (attr.sName, attr.sValue);
                        break;
                }
            }
            
            //Child Element
            XlsxNodeList children = new XlsxNodeList(node.node);
            // Walks all child nodes, but only Element nodes are dispatched. Text, whitespace and
            // comment nodes pass through without being kept.
            for (i = 0, iMax = children.length; i < iMax; ++i)
            {
                if (!children.GetItem(i))
                    return false;
                if(children.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode childNode = children.currentItem;
                    switch (childNode.sName)
                    {
                        // c:chart children go to the array form of the child macro. That form is
                        // given only the node and no target field, unlike the single-field form
                        // used in CT_schemeClr.
                        case "c:chart":
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_chart> (childNode);
                            break;
                        default:
                            // Any other child element is handed to AppendDefaultNodeList instead
                            // of being skipped.
                            AppendDefaultNodeList (childNode);
                            break;
                    }
                }
            }
            return true;
        }


        /// <summary>
        /// Reader path: it reads attributes, returns to the element, then reads forward through the
        /// content until the closing tag.
        /// </summary>
        internal override bool GetElementData (XmlReader reader)
        {
            SetOriginalNodeName (reader);
            if (reader.HasAttributes)
            {
                int iMax = reader.AttributeCount;
                for(int i = 0; i < iMax; ++i)
                {
                    reader.MoveToAttribute (i);
                    switch (reader.Name)
                    {
                        case "uri":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref uri, reader);
                            break;
                        default:
                            LearnAttribute (reader.Name, reader.Value);
                            break;
                    }
                }
                reader.MoveToElement ();
            }
            // A self-closing element has no EndElement. Reading on would walk into the parent's
            // following nodes, so only the attributes are taken.
            if (reader.IsEmptyElement)
                return true;
            // Each Read advances one node, and the first EndElement seen ends the loop as this
            // element's closing tag. Each child handler must therefore consume its own subtree,
            // including its end tag, before returning. If input ends first, Read returns false and
            // true is still returned.
            while(reader.Read ())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                if(reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "c:chart":
                            // Same dispatch as the DOM path: c:chart goes to the array macro and
                            // other elements go to AppendDefaultNodeListXml.
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_chart> (reader);
                            break;
                        default:
                            AppendDefaultNodeListXml (reader);
                            break;
                    }
                }
            }
            return true;
        }


    }

    /// CT_graphic
    internal class CT_graphic : XlsxBase
    {

        /// CT_graphic
        public CT_graphic () : base () { }

        /// CT_graphic
        public CT_graphic (XlsxNode node, XlsxBase p)
        {
            // Attach the parent, then parse; the result flag is ignored.
            SetParent(p);
            this.GetElementData (node);
        }


        /// CT_graphic
        public CT_graphic (XmlReader reader, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (reader);
        }


        /// <summary>
        /// Only forwards to the base, since CT_graphic declares no child fields of its own to
        /// clear.
        /// </summary>
        protected override void Dispose (bool disposing)
        {
            base.Dispose (disposing);
        }


        /// <summary>
        /// The attribute switch has only a default branch, so every attribute goes to
        /// LearnAttribute. Only the a:graphicData child is given a type.
        /// </summary>
        internal override bool GetElementData (XlsxNode node)
        {
            SetOriginalNodeName (node);
            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
            int i, iMax;
            for(i = 0, iMax = attrs.length; i < iMax; ++i)
            {
                if (!attrs.GetItem(i))
                    return false;
                XlsxAttribute attr = attrs.currentItem;
                switch (attr.sName)
                {
                    default:
                        LearnAttribute (attr.sName, attr.sValue);
                        break;
                }
            }
            
            //Child Element
            XlsxNodeList children = new XlsxNodeList(node.node);
            for (i = 0, iMax = children.length; i < iMax; ++i)
            {
                if (!children.GetItem(i))
                    return false;
                if(children.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode childNode = children.currentItem;
                    switch (childNode.sName)
                    {
                        // a:graphicData is parsed as CT_graphicData, which in turn parses c:chart,
                        // forming the graphic, graphicData, chart chain.
                        case "a:graphicData":
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_graphicData> (childNode);
                            break;
                        default:
                            AppendDefaultNodeList (childNode);
                            break;
                    }
                }
            }
            return true;
        }


        /// <summary>
        /// Same shape as the DOM version. Attributes are all learnt, then the content is read up to
        /// the first EndElement, with a:graphicData dispatched by name.
        /// </summary>
        internal override bool GetElementData (XmlReader reader)
        {
            SetOriginalNodeName (reader);
            if (reader.HasAttributes)
            {
                int iMax = reader.AttributeCount;
                for(int i = 0; i < iMax; ++i)
                {
                    reader.MoveToAttribute (i);
                    switch (reader.Name)
                    {
                        default:
                            LearnAttribute (reader.Name, reader.Value);
                            break;
                    }
                }
                reader.MoveToElement ();
            }
            // An empty a:graphic element stops here so that no nodes beyond it are consumed.
            if (reader.IsEmptyElement)
                return true;
            // Non-element nodes such as text or whitespace are read past without handling. The
            // first EndElement ends the loop.
            while(reader.Read ())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                if(reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "a:graphicData":
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_graphicData> (reader);
                            break;
                        default:
                            AppendDefaultNodeListXml (reader);
                            break;
                    }
                }
            }
            return true;
        }


    }

    /// CT_shade
    internal class CT_shade : XlsxBase
    {
        /// <summary>
        /// The single val attribute. The same type backs a:shade, a:alpha, a:lumMod and a:lumOff in
        /// CT_schemeClr, because the code of all four reads only val.
        /// </summary>
        internal XlsxBaseAttr val;

        /// CT_shade
        public CT_shade () : base () { }

        /// CT_shade
        public CT_shade (XlsxNode node, XlsxBase p)
        {
            // Parent first, then attribute parsing; this type reads no children.
            SetParent(p);
            this.GetElementData (node);
        }


        /// CT_shade
        public CT_shade (XmlReader reader, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (reader);
        }


        /// <summary>
        /// Attribute-only DOM read. It returns false only when GetItem fails, otherwise true once
        /// every attribute has been stored or learnt.
        /// </summary>
        internal override bool GetElementData (XlsxNode node)
        {
            SetOriginalNodeName (node);
            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
            for(int i = 0, iMax = attrs.length; i < iMax; ++i)
            {
                if (!attrs.GetItem(i))
                    return false;
                XlsxAttribute attr = attrs.currentItem;
                switch (attr.sName)
                {
                    case "val":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref val, attr);
                        break;
                    default:
                        LearnAttribute (attr.sName, attr.sValue);
                        break;
                }
            }
            return true;
        }


        /// <summary>
        /// Attribute-only reader read. No content loop follows, so after MoveToElement the reader
        /// is left on this element's start tag.
        /// </summary>
        internal override bool GetElementData (XmlReader reader)
        {
            SetOriginalNodeName (reader);
            if (reader.HasAttributes)
            {
                int iMax = reader.AttributeCount;
                for(int i = 0; i < iMax; ++i)
                {
                    reader.MoveToAttribute (i);
                    switch (reader.Name)
                    {
                        case "val":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref val, reader);
                            break;
                        default:
                            LearnAttribute (reader.Name, reader.Value);
                            break;
                    }
                }
                reader.MoveToElement ();
            }
            return true;
        }


    }

    /// CT_schemeClr
    internal class CT_schemeClr : XlsxBase
    {
        /// <summary>
        /// Holds the val attribute of the scheme colour itself. It is separate from the val
        /// attributes held inside each modifier child.
        /// </summary>
        internal XlsxBaseAttr      val;
        /// <summary>
        /// Each modifier field holds one CT_shade reference, filled through the ref-based
        /// single-child macro, and four tags share the CT_shade type. A child added through
        /// CreateShade is not stored in these fields.
        /// </summary>
        internal CT_shade       shade;       // <a:shade>
        internal CT_shade       alpha;       // <a:alpha>
        internal CT_shade       lumMod;       // <a:lumMod>
        internal CT_shade       lumOff;       // <a:lumOff>

        /// CT_schemeClr
        public CT_schemeClr () : base () { }

        /// CT_schemeClr
        public CT_schemeClr (XlsxNode node, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (node);
        }


        /// CT_schemeClr
        public CT_schemeClr (XmlReader reader, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (reader);
        }


        /// <summary>
        /// Clears the four modifier references only when not yet disposed and disposing is true. It
        /// then calls the base on every path, including calls with disposing false.
        /// </summary>
        protected override void Dispose (bool disposing)
        {
            if(disposed == false)
            {
                if (disposing)
                {
                    shade = null;
                    alpha = null;
                    lumMod = null;
                    lumOff = null;
                }
            }
            base.Dispose (disposing);
        }


        /// <summary>
        /// DOM read of attributes, then children. A GetItem failure in either loop returns false
        /// with earlier items already applied.
        /// </summary>
        internal override bool GetElementData (XlsxNode node)
        {
            SetOriginalNodeName (node);
            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
            int i, iMax;
            for(i = 0, iMax = attrs.length; i < iMax; ++i)
            {
                if (!attrs.GetItem(i))
                    return false;
                XlsxAttribute attr = attrs.currentItem;
                switch (attr.sName)
                {
                    case "val":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref val, attr);
                        break;
                    default:
                        LearnAttribute (attr.sName, attr.sValue);
                        break;
                }
            }
            
            //Child Element
            XlsxNodeList children = new XlsxNodeList(node.node);
            for (i = 0, iMax = children.length; i < iMax; ++i)
            {
                if (!children.GetItem(i))
                    return false;
                if(children.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode childNode = children.currentItem;
                    switch (childNode.sName)
                    {
                        // Each modifier tag selects its own field by ref. For example, an a:lumMod
                        // child fills lumMod while shade, alpha and lumOff stay as they were.
                        case "a:shade":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_shade> (ref shade, childNode);
                            break;
                        case "a:alpha":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_shade> (ref alpha, childNode);
                            break;
                        case "a:lumMod":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_shade> (ref lumMod, childNode);
                            break;
                        case "a:lumOff":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_shade> (ref lumOff, childNode);
                            break;
                        // Any tag other than the four modifiers, such as another colour transform,
                        // goes to the default node list.
                        default:
                            AppendDefaultNodeList (childNode);
                            break;
                    }
                }
            }
            return true;
        }


        /// <summary>
        /// Reader read of val and any other attributes, then a content loop that dispatches the
        /// four modifier tags by prefixed name.
        /// </summary>
        internal override bool GetElementData (XmlReader reader)
        {
            SetOriginalNodeName (reader);
            if (reader.HasAttributes)
            {
                int iMax = reader.AttributeCount;
                for(int i = 0; i < iMax; ++i)
                {
                    reader.MoveToAttribute (i);
                    switch (reader.Name)
                    {
                        case "val":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref val, reader);
                            break;
                        default:
                            LearnAttribute (reader.Name, reader.Value);
                            break;
                    }
                }
                reader.MoveToElement ();
            }
            // An empty schemeClr element carries only attributes, so the method returns before the
            // loop to avoid reading past it.
            if (reader.IsEmptyElement)
                return true;
            // Ends on the first EndElement, so each modifier handler must leave the reader past
            // its own subtree.
            while(reader.Read ())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                if(reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "a:shade":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_shade> (ref shade, reader);
                            break;
                        case "a:alpha":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_shade> (ref alpha, reader);
                            break;
                        case "a:lumMod":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_shade> (ref lumMod, reader);
                            break;
                        case "a:lumOff":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_shade> (ref lumOff, reader);
                            break;
                        default:
                            AppendDefaultNodeListXml (reader);
                            break;
                    }
                }
            }
            return true;
        }


        /// create shade
        internal CT_shade CreateShade (string tagName)
        {
            CT_shade newEle; newEle = new CT_shade ();
            // The val attribute object exists before the element is linked or learnt, so the
            // LearnAttribute call below has an object to pass.
            newEle.val = new XlsxBaseAttr ();
            // Links the new element under this node with the given tag name before it is
            // registered in the list.
            newEle.SetParent (this, tagName);
            // A null node with the new element registers it in this node's default node list, the
            // same list that unrecognised parsed children go to.
            AppendDefaultNodeList (null, newEle);
            // Gives val an initial value. LearnAttribute then records an attribute named val, with
            // a null string value, using newEle.val as the attribute object.
            newEle.val.value = "";
            newEle.LearnAttribute ("val", null, newEle.val);
            // Marks this colour node as changed, since a child has been added outside parsing.
            SetModify ();
            return newEle;
        }


    }

    /// CT_bevelB
    internal class CT_bevelB : XlsxBase
    {
        /// <summary>
        /// prst, w and h are the three bevel attributes kept in fields; any other attribute is
        /// learnt.
        /// </summary>
        internal XlsxBaseAttr prst;
        internal XlsxBaseAttr w;
        internal XlsxBaseAttr h;
        /// CT_bevelB
        public CT_bevelB () : base () { }

        /// CT_bevelB
        public CT_bevelB (XlsxNode node, XlsxBase p)
        {
            // Parent first, then attribute parsing; the result flag is not kept.
            SetParent(p);
            this.GetElementData (node);
        }


        /// CT_bevelB
        public CT_bevelB (XmlReader reader, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (reader);
        }


        /// <summary>
        /// Each attribute is matched by name, so the order of the cases does not matter; document
        /// order decides the order in which fields are filled. It stops with false on the first
        /// GetItem failure.
        /// </summary>
        internal override bool GetElementData (XlsxNode node)
        {
            SetOriginalNodeName (node);
            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
            for(int i = 0, iMax = attrs.length; i < iMax; ++i)
            {
                if (!attrs.GetItem(i))
                    return false;
                XlsxAttribute attr = attrs.currentItem;
                switch (attr.sName)
                {
                    case "w":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref w, attr);
                        break;
                    case "h":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref h, attr);
                        break;
                    case "prst":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref prst, attr);
                        break;
                    default:
                        LearnAttribute (attr.sName, attr.sValue);
                        break;
                }
            }
            return true;
        }


        /// <summary>
        /// Reader version of the same three-way match. It reads no content, so the reader stays on
        /// the start tag.
        /// </summary>
        internal override bool GetElementData (XmlReader reader)
        {
            SetOriginalNodeName (reader);
            if (reader.HasAttributes)
            {
                int iMax = reader.AttributeCount;
                for(int i = 0; i < iMax; ++i)
                {
                    reader.MoveToAttribute (i);
                    switch (reader.Name)
                    {
                        case "w":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref w, reader);
                            break;
                        case "h":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref h, reader);
                            break;
                        case "prst":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref prst, reader);
                            break;
                        default:
                            LearnAttribute (reader.Name, reader.Value);
                            break;
                    }
                }
                reader.MoveToElement ();
            }
            return true;
        }


    }

    /// <summary>
    /// Backdrop element without named attributes or typed children. Everything it reads goes to
    /// LearnAttribute or the default node list.
    /// </summary>
    internal class CT_backdrop : XlsxBase
    {

        /// CT_backdrop
        public CT_backdrop () : base () { }

        /// CT_backdrop
        public CT_backdrop (XlsxNode node, XlsxBase p)
        {
            // Parent first, then parsing; the result flag is not kept.
            SetParent(p);
            this.GetElementData (node);
        }


        /// CT_backdrop
        public CT_backdrop (XmlReader reader, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (reader);
        }


        /// <summary>
        /// Only forwards to the base, since no child fields are declared here.
        /// </summary>
        protected override void Dispose (bool disposing)
        {
            base.Dispose (disposing);
        }


        /// <summary>
        /// Both switches have only a default branch, so every attribute goes to LearnAttribute and
        /// every element child to AppendDefaultNodeList. No typed field is filled.
        /// </summary>
        internal override bool GetElementData (XlsxNode node)
        {
            SetOriginalNodeName (node);
            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
            int i, iMax;
            for(i = 0, iMax = attrs.length; i < iMax; ++i)
            {
                if (!attrs.GetItem(i))
                    return false;
                XlsxAttribute attr = attrs.currentItem;
                switch (attr.sName)
                {
                    default:
                        LearnAttribute (attr.sName, attr.sValue);
                        break;
                }
            }
            
            //Child Element
            XlsxNodeList children = new XlsxNodeList(node.node);
            for (i = 0, iMax = children.length; i < iMax; ++i)
            {
                if (!children.GetItem(i))
                    return false;
                if(children.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode childNode = children.currentItem;
                    switch (childNode.sName)
                    {
                        default:
                            AppendDefaultNodeList (childNode);
                            break;
                    }
                }
            }
            return true;
        }


        /// <summary>
        /// In this reader path, each attribute is learnt by its Name and Value, and the reader then
        /// moves back to the element.
        /// </summary>
        internal override bool GetElementData (XmlReader reader)
        {
            SetOriginalNodeName (reader);
            if (reader.HasAttributes)
            {
                int iMax = reader.AttributeCount;
                for(int i = 0; i < iMax; ++i)
                {
                    reader.MoveToAttribute (i);
                    LearnAttribute (reader.Name, reader.Value);
                }
                reader.MoveToElement ();
            }
            // A self-closing backdrop returns here, so the loop never reads nodes that belong to
            // the parent.
            if (reader.IsEmptyElement)
                return true;
            // Every element child goes to AppendDefaultNodeListXml. The first EndElement is taken
            // as the backdrop's own closing tag.
            while(reader.Read ())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                if(reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        default:
                            AppendDefaultNodeListXml (reader);
                            break;
                    }
                }
            }
            return true;
        }

    }

    /// CT_rot
    internal class CT_rot : XlsxBase
    {
        /// <summary>
        /// lat, lon and rev are the three rotation attributes kept in fields; CT_rot is
        /// attribute-only.
        /// </summary>
        internal XlsxBaseAttr lat;
        internal XlsxBaseAttr lon;
        internal XlsxBaseAttr rev;

        /// CT_rot
        public CT_rot () : base () { }

        /// CT_rot
        public CT_rot (XlsxNode node, XlsxBase p)
        {
            // Parent first, then parsing; the result flag is not kept.
            SetParent(p);
            this.GetElementData (node);
        }


        /// CT_rot
        public CT_rot (XmlReader reader, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (reader);
        }


        /// <summary>
        /// DOM read matching lat, lon and rev by full name. Other attributes are learnt, and a
        /// GetItem failure returns false.
        /// </summary>
        internal override bool GetElementData (XlsxNode node)
        {
            SetOriginalNodeName (node);
            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
            for(int i = 0, iMax = attrs.length; i < iMax; ++i)
            {
                if (!attrs.GetItem(i))
                    return false;
                XlsxAttribute attr = attrs.currentItem;
                switch (attr.sName)
                {
                    case "lat":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref lat, attr);
                        break;
                    case "lon":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref lon, attr);
                        break;
                    case "rev":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref rev, attr);
                        break;
                    default:
                        LearnAttribute (attr.sName, attr.sValue);
                        break;
                }
            }
            return true;
        }


        /// <summary>
        /// Reader read of the same attributes. It reads no content, so the reader ends on the start
        /// tag.
        /// </summary>
        internal override bool GetElementData (XmlReader reader)
        {
            SetOriginalNodeName (reader);
            if (reader.HasAttributes)
            {
                int iMax = reader.AttributeCount;
                for(int i = 0; i < iMax; ++i)
                {
                    reader.MoveToAttribute (i);
                    switch (reader.Name)
                    {
                        case "lat":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref lat, reader);
                            break;
                        case "lon":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref lon, reader);
                            break;
                        case "rev":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref rev, reader);
                            break;
                        default:
                            LearnAttribute (reader.Name, reader.Value);
                            break;
                    }
                }
                reader.MoveToElement ();
            }
            return true;
        }


    }

    /// CT_lightRig
    internal class CT_lightRig : XlsxBase
    {
        /// <summary>
        /// dir and rig are stored as attribute fields; rot holds the single a:rot child parsed as
        /// CT_rot.
        /// </summary>
        internal XlsxBaseAttr dir;
        internal XlsxBaseAttr rig;
        internal CT_rot rot;

        /// CT_lightRig
        public CT_lightRig () : base () { }

        /// CT_lightRig
        public CT_lightRig (XlsxNode node, XlsxBase p)
        {
            // Parent first, then parsing; the result flag is not kept.
            SetParent(p);
            this.GetElementData (node);
        }


        /// CT_lightRig
        public CT_lightRig (XmlReader reader, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (reader);
        }


        /// <summary>
        /// Drops the rot reference on the first disposing call, then always calls the base.
        /// </summary>
        protected override void Dispose (bool disposing)
        {
            if(disposed == false)
            {
                if (disposing)
                {
                    rot = null;
                }
            }
            base.Dispose (disposing);
        }


        /// <summary>
        /// DOM read of dir and rig, then children, with a:rot typed and other elements sent to the
        /// default list. Either loop returns false on a GetItem failure.
        /// </summary>
        internal override bool GetElementData (XlsxNode node)
        {
            SetOriginalNodeName (node);
            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
            int i, iMax;
            for(i = 0, iMax = attrs.length; i < iMax; ++i)
            {
                if (!attrs.GetItem(i))
                    return false;
                XlsxAttribute attr = attrs.currentItem;
                switch (attr.sName)
                {
                    case "dir":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref dir, attr);
                        break;
                    case "rig":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref rig, attr);
                        break;
                    default:
                        LearnAttribute (attr.sName, attr.sValue);
                        break;
                }
            }
            
            //Child Element
            XlsxNodeList children = new XlsxNodeList(node.node);
            for (i = 0, iMax = children.length; i < iMax; ++i)
            {
                if (!children.GetItem(i))
                    return false;
                if(children.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode childNode = children.currentItem;
                    switch (childNode.sName)
                    {
                        // a:rot fills the rot field by ref through the single-child macro. The
                        // same CT_rot type is reused by CT_camera.
                        case "a:rot":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_rot> (ref rot, childNode);
                            break;
                        default:
                            AppendDefaultNodeList (childNode);
                            break;
                    }
                }
            }
            return true;
        }


        /// <summary>
        /// Reader read. It follows the same attribute match, then reads content until the first
        /// EndElement, dispatching a:rot by name.
        /// </summary>
        internal override bool GetElementData (XmlReader reader)
        {
            SetOriginalNodeName (reader);
            if (reader.HasAttributes)
            {
                int iMax = reader.AttributeCount;
                for(int i = 0; i < iMax; ++i)
                {
                    reader.MoveToAttribute (i);
                    switch (reader.Name)
                    {
                        case "dir":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref dir, reader);
                            break;
                        case "rig":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref rig, reader);
                            break;
                        default:
                            LearnAttribute (reader.Name, reader.Value);
                            break;
                    }
                }
                reader.MoveToElement ();
            }
            // A self-closing light rig has no content or closing tag, so it returns after the
            // attributes.
            if (reader.IsEmptyElement)
                return true;
            while(reader.Read ())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                if(reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "a:rot":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_rot> (ref rot, reader);
                            break;
                        default:
                            AppendDefaultNodeListXml (reader);
                            break;
                    }
                }
            }
            return true;
        }


    }


    /// CT_camera
    internal class CT_camera : XlsxBase
    {
        /// <summary>
        /// fov, prst and zoom are kept as attribute fields; rot is the optional a:rot child, shared
        /// in type with CT_lightRig.
        /// </summary>
        internal XlsxBaseAttr fov;
        internal XlsxBaseAttr prst;
        internal XlsxBaseAttr zoom;
        internal CT_rot rot;

        /// CT_camera
        public CT_camera () : base () { }

        /// CT_camera
        public CT_camera (XlsxNode node, XlsxBase p)
        {
            // Parent first, then parsing; the result flag is not kept.
            SetParent(p);
            this.GetElementData (node);
        }


        /// CT_camera
        public CT_camera (XmlReader reader, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (reader);
        }


        /// <summary>
        /// Releases rot only when not yet disposed and disposing is true, then hands off to the
        /// base in every case.
        /// </summary>
        protected override void Dispose (bool disposing)
        {
            if(disposed == false)
            {
                if (disposing)
                {
                    rot = null;
                }
            }
            base.Dispose (disposing);
        }


        /// <summary>
        /// DOM read of three named attributes and then of children. Only a:rot is typed; other
        /// element children go to the default list.
        /// </summary>
        internal override bool GetElementData (XlsxNode node)
        {
            SetOriginalNodeName (node);
            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
            int i, iMax;
            for(i = 0, iMax = attrs.length; i < iMax; ++i)
            {
                if (!attrs.GetItem(i))
                    return false;
                XlsxAttribute attr = attrs.currentItem;
                switch (attr.sName)
                {
                    case "fov":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref fov, attr);
                        break;
                    case "prst":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref prst, attr);
                        break;
                    case "zoom":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref zoom, attr);
                        break;
                    default:
                        LearnAttribute (attr.sName, attr.sValue);
                        break;
                }
            }
            
            //Child Element
            XlsxNodeList children = new XlsxNodeList(node.node);
            for (i = 0, iMax = children.length; i < iMax; ++i)
            {
                if (!children.GetItem(i))
                    return false;
                if(children.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode childNode = children.currentItem;
                    switch (childNode.sName)
                    {
                        // The rotation child is stored through a ref to the rot field, as in
                        // CT_lightRig.
                        case "a:rot":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_rot> (ref rot, childNode);
                            break;
                        default:
                            AppendDefaultNodeList (childNode);
                            break;
                    }
                }
            }
            return true;
        }


        /// <summary>
        /// Reader read. It matches fov, prst and zoom by the reader's prefixed name, then reads
        /// content until the first EndElement.
        /// </summary>
        internal override bool GetElementData (XmlReader reader)
        {
            SetOriginalNodeName (reader);
            if (reader.HasAttributes)
            {
                int iMax = reader.AttributeCount;
                for(int i = 0; i < iMax; ++i)
                {
                    reader.MoveToAttribute (i);
                    switch (reader.Name)
                    {
                        case "fov":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref fov, reader);
                            break;
                        case "prst":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref prst, reader);
                            break;
                        case "zoom":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref zoom, reader);
                            break;
                        default:
                            LearnAttribute (reader.Name, reader.Value);
                            break;
                    }
                }
                reader.MoveToElement ();
            }
            // An empty camera element carries only attributes and has no closing tag to wait for.
            if (reader.IsEmptyElement)
                return true;
            while(reader.Read ())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                    break;
                if(reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "a:rot":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_rot> (ref rot, reader);
                            break;
                        default:
                            AppendDefaultNodeListXml (reader);
                            break;
                    }
                }
            }
            return true;
        }


    }

    /// CT_ext
    internal class CT_ext : XlsxBase
    {
        /// <summary>
        /// cx and cy are the two size attributes kept in fields; CT_ext has no children.
        /// </summary>
        internal XlsxBaseAttr cx;
        internal XlsxBaseAttr cy;
        /// CT_ext
        public CT_ext () : base () { }

        /// CT_ext
        public CT_ext (XlsxNode node, XlsxBase p)
        {
            // Parent first, then parsing; the result flag is not kept.
            SetParent(p);
            this.GetElementData (node);
        }


        /// CT_ext
        public CT_ext (XmlReader reader, XlsxBase p)
        {
            SetParent(p);
            this.GetElementData (reader);
        }


        /// <summary>
        /// DOM read of cx and cy by exact name; other attributes are learnt, and a GetItem failure
        /// returns false.
        /// </summary>
        internal override bool GetElementData (XlsxNode node)
        {
            SetOriginalNodeName (node);
            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);
            for(int i = 0, iMax = attrs.length; i < iMax; ++i)
            {
                if (!attrs.GetItem(i))
                    return false;
                XlsxAttribute attr = attrs.currentItem;
                switch (attr.sName)
                {
                    case "cx":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref cx, attr);
                        break;
                    case "cy":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref cy, attr);
                        break;
                    default:
                        LearnAttribute (attr.sName, attr.sValue);
                        break;
                }
            }
            return true;
        }


        /// <summary>
        /// Reader read of cx and cy. With no content loop, the reader stays on the element's start
        /// tag after MoveToElement.
        /// </summary>
        internal override bool GetElementData (XmlReader reader)
        {
            SetOriginalNodeName (reader);
            if (reader.HasAttributes)
            {
                int iMax = reader.AttributeCount;
                for(int i = 0; i < iMax; ++i)
                {
                    reader.MoveToAttribute (i);
                    switch (reader.Name)
                    {
                        case "cx":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref cx, reader);
                            break;
                        case "cy":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES (ref cy, reader);
                            break;
                        default:
                            LearnAttribute (reader.Name, reader.Value);
                            break;
                    }
                }
                reader.MoveToElement ();
            }
            return true;
        }


    }
}
