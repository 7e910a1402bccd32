/*
 * Reads an element with the five attributes gridLines, gridLinesSet, headings, horizontalCentered
 * and verticalCentered into fields, and passes any other attribute to LearnAttribute. No child
 * element has a field; each is kept through the default node list helpers. The XmlNode and
 * XmlReader overloads apply the same attribute mapping, and only the reader overload has to manage
 * the reader's position.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    internal class CT_printOptions : XlsxBase
    {
        internal XlsxBaseAttr gridLines;
        internal XlsxBaseAttr gridLinesSet;
        internal XlsxBaseAttr headings;
        internal XlsxBaseAttr horizontalCentered;
        internal XlsxBaseAttr verticalCentered;

        public CT_printOptions()
        {
        }

        public CT_printOptions(XlsxNode node, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(node);
        }

        /// <summary>
        /// The reader must start on the element's start tag. When this returns, the reader is on
        /// the matching end tag, or still on the element if it was empty.
        /// </summary>
        public CT_printOptions(System.Xml.XmlReader reader, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(reader);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            {
                // Attributes are fetched one by one. If GetItem fails, the method returns false
                // and skips the child scan, keeping fields already set.
                XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap(node.node);
                int num = nodeMap.length;
                for (int i = 0; i < num; i++)
                {
                    if (!nodeMap.GetItem(i))
                    {
                        return false;
                    }
                    XlsxAttribute attr = nodeMap.currentItem;
                    switch (attr.sName)
                    {
                        case "horizontalCentered":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref horizontalCentered, attr);
                            break;
                        case "verticalCentered":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref verticalCentered, attr);
                            break;
                        case "gridLines":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref gridLines, attr);
                            break;
                        case "gridLinesSet":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref gridLinesSet, attr);
                            break;
                        case "headings":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref headings, attr);
                            break;
                        // An attribute name not listed above is passed to LearnAttribute with its
                        // value, so it is kept rather than dropped.
                        default:
                            LearnAttribute(attr.sName, attr.sValue, null, false, -1);
                            break;

                    }
                }
            }
            {
                // Only element children are handled; text and comment nodes are skipped, and a
                // failing GetItem returns false.
                XlsxNodeList nodeList = new XlsxNodeList((System.Xml.XmlElement)node.node);
                int num = nodeList.length;
                for (int i = 0; i < num; i++)
                {
                    if (!nodeList.GetItem(i, false))
                    {
                        return false;
                    }
                    if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                    {
                        XlsxNode currentItem = nodeList.currentItem;
                        // Every child element goes into the default node list, whatever its name.
                        AppendDefaultNodeList(currentItem, null, -1, false);
                    }
                }
            }
            return true;
        }
        internal override bool GetElementData(System.Xml.XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                int count = reader.AttributeCount;
                for (int num = 0; num < count; num++)
                {
                    reader.MoveToAttribute(num);
                    switch (reader.Name)
                    {
                        case "horizontalCentered":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref horizontalCentered, reader);
                            break;
                        case "verticalCentered":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref verticalCentered, reader);
                            break;
                        case "gridLines":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref gridLines, reader);
                            break;
                        case "gridLinesSet":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref gridLinesSet, reader);
                            break;
                        case "headings":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref headings, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false, -1);
                            break;
                    }
                }
                // Moves the reader back from the attributes to the element, so IsEmptyElement and
                // Read below work from the element node.
                reader.MoveToElement();
            }
            // An empty element has no end tag to read to, so the loop below would otherwise
            // consume the parent's content.
            if (reader.IsEmptyElement)
            {
                return true;
            }
            // Reading stops at the first EndElement, which is taken as this element's end tag;
            // AppendDefaultNodeListXml must consume each child in full so that an inner end tag
            // does not end the loop.
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }
                else if (reader.NodeType == XmlNodeType.Element)
                {
                    AppendDefaultNodeListXml(reader, null, -1, false);
                }
            }
            return true;
        }
    }
}
