/*
 * Maps DrawingML shape-geometry, transform, picture-fill and picture-lock elements onto typed node
 * objects derived from XlsxBase. Each class can be filled either from an already-loaded XlsxNode
 * tree or from a forward-only XmlReader. Both paths send known attribute names into XlsxBaseAttr
 * fields and known child tags into typed child objects. Every other attribute goes to
 * LearnAttribute and every other child element goes to the default node list. The Create* helpers
 * on CT_prstGeom, CT_xfrm and CT_stretch work in the opposite direction: they build a new child
 * from an XlsxDrawValue, attach it through AppendDefaultNodeList and call SetModify.
 */
namespace JalvoRia.Xlsx
{
    using System.Xml;

    /// <summary>
    /// Element holding a list of a:gd entries. It maps no attribute to a field, so its only typed
    /// content is the gd children.
    /// </summary>
    internal class CT_avLst : XlsxBase
    {
        /// <summary>
        /// Bare constructor used by CT_prstGeom.CreateAvLst, which sets the parent and adds the gd
        /// children itself instead of parsing.
        /// </summary>
        public CT_avLst()
        {
        }
        /// <summary>
        /// SetParent runs before GetElementData, so the parent link already exists while attributes
        /// and children are parsed. The bool result of GetElementData is dropped, so a failed parse
        /// still yields a partly filled object.
        /// </summary>
        public CT_avLst(XlsxNode node, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(node);
        }
        /// <summary>
        /// Streaming counterpart of the node constructor. When the parse returns, the reader is
        /// left wherever GetElementData stopped.
        /// </summary>
        public CT_avLst(XmlReader reader, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(reader);
        }

        /// <summary>
        /// This class keeps no references of its own to release. base.Dispose is still called in
        /// every case, including when disposed is already true.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (this.disposed == false)
            {
                if (disposing)
                {

                }
            }

            base.Dispose(disposing);
        }
        internal override bool GetElementData(XlsxNode node)
        {
            // The element's name is recorded before any attribute or child is read.
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);

            int i;
            int nAttrsCount = attrs.length;

            for (i = 0; i < nAttrsCount; i++)
            {
                // A failed attribute fetch stops the parse with false. Attributes read before it
                // stay learned.
                if (!attrs.GetItem(i)) return false;

                // No attribute of a:avLst maps to a field, so each one is passed to LearnAttribute
                // with no attribute object and false.
                LearnAttribute(attrs.currentItem.sName, attrs.currentItem.sValue, null, false);
            }

            // nAttrsCount is reused here to hold the number of child nodes, not attributes.
            XlsxNodeList childNodeList = new XlsxNodeList((XmlElement)(node.node));
            nAttrsCount = childNodeList.length;

            for (int j = 0; j < nAttrsCount; j++)
            {
                if (!childNodeList.GetItem(j, false)) return false;

                // Child nodes that are not elements, such as text or comments, are skipped without
                // being stored.
                if (childNodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode node_X = childNodeList.currentItem;

                    switch (node_X.sName)
                    {
                        case ("a:gd"):
                            // Each a:gd goes through the array form of the child macro. CT_avLst
                            // is the one class in this file that uses it; the others use the
                            // single-node form with a ref field.
                            this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_gd>(node_X);
                            break;
                        default:
                            // Unrecognised children are still kept through the default node list
                            // rather than dropped.
                            AppendDefaultNodeList(node_X, null);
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
                int nAttrsCount = reader.AttributeCount;

                for (int i = 0; i < nAttrsCount; i++)
                {
                    // MoveToAttribute(i) positions the reader on the i-th attribute, so Name and
                    // Value below give that attribute's name and text.
                    reader.MoveToAttribute(i);

                    LearnAttribute(reader.Name, reader.Value, null, false);
                }

                // Returns the reader to the element node. Without this, the IsEmptyElement check
                // and Read below would start from the last attribute.
                reader.MoveToElement();
            }

            // A self-closing element has no end tag. Reading on would consume the parent's
            // following nodes as if they were children.
            if (reader.IsEmptyElement) return true;

            while (reader.Read())
            {
                // The loop ends at the first end tag it sees. This works only if each child
                // handler consumes its own nested content; otherwise a child's end tag would end
                // this element early.
                if (reader.NodeType == XmlNodeType.EndElement) break;

                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case ("a:gd"):

                            // The streaming path reaches the same array macro as the node path, so
                            // both produce the same gd collection.
                            this.GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_gd>(reader);
                            break;
                        default:
                            // Unrecognised child elements are stored from the reader instead of
                            // being skipped.
                            AppendDefaultNodeListXml(reader, null);
                            break;
                    }
                }


            }



            return true;
        }
    }

    /// <summary>
    /// Preset geometry element. It holds the prst attribute and an optional a:avLst list of adjust
    /// values.
    /// </summary>
    internal class CT_prstGeom : XlsxBase
    {
        /// <summary>
        /// Value of the prst attribute. It stays null when the attribute is absent.
        /// </summary>
        internal XlsxBaseAttr prst;

        /// <summary>
        /// Parsed a:avLst child. CreateAvLst does not assign this field.
        /// </summary>
        internal CT_avLst avLst;


        public CT_prstGeom()
        {
        }
        public CT_prstGeom(XlsxNode node, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(node);
        }
        public CT_prstGeom(XmlReader reader, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(reader);
        }

        protected override void Dispose(bool disposing)
        {
            if (this.disposed == false)
            {
                if (disposing)
                {
                    // Drops the reference to the child list before the base class disposes.
                    avLst = null;
                }
            }

            base.Dispose(disposing);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);

            int i;
            int nAttrsCount = attrs.length;
            XlsxAttribute attr;

            for (i = 0; i < nAttrsCount; i++)
            {
                if (!attrs.GetItem(i)) return false;

                attr = attrs.currentItem;

                // Only prst is mapped to a field; every other attribute name falls to
                // LearnAttribute.
                switch (attr.sName)
                {
                    case ("prst"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref prst, attr);
                        break;
                    default:
                        LearnAttribute(attr.sName, attr.sValue, null, false);
                        break;
                }
            }

            XlsxNodeList childNodeList = new XlsxNodeList((XmlElement)(node.node));
            nAttrsCount = childNodeList.length;

            for (int j = 0; j < nAttrsCount; j++)
            {
                if (!childNodeList.GetItem(j, false)) return false;

                if (childNodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode node_X = childNodeList.currentItem;

                    switch (node_X.sName)
                    {
                        case ("a:avLst"):
                            // An a:avLst child goes into the single avLst field through the ref
                            // form of the macro.
                            this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_avLst>(ref avLst, node_X);
                            break;
                        default:
                            AppendDefaultNodeList(node_X, null);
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
                int nAttrsCount = reader.AttributeCount;

                for (int i = 0; i < nAttrsCount; i++)
                {
                    reader.MoveToAttribute(i);

                    switch (reader.Name)
                    {
                        case ("prst"):
                            // Reader overload of the same attribute macro, reading the attribute
                            // the reader is currently positioned on.
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref prst, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false);
                            break;
                    }
                }
                reader.MoveToElement();
            }

            // Same self-closing guard as CT_avLst: an empty a:prstGeom has no children or end tag
            // to read.
            if (reader.IsEmptyElement) return true;

            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement) break;

                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case ("a:avLst"):

                            // Streaming counterpart of the a:avLst mapping in the node path.
                            this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_avLst>(ref avLst, reader);
                            break;
                        default:
                            AppendDefaultNodeListXml(reader, null);
                            break;
                    }
                }


            }



            return true;
        }

        /// <summary>
        /// Builds a new a:avLst from up to five adjust values in drawValue.YellowPoints and
        /// attaches it to this element. Example: YellowPoints = {25000, MaxValue, MaxValue,
        /// MaxValue, MaxValue} yields one gd with name "adj" and fmla "val 25000". YellowPoints =
        /// {10, 20, MaxValue, ...} yields "adj1"/"val 10" and "adj2"/"val 20".
        /// </summary>
        internal CT_avLst CreateAvLst(string tagName, XlsxDrawValue drawValue)
        {
            CT_avLst o = new CT_avLst();
            // The tag name comes from the caller, because no source node exists to take it from.
            o.SetParent(this, tagName);

            // Reads indices 0 through 4 of YellowPoints, so it needs at least five entries.
            for (int i = 0; i < 5; i++)
            {
                // int.MaxValue marks an empty slot, and no gd is created for it.
                if (drawValue.YellowPoints[i] != int.MaxValue)
                {
                    CT_gd o_gd = new CT_gd();
                    // name and fmla are created here because a bare CT_gd has no attribute objects
                    // until a parse fills them.
                    o_gd.name = new XlsxBaseAttr();
                    o_gd.fmla = new XlsxBaseAttr();
                    o_gd.SetParent(o, "a:gd");

                    // The gd is attached to the new list, not to this element.
                    o.AddChild(o_gd, -1, null);

                    // The unnumbered name "adj" is used only when slot 0 is set and slot 1 is
                    // empty. Slots 2 to 4 do not affect this test, so {5, MaxValue, 7, ...} gives
                    // "adj" and "adj3".
                    if (i == 0 && drawValue.YellowPoints[1] == int.MaxValue)
                    {
                        o_gd.name.value = "adj";

                    }
                    else
                    {
                        // The number follows the slot index, not how many entries were made. Slots
                        // 0 and 2 set with slot 1 empty give "adj" and "adj3", while slots 1 and 3
                        // give "adj2" and "adj4".
                        o_gd.name.value = string.Format("adj{0}", i + 1);
                    }
                    // The formula text is "val " plus the raw integer, so 50000 becomes "val
                    // 50000".
                    o_gd.fmla.value = string.Format("val {0}", drawValue.YellowPoints[i]);
                    // Both attributes are learned with a null string and the attribute object, so
                    // the gd refers to the same XlsxBaseAttr instances held in its fields.
                    o_gd.LearnAttribute("name", null, o_gd.name, false);
                    o_gd.LearnAttribute("fmla", null, o_gd.fmla, false);
                }
            }

            // default
            AppendDefaultNodeList(null, o);

            // Marks this element as changed after the new list has been attached.
            SetModify();

            // The new list is returned without being stored in the avLst field.
            return o;
        }


    }

    /// <summary>
    /// Offset element carrying x and y attributes. It has no child mapping.
    /// </summary>
    internal class CT_off : XlsxBase
    {
        /// <summary>
        /// Text value of the x attribute. It is null when the attribute is absent, and CreateOff
        /// fills it from drawValue.off_x.
        /// </summary>
        internal XlsxBaseAttr x;
        internal XlsxBaseAttr y;
        public CT_off()
        {
        }
        public CT_off(XlsxNode node, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(node);
        }
        public CT_off(XmlReader reader, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(reader);
        }


        /// <summary>
        /// Reads attributes only. Child nodes of the element are neither visited nor stored.
        /// </summary>
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);

            int i;
            int nAttrsCount = attrs.length;

            for (i = 0; i < nAttrsCount; i++)
            {
                if (!attrs.GetItem(i)) return false;

                XlsxAttribute attr = attrs.currentItem;

                switch (attr.sName)
                {
                    case ("x"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref x, attr);
                        break;
                    case ("y"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref y, attr);
                        break;
                    default:
                        LearnAttribute(attr.sName, attr.sValue, null, false);
                        break;
                }
            }

            // Returns true after the attributes. The only false result comes from a failed
            // GetItem.
            return true;
        }
        /// <summary>
        /// Reads attributes, then moves back to the element. It does not call Read, so the reader
        /// is left on the start tag.
        /// </summary>
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);

            if (reader.HasAttributes)
            {
                int nAttrsCount = reader.AttributeCount;

                for (int i = 0; i < nAttrsCount; i++)
                {
                    reader.MoveToAttribute(i);

                    switch (reader.Name)
                    {
                        // x and y are the mapped names; others go to LearnAttribute unchanged.
                        case ("x"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref x, reader);
                            break;
                        case ("y"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref y, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false);
                            break;
                    }
                }
                reader.MoveToElement();
            }

            return true;
        }
    }

    /// <summary>
    /// Transform element. It holds flip and rotation attributes plus one a:off and one a:ext child.
    /// </summary>
    internal class CT_xfrm : XlsxBase
    {
        /// <summary>
        /// flipH, flipV and rot keep the attribute text as parsed. Nothing here converts them to
        /// numbers or booleans.
        /// </summary>
        internal XlsxBaseAttr flipH;
        internal XlsxBaseAttr flipV;
        internal XlsxBaseAttr rot;

        /// <summary>
        /// Parsed a:ext child. CreateExt does not assign it.
        /// </summary>
        internal CT_ext ext;
        /// <summary>
        /// Parsed a:off child. CreateOff does not assign it.
        /// </summary>
        internal CT_off off;

        public CT_xfrm()
        {
        }
        public CT_xfrm(XlsxNode node, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(node);
        }
        public CT_xfrm(XmlReader reader, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(reader);
        }

        protected override void Dispose(bool disposing)
        {
            if (this.disposed == false)
            {
                if (disposing)
                {
                    // Both child references are dropped when disposing, before the base class
                    // disposes.
                    ext = null;
                    off = null;
                }
            }

            base.Dispose(disposing);
        }
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);

            int i;
            int nAttrsCount = attrs.length;
            XlsxAttribute attr;

            for (i = 0; i < nAttrsCount; i++)
            {
                if (!attrs.GetItem(i)) return false;

                attr = attrs.currentItem;

                switch (attr.sName)
                {
                    // Each of the three mapped names fills its own field; any other attribute goes
                    // to LearnAttribute.
                    case ("flipH"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref flipH, attr);
                        break;
                    case ("flipV"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref flipV, attr);
                        break;
                    case ("rot"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref rot, attr);
                        break;

                    default:
                        LearnAttribute(attr.sName, attr.sValue, null, false);
                        break;
                }
            }

            XlsxNodeList childNodeList = new XlsxNodeList((XmlElement)(node.node));
            nAttrsCount = childNodeList.length;

            for (int j = 0; j < nAttrsCount; j++)
            {
                if (!childNodeList.GetItem(j, false)) return false;

                if (childNodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode node_X = childNodeList.currentItem;

                    switch (node_X.sName)
                    {
                        case ("a:ext"):
                            // a:ext and a:off each go to a single field. The class itself does not
                            // check for a repeated tag.
                            this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_ext>(ref ext, node_X);
                            break;
                        case ("a:off"):
                            this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_off>(ref off, node_X);
                            break;
                        default:
                            // Child elements other than a:ext and a:off are kept through the
                            // default node list.
                            AppendDefaultNodeList(node_X, null);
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
                int nAttrsCount = reader.AttributeCount;

                for (int i = 0; i < nAttrsCount; i++)
                {
                    reader.MoveToAttribute(i);

                    switch (reader.Name)
                    {
                        case ("flipH"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref flipH, reader);
                            break;
                        case ("flipV"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref flipV, reader);
                            break;
                        case ("rot"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref rot, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false);
                            break;
                    }
                }
                reader.MoveToElement();
            }

            // Self-closing a:xfrm ends here with only its attributes read.
            if (reader.IsEmptyElement) return true;

            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement) break;

                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case ("a:ext"):
                            // The streaming path handles the same two child tags as the node path.
                            this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_ext>(ref ext, reader);
                            break;
                        case ("a:off"):
                            this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_off>(ref off, reader);
                            break;
                        default:
                            AppendDefaultNodeListXml(reader, null);
                            break;
                    }
                }
            }



            return true;
        }

        /// <summary>
        /// Creates an a:off from drawValue.off_x and off_y. For example, off_x 914400 becomes the
        /// attribute text "914400".
        /// </summary>
        internal CT_off CreateOff(string tagName, XlsxDrawValue drawValue)
        {
            CT_off o = new CT_off();
            // x and y get fresh attribute objects so that values can be assigned before
            // LearnAttribute registers them.
            o.x = new XlsxBaseAttr();
            o.y = new XlsxBaseAttr();

            o.SetParent(this, tagName);

            // The child is appended to this element's default list before its values are filled
            // in. The values are set on the same object afterwards.
            AppendDefaultNodeList(null, o);

            o.x.value = drawValue.off_x.ToString();
            o.y.value = drawValue.off_y.ToString();
            // Each attribute is learned with a null string and its XlsxBaseAttr object, matching
            // CreateAvLst.
            o.LearnAttribute("x", null, o.x, false);
            o.LearnAttribute("y", null, o.y, false);

            // Marks this element as changed once the new offset is attached.
            SetModify();
            return o;
        }
        /// <summary>
        /// Same construction order as CreateOff, but it fills cx and cy from drawValue.ext_cx and
        /// ext_cy.
        /// </summary>
        internal CT_ext CreateExt(string tagName, XlsxDrawValue drawValue)
        {
            CT_ext o = new CT_ext();

            o.cx = new XlsxBaseAttr();
            o.cy = new XlsxBaseAttr();

            o.SetParent(this, tagName);

            // Attached to this element before cx and cy receive their values, as in CreateOff.
            AppendDefaultNodeList(null, o);

            o.cx.value = drawValue.ext_cx.ToString();
            o.cy.value = drawValue.ext_cy.ToString();
            o.LearnAttribute("cx", null, o.cx, false);
            o.LearnAttribute("cy", null, o.cy, false);

            // Marks this element as changed; the returned object is not stored in the ext field.
            SetModify();

            return o;
        }


    }

    // rect
    internal class CT_COMMON_has_rect_only : XlsxBase
    {
        /// <summary>
        /// Edge attributes b, l, r and t of a rectangle element. CT_stretch uses this class for
        /// a:fillRect.
        /// </summary>
        internal XlsxBaseAttr b;
        internal XlsxBaseAttr l;
        internal XlsxBaseAttr r;
        internal XlsxBaseAttr t;
        public CT_COMMON_has_rect_only()
        {
        }
        public CT_COMMON_has_rect_only(XlsxNode node, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(node);
        }
        public CT_COMMON_has_rect_only(XmlReader reader, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(reader);
        }

        /// <summary>
        /// Parses attributes only. Any child nodes are not visited or stored.
        /// </summary>
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);

            int i;
            int nAttrsCount = attrs.length;
            XlsxAttribute attr;

            for (i = 0; i < nAttrsCount; i++)
            {
                if (!attrs.GetItem(i)) return false;

                attr = attrs.currentItem;

                switch (attr.sName)
                {
                    // Each of the four edge names maps to its own field; other names go to
                    // LearnAttribute.
                    case ("b"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref b, attr);
                        break;
                    case ("l"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref l, attr);
                        break;
                    case ("r"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r, attr);
                        break;
                    case ("t"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref t, attr);
                        break;

                    default:
                        LearnAttribute(attr.sName, attr.sValue, null, false);
                        break;
                }
            }

            return true;
        }
        /// <summary>
        /// Streaming parse that stops after the attributes and leaves the reader on the start tag.
        /// </summary>
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);

            if (reader.HasAttributes)
            {
                int nAttrsCount = reader.AttributeCount;

                for (int i = 0; i < nAttrsCount; i++)
                {
                    reader.MoveToAttribute(i);

                    switch (reader.Name)
                    {
                        case ("b"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref b, reader);
                            break;
                        case ("l"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref l, reader);
                            break;
                        case ("r"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r, reader);
                            break;
                        case ("t"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref t, reader);
                            break;

                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false);
                            break;
                    }
                }
                reader.MoveToElement();
            }

            return true;
        }
    }

    /// <summary>
    /// Stretch element whose only typed child is a:fillRect.
    /// </summary>
    internal class CT_stretch : XlsxBase
    {
        /// <summary>
        /// Parsed a:fillRect child. CreateFillRect does not assign it.
        /// </summary>
        internal CT_COMMON_has_rect_only fillRect;

        public CT_stretch()
        {
        }
        public CT_stretch(XlsxNode node, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(node);
        }
        public CT_stretch(XmlReader reader, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(reader);
        }

        protected override void Dispose(bool disposing)
        {
            if (this.disposed == false)
            {
                if (disposing)
                {
                    // Drops the fill rectangle reference when disposing.
                    fillRect = null;

                }
            }

            base.Dispose(disposing);
        }
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);

            int i;
            int nAttrsCount = attrs.length;

            for (i = 0; i < nAttrsCount; i++)
            {
                if (!attrs.GetItem(i)) return false;

                // No attribute of a:stretch maps to a field, so each one goes to LearnAttribute.
                LearnAttribute(attrs.currentItem.sName, attrs.currentItem.sValue, null, false);
            }

            XlsxNodeList childNodeList = new XlsxNodeList((XmlElement)(node.node));
            nAttrsCount = childNodeList.length;

            for (int j = 0; j < nAttrsCount; j++)
            {
                if (!childNodeList.GetItem(j, false)) return false;

                if (childNodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode node_X = childNodeList.currentItem;

                    switch (node_X.sName)
                    {

                        case ("a:fillRect"):
                            // a:fillRect is parsed into the shared rectangle type through the
                            // single-node macro.
                            this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_rect_only>(ref fillRect, node_X);
                            break;
                        default:
                            AppendDefaultNodeList(node_X, null);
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
                int nAttrsCount = reader.AttributeCount;

                for (int i = 0; i < nAttrsCount; i++)
                {
                    reader.MoveToAttribute(i);

                    LearnAttribute(reader.Name, reader.Value, null, false);
                }

                reader.MoveToElement();
            }

            // An empty a:stretch ends here without reading further.
            if (reader.IsEmptyElement) return true;

            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement) break;

                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case ("a:fillRect"):
                            // Streaming counterpart of the fillRect mapping.
                            this.GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_COMMON_has_rect_only>(ref fillRect, reader);
                            break;
                        default:
                            AppendDefaultNodeListXml(reader, null);
                            break;
                    }
                }


            }



            return true;
        }


        /// <summary>
        /// Creates a fill rectangle with none of b, l, r or t set and attaches it to this element.
        /// drawValue is not read in this method.
        /// </summary>
        internal CT_COMMON_has_rect_only CreateFillRect(string tagName, XlsxDrawValue drawValue)
        {
            CT_COMMON_has_rect_only o = new CT_COMMON_has_rect_only();
            o.SetParent(this, tagName);

            // default
            AppendDefaultNodeList(null, o);

            // Marks this element as changed after attaching the new rectangle.
            SetModify();

            return o;
        }
    }

    /// <summary>
    /// Picture reference element. Its r:embed and r:link attributes point to image relationships.
    /// </summary>
    internal class CT_blip : XlsxBase
    {
        internal XlsxBaseAttr cstate;
        /// <summary>
        /// Filled from an r:embed attribute. It can also be filled from an embed attribute through
        /// the fallbacks in both parse paths.
        /// </summary>
        internal XlsxBaseAttr r_embed;
        internal XlsxBaseAttr r_link;

        internal XlsxBaseAttr m_xmlns_r;

        public CT_blip()
        {
        }
        public CT_blip(XlsxNode node, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(node);
        }
        public CT_blip(XmlReader reader, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(reader);
        }

        protected override void Dispose(bool disposing)
        {
            if (this.disposed == false)
            {
                if (disposing)
                {
                }
            }

            base.Dispose(disposing);
        }
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);

            int i;
            int nAttrsCount = attrs.length;
            XlsxAttribute attr;

            for (i = 0; i < nAttrsCount; i++)
            {
                if (!attrs.GetItem(i)) return false;

                attr = attrs.currentItem;

                switch (attr.sName)
                {
                    case ("cstate"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref cstate, attr);
                        break;
                    // The prefixed names r:embed and r:link are matched as literal strings, so the
                    // prefix text must be exactly "r".
                    case ("r:embed"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r_embed, attr);
                        break;
                    case ("r:link"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r_link, attr);
                        break;
                    default:
                        // An attribute that is not one of the three names first lets
                        // GET_ELEMNTDATA_MACRO_ATTRIBUTES2 try to fill r_embed from an "embed"
                        // entry of the whole map. The attribute is passed to LearnAttribute only
                        // when that call returns false.
                        if (GET_ELEMNTDATA_MACRO_ATTRIBUTES2(ref r_embed, "embed", attrs)) { }
                        else LearnAttribute(attr.sName, attr.sValue, null, false);
                        break;
                }
            }

            XlsxNodeList childNodeList = new XlsxNodeList((XmlElement)(node.node));
            nAttrsCount = childNodeList.length;

            for (int j = 0; j < nAttrsCount; j++)
            {
                if (!childNodeList.GetItem(j, false)) return false;

                if (childNodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode node_X = childNodeList.currentItem;

                    // a:blip maps no child types, so every child element goes to the default node
                    // list.
                    AppendDefaultNodeList(node_X, null);
                }
            }

            return true;
        }
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);

            if (reader.HasAttributes)
            {
                int nAttrsCount = reader.AttributeCount;

                for (int i = 0; i < nAttrsCount; i++)
                {
                    reader.MoveToAttribute(i);

                    switch (reader.Name)
                    {
                        case ("cstate"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref cstate, reader);
                            break;
                        case ("r:embed"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r_embed, reader);
                            break;
                        case ("r:link"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r_link, reader);
                            break;
                        // The reader path matches a bare "embed" name by string and stores it in
                        // r_embed, like the node path's fallback.
                        case ("embed"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref r_embed, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false);
                            break;
                    }
                }
                reader.MoveToElement();
            }

            // A self-closing a:blip ends here after its attributes.
            if (reader.IsEmptyElement) return true;

            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement) break;

                if (reader.NodeType == XmlNodeType.Element)
                {
                    // Every child element read in the streaming path is stored through the default
                    // list.
                    AppendDefaultNodeListXml(reader, null);
                }
            }

            return true;
        }

    }

    /// <summary>
    /// Picture lock element carrying eleven no* attributes. Each attribute fills its own field in
    /// both parse paths.
    /// </summary>
    internal class CT_picLocks : XlsxBase
    {
        /// <summary>
        /// The lock fields keep the raw attribute text. An absent attribute leaves its field null.
        /// </summary>
        internal XlsxBaseAttr noAdjustHandles;
        internal XlsxBaseAttr noChangeArrowheads;
        internal XlsxBaseAttr noChangeAspect;
        internal XlsxBaseAttr noChangeShapeType;
        internal XlsxBaseAttr noCrop;
        internal XlsxBaseAttr noEditPoints;
        internal XlsxBaseAttr noGrp;
        internal XlsxBaseAttr noMove;
        internal XlsxBaseAttr noResize;
        internal XlsxBaseAttr noSelect;
        internal XlsxBaseAttr noRot;
        public CT_picLocks()
        {
        }
        public CT_picLocks(XlsxNode node, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(node);
        }
        public CT_picLocks(XmlReader reader, XlsxBase p)
        {
            this.SetParent(p, null);
            GetElementData(reader);
        }

        protected override void Dispose(bool disposing)
        {
            if (this.disposed == false)
            {
                if (disposing)
                {
                }
            }

            base.Dispose(disposing);
        }
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);

            XlsxAttributeNodeMap attrs = new XlsxAttributeNodeMap(node.node);

            int i;
            int nAttrsCount = attrs.length;
            XlsxAttribute attr;

            for (i = 0; i < nAttrsCount; i++)
            {
                if (!attrs.GetItem(i)) return false;

                attr = attrs.currentItem;

                // Eleven names are matched here; any other attribute goes to LearnAttribute.
                switch (attr.sName)
                {
                    case ("noAdjustHandles"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noAdjustHandles, attr);
                        break;
                    case ("noChangeArrowheads"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noChangeArrowheads, attr);
                        break;
                    case ("noChangeAspect"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noChangeAspect, attr);
                        break;
                    case ("noChangeShapeType"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noChangeShapeType, attr);
                        break;
                    case ("noCrop"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noCrop, attr);
                        break;
                    case ("noEditPoints"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noEditPoints, attr);
                        break;
                    case ("noGrp"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noGrp, attr);
                        break;
                    case ("noMove"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noMove, attr);
                        break;
                    case ("noResize"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noResize, attr);
                        break;
                    case ("noRot"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noRot, attr);
                        break;
                    case ("noSelect"):
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noSelect, attr);
                        break;

                    default:
                        LearnAttribute(attr.sName, attr.sValue, null, false);
                        break;
                }
            }

            XlsxNodeList childNodeList = new XlsxNodeList((XmlElement)(node.node));
            nAttrsCount = childNodeList.length;

            for (int j = 0; j < nAttrsCount; j++)
            {
                if (!childNodeList.GetItem(j, false)) return false;

                if (childNodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode node_X = childNodeList.currentItem;

                    // a:picLocks maps no child types, so each child element goes to the default
                    // node list.
                    AppendDefaultNodeList(node_X, null);
                }
            }
            return true;
        }
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);

            if (reader.HasAttributes)
            {
                int nAttrsCount = reader.AttributeCount;

                for (int i = 0; i < nAttrsCount; i++)
                {
                    reader.MoveToAttribute(i);

                    // The streaming path matches the same eleven names as the node path.
                    switch (reader.Name)
                    {
                        case ("noAdjustHandles"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noAdjustHandles, reader);
                            break;
                        case ("noChangeArrowheads"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noChangeArrowheads, reader);
                            break;
                        case ("noChangeAspect"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noChangeAspect, reader);
                            break;
                        case ("noChangeShapeType"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noChangeShapeType, reader);
                            break;
                        case ("noCrop"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noCrop, reader);
                            break;
                        case ("noEditPoints"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noEditPoints, reader);
                            break;
                        case ("noGrp"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noGrp, reader);
                            break;
                        case ("noMove"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noMove, reader);
                            break;
                        case ("noResize"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noResize, reader);
                            break;
                        case ("noRot"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noRot, reader);
                            break;
                        case ("noSelect"):
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref noSelect, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false);
                            break;
                    }
                }
                reader.MoveToElement();
            }

            // An empty a:picLocks ends after its attributes.
            if (reader.IsEmptyElement) return true;

            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement) break;

                if (reader.NodeType == XmlNodeType.Element)
                {
                    // Child elements read from the stream are stored without being mapped to
                    // fields.
                    AppendDefaultNodeListXml(reader, null);
                }
            }

            return true;
        }
    }
}
