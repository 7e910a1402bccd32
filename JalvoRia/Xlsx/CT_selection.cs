/*
 * Reads a sheetView's selection element and captures the activeCell and sqref attributes as raw
 * XlsxBaseAttr values, from either a DOM node or a streaming XmlReader. Attributes without a case
 * here, including activeCellId, pane and simple, go to LearnAttribute with their name and value.
 * Those fields therefore stay null after parsing.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    class CT_selection : XlsxBase
    {
        /// <summary>
        /// Fields hold the text as read; no cell reference is converted to coordinates in this
        /// class.
        /// </summary>
        internal XlsxBaseAttr activeCell;       // =detCoord, ST_CellRef
        internal XlsxBaseAttr activeCellId;     // = 0, ST_ActiveCellId = "0"
        internal XlsxBaseAttr pane;     // ST_Pane
        internal XlsxBaseAttr simple;   // = false, XSD_BOOLEAN
        internal XlsxBaseAttr sqref;        // detCoord, ST_Sqref

        public CT_selection()
        {
        }

        public CT_selection(XlsxNode node , XlsxBase p)
        {
            SetParent(p, null);

            //子孫以下の解析
            GetElementData(node);
        }

        public CT_selection(XmlReader reader , XlsxBase p)
        {
            SetParent(p, null);

            //子孫以下の解析
            GetElementData(reader);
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
                if (!attrMap.GetItem(i))
                {
                    return false;
                }

                XlsxAttribute currentAttr = attrMap.currentItem;

                // Only these two names get their own field, and the switch is ordinal and
                // case-sensitive.
                switch (currentAttr.sName)
                {
                    case "activeCell":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref activeCell, currentAttr);
                        break;

                    case "sqref":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref sqref, currentAttr);
                        break;

                    default:
                        LearnAttribute(currentAttr.sName, currentAttr.sValue, null, false, -1);
                        break;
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
                    // Positions the reader on the i-th attribute, so Name and Value refer to it.
                    reader.MoveToAttribute(i);

                    switch (reader.Name)
                    {
                        case "activeCell":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref activeCell, reader);
                            break;

                        case "sqref":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref sqref, reader);
                            break;

                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false, -1);
                            break;
                    }
                }
                // Returns to the element node once every attribute has been visited.
                reader.MoveToElement();
            }

            #endregion
            return true;
        }

    }
}
