/*
 * Reads an element with alignment, fontId and type attributes into fields and passes any other
 * attribute to LearnAttribute. It has no typed children: every child element is kept through the
 * default node list helpers. The XmlNode and XmlReader paths map attributes the same way.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    internal class CT_phoneticPr : XlsxBase
    {
        internal XlsxBaseAttr alignment;
        internal XlsxBaseAttr fontId;
        internal XlsxBaseAttr type;

        public CT_phoneticPr()
        {
        }

        public CT_phoneticPr(XlsxNode node, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(node);
        }

        /// <summary>
        /// The reader must be on the element's start tag. Afterwards it rests on this element's end
        /// tag, or on the element itself if the element was empty.
        /// </summary>
        public CT_phoneticPr(System.Xml.XmlReader reader, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(reader);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            {
                // A failing GetItem returns false at once, keeping the attributes already assigned
                // and skipping the child scan.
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
                        case "alignment":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref alignment, attr);
                            break;
                        case "fontId":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fontId, attr);
                            break;
                        case "type":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref type, attr);
                            break;
                        default:
                            LearnAttribute(attr.sName, attr.sValue, null, false, -1);
                            break;
                    }
                }
            }
            {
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
                        // Every child element, whatever its name, is stored through
                        // AppendDefaultNodeList.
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
                        case "alignment":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref alignment, reader);
                            break;
                        case "fontId":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref fontId, reader);
                            break;
                        case "type":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref type, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false, -1);
                            break;
                    }
                }
                // Moves the reader back from the attributes to the element before the
                // IsEmptyElement check and the child loop.
                reader.MoveToElement();
            }
            // An empty element has no children or end tag, so returning here stops the reader from
            // running into the parent's content.
            if (reader.IsEmptyElement)
            {
                return true;
            }
            // The first EndElement is taken as this element's end tag, so AppendDefaultNodeListXml
            // must consume each child completely.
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
