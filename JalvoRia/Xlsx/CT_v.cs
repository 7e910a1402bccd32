/*
 * Reads a cell value element from either a DOM node or a streaming XmlReader. Every attribute is
 * kept through LearnAttribute, and the text content goes into nodeValue. Both constructors set the
 * parent before parsing.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// Cell value element; attributes are preserved and the text content is kept in nodeValue.
    /// </summary>
    internal class CT_v : XlsxBase
    {
        public CT_v()
        {
        }

        public CT_v(XlsxNode node, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(node);
        }

        public CT_v(System.Xml.XmlReader reader, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(reader);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            {
                XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap(node.node);
                int num = nodeMap.length;
                for (int i = 0; i < num; i++)
                {
                    // If an attribute cannot be fetched, parsing stops and returns false, but
                    // attributes already learned stay in place.
                    if (!nodeMap.GetItem(i))
                    {
                        return false;
                    }
                    LearnAttribute(nodeMap.currentItem.sName, nodeMap.currentItem.sValue, null, false, -1);
                }
            }
            // An element without children leaves nodeValue unchanged.
            if (node.node.HasChildNodes)
            {
                nodeValue = node.node.InnerText;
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
                    LearnAttribute(reader.Name, reader.Value, null, false, -1);
                }
                // Moves the reader back to the element so IsEmptyElement describes the element and
                // not the last attribute read.
                reader.MoveToElement();
            }
            // A self-closing element has no end tag, so reading further would consume the nodes
            // that follow it.
            if (reader.IsEmptyElement)
            {
                return true;
            }
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }
                else if (reader.NodeType == XmlNodeType.Text)
                {
                    // Each text node overwrites nodeValue, so if several are read, only the last
                    // one is kept.
                    nodeValue = reader.Value;
                }
            }
            return true;
        }

    }
}
