/*
 * Reads the sheetViews container of a worksheet. Each sheetView child element is parsed into a
 * CT_sheetView through GET_ELEMNTDATA_MACRO_CHILD_ARRAY, and other child elements are kept in the
 * default node list. The XmlReader path also passes every attribute of the container to
 * LearnAttribute, while the DOM path looks only at child elements.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    class CT_sheetViews : XlsxBase
    {
        internal CT_sheetView sheetView;

        public CT_sheetViews()
        {
        }

        public CT_sheetViews(XlsxNode node , XlsxBase p)
        {
            SetParent(p, null);

            //子孫以下の解析
            GetElementData(node);
        }

        public CT_sheetViews(XmlReader reader , XlsxBase p)
        {
            SetParent(p, null);

            //子孫以下の解析
            GetElementData(reader);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            #region dom_get
            SetOriginalNodeName(node);

            //子孫以下の解析
            XlsxNodeList childNodeList = new XlsxNodeList(node.node);

            int length = childNodeList.length;
            for (int i = 0; i < length; i++)
            {
                // Returns false when a child cannot be fetched, leaving the earlier children
                // parsed.
                if (!childNodeList.GetItem(i, false))
                {
                    return false;
                }

                // Non-element nodes such as text and comments are skipped.
                if (childNodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode childNode = childNodeList.currentItem;
                    switch (childNode.sName)
                    {
                        case "sheetView":
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sheetView>(childNode);
                            break;

                        default:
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
                    reader.MoveToAttribute(i);

                    // No attribute has its own field here, so each one is kept by name and value.
                    LearnAttribute(reader.Name, reader.Value, null, false, -1);
                }
                reader.MoveToElement();
            }

            // A self-closing sheetViews holds no views, and parsing ends here.
            if (reader.IsEmptyElement)
            {
                return true;
            }

            // Reads until the container's end tag. Each sheetView handler must leave the reader on
            // its own end tag for this loop to stop at the right place.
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
                        case "sheetView":
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sheetView>(reader);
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
