/*
 * Reads one sheetView element of a worksheet and its optional selection child. showZeros,
 * tabSelected and workbookViewId are stored in their own fields. Every other attribute goes
 * through LearnAttribute, including those that have fields here, so those fields stay null. A
 * selection child becomes a CT_selection held in the selection field, and other child elements are
 * kept in the default node list. The DOM and XmlReader paths follow the same rules.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    class CT_sheetView : XlsxBase
    {
        /// <summary>
        /// Fields hold raw attribute text. The defaults noted beside them are schema defaults and
        /// are not filled in when an attribute is absent.
        /// </summary>
        internal XlsxBaseAttr colorId;       // ST_UnsignedIntHex
        internal XlsxBaseAttr defaultGridColor; // = true, XSD_BOOLEAN
        internal XlsxBaseAttr rightToLeft;   // = false, XSD_BOOLEAN
        internal XlsxBaseAttr showFormulas;  // = false, XSD_BOOLEAN
        internal XlsxBaseAttr showGridLines; // = true, XSD_BOOLEAN
        internal XlsxBaseAttr showOutlineSymbols;    // = true, XSD_BOOLEAN
        internal XlsxBaseAttr showRowColHeaders; // = true, XSD_BOOLEAN
        internal XlsxBaseAttr showRuler; // = true, XSD_BOOLEAN
        internal XlsxBaseAttr showWhiteSpace;   // = true, XSD_BOOLEAN
        internal XlsxBaseAttr showZeros; // = true, XSD_BOOLEAN
        internal XlsxBaseAttr tabSelected;   // = false, XSD_BOOLEAN
        internal XlsxBaseAttr topLeftCell;       // ST_CellRef
        internal XlsxBaseAttr view;     // ST_SheetViewType
        internal XlsxBaseAttr windowProtection; // = false, XSD_BOOLEAN
        internal XlsxBaseAttr workbookViewId;     // ST_UnsignedInt
        internal XlsxBaseAttr zoomScale;    // = 100%, ST_UnsignedInt
        internal XlsxBaseAttr zoomScaleNormal;     // = 100%, ST_UnsignedInt
        internal XlsxBaseAttr zoomScalePageLayoutView;      // = 100%, ST_UnsignedInt
        internal XlsxBaseAttr zoomScaleSheetLayoutView;   // = 100%, ST_UnsignedInt

        /// <summary>
        /// The selection child parsed from this view, or null when none appears.
        /// </summary>
        internal CT_selection selection;

        public CT_sheetView()
        {
        }

        public CT_sheetView(XlsxNode node , XlsxBase p)
        {
            this.SetParent(p, null);

            //子孫以下の解析
            this.GetElementData(node);
        }

        public CT_sheetView(XmlReader reader, XlsxBase p)
        {
            this.SetParent(p, null);

            //子孫以下の解析
            this.GetElementData(reader);
        }

        /// <summary>
        /// On disposal only the selection reference is dropped, and the CT_selection itself is not
        /// disposed here. base.Dispose runs in every case.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    this.selection = null;
                }
            }

            base.Dispose(disposing);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            #region dom_get
            SetOriginalNodeName(node);

            //属性を処理
            XlsxAttributeNodeMap attrMap = new XlsxAttributeNodeMap(node.node);

            int length = attrMap.length;
            for (int i = 0; i < length; i++)
            {
                // A failed fetch ends parsing with false, so the attributes and children after it
                // are not read.
                if (!attrMap.GetItem(i))
                {
                    return false;
                }

                XlsxAttribute currentAttr = attrMap.currentItem;

                switch (currentAttr.sName)
                {
                    case "showZeros":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref showZeros, currentAttr);
                        break;
                    case "tabSelected":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref tabSelected, currentAttr);
                        break;
                    case "workbookViewId":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref workbookViewId, currentAttr);
                        break;

                    default:
                        LearnAttribute(currentAttr.sName, currentAttr.sValue, null, false, -1);
                        break;
                }
            }

            //子孫以下の解析
            XlsxNodeList childNodeList = new XlsxNodeList(node.node);

            length = childNodeList.length;
            for (int i = 0; i < length; i++)
            {
                // Children follow the same rule: the result is false as soon as one cannot be
                // fetched.
                if (!childNodeList.GetItem(i, false))
                {
                    return false;
                }

                if (childNodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode childNode = childNodeList.currentItem;
                    switch (childNode.sName)
                    {
                        case "selection":
                            // The field is passed by ref, so the macro can store the parsed
                            // CT_selection in it.
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_selection>(ref selection, childNode);
                            break;

                        default:
                            // Any element other than selection is preserved unparsed in the
                            // default node list.
                            AppendDefaultNodeList(childNode, null, -1, false);
                            break;
                    }
                }
            }
            #endregion
            return true;
        }

        internal override bool GetElementData(XmlReader reader)
        {
            #region xml_get
            SetOriginalNodeName(reader);

            if (reader.HasAttributes)
            {
                int attrLength = reader.AttributeCount;

                for (int i = 0; i < attrLength; i++)
                {
                    // Moves the reader onto the i-th attribute, and reader.Name then gives its
                    // name for the switch.
                    reader.MoveToAttribute(i);

                    switch (reader.Name)
                    {
                        case "showZeros":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref showZeros, reader);
                            break;
                        case "tabSelected":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref tabSelected, reader);
                            break;
                        case "workbookViewId":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref workbookViewId, reader);
                            break;

                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false, -1);
                            break;
                    }
                }
                // Returns to the element node, so IsEmptyElement and Read apply to the sheetView
                // element.
                reader.MoveToElement();
            }

            // A self-closing sheetView has no children, and reading further would run into the
            // parent's content.
            if (reader.IsEmptyElement)
            {
                return true;
            }

            // Stops at the first end tag. That tag is the sheetView's own only if each child
            // handler consumes its own subtree.
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }
                else if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "selection":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_selection>(ref selection, reader);
                            break;

                        default:
                            AppendDefaultNodeListXml(reader, null, -1, false);
                            break;
                    }
                }
            }

            #endregion
            return true;
        }

    }
}
