/*
 * Reads a worksheet's pageMargins element and captures the six margin attributes as raw
 * XlsxBaseAttr values. Both constructors set the parent and then parse, either from a DOM node or
 * from an XmlReader. The two paths match the same attribute names, and any other attribute is kept
 * through LearnAttribute with its name and value. Only attributes are read; no child element is
 * examined on either path.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    class CT_pageMargins : XlsxBase
    {
        /// <summary>
        /// Each field stays null unless its attribute appears. Values are kept as text, so the
        /// defaults noted beside them are not applied here.
        /// </summary>
        internal XlsxBaseAttr bottom;       // = 0.75, XSD_DOUBLE
        internal XlsxBaseAttr footer;       // = 0.3, XSD_DOUBLE
        internal XlsxBaseAttr header;       // = 0.3, XSD_DOUBLE
        internal XlsxBaseAttr left;         // = 0.7, XSD_DOUBLE
        internal XlsxBaseAttr right;        // = 0.7, XSD_DOUBLE
        internal XlsxBaseAttr top;          // = 0.75, XSD_DOUBLE

        /// <summary>
        /// Leaves every field null and sets no parent.
        /// </summary>
        public CT_pageMargins()
        {
        }

        public CT_pageMargins(XlsxNode node , XlsxBase p)
        {
            SetParent(p, null);

            //子孫以下の解析
            GetElementData(node);
        }

        public CT_pageMargins(XmlReader reader , XlsxBase p)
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
                // Returning false stops parsing at the first attribute that cannot be fetched.
                if (!attrMap.GetItem(i))
                {
                    return false;
                }

                XlsxAttribute currentAttr = attrMap.currentItem;

                // Attribute names are matched ordinally and case-sensitively, as written in the
                // XML.
                switch (currentAttr.sName)
                {
                    case "top":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref top, currentAttr);
                        break;

                    case "left":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref left, currentAttr);
                        break;

                    case "right":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref right, currentAttr);
                        break;

                    case "bottom":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref bottom, currentAttr);
                        break;

                    case "footer":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref footer, currentAttr);
                        break;

                    case "header":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref header, currentAttr);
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

                // Attributes are visited by position. MoveToAttribute(i) moves the reader, so
                // reader.Name and reader.Value describe the i-th attribute.
                for (int i = 0; i < attrLength; i++)
                {
                    reader.MoveToAttribute(i);

                    switch (reader.Name)
                    {
                        case "top":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref top, reader);
                            break;

                        case "left":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref left, reader);
                            break;

                        case "right":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref right, reader);
                            break;

                        case "bottom":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref bottom, reader);
                            break;

                        case "footer":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref footer, reader);
                            break;

                        case "header":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref header, reader);
                            break;

                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false, -1);
                            break;
                    }
                }
                // Puts the reader back on the element node after the attributes, where the caller
                // expects it.
                reader.MoveToElement();
            }

            #endregion
            return true;
        }
    }
}
