/*
 * Reads one sparkline group and builds its sparklines child as CT_sparklines. The child is
 * accepted under the qualified x14:sparklines name or the bare sparklines name. The reader
 * overload lists both names as cases. The node overload offers every other child to
 * GET_ELEMNTDATA_MACRO_CHILD_NODE2 with the bare name before falling back to the default node
 * list. Every attribute goes to LearnAttribute, and the constructors that take input set the
 * parent before parsing.
 */
using System.Xml;
namespace JalvoRia.Xlsx
{
    /// <summary>
    /// sparkline group
    /// </summary>
    internal class CT_sparklineGroup : XlsxBase
    {
        /// <summary>
        /// Set from either spelling of the child; null when neither form is present.
        /// </summary>
        internal CT_sparklines sparklines;

        public CT_sparklineGroup()
            : base()
        { }
        public CT_sparklineGroup(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(node);
        }
        public CT_sparklineGroup(XmlReader reader, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(reader);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            XlsxAttributeNodeMap attributeMap = new XlsxAttributeNodeMap(node.node);
            int attrLen = attributeMap.length;
            int i = 0;
            for (i = 0; i < attrLen; ++i)
            {
                // A failed attribute fetch returns false before any child is read.
                if (!attributeMap.GetItem(i)) return false;
                LearnAttribute(attributeMap.currentItem.sName, attributeMap.currentItem.sValue);
            }
            XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
            int nodeCount = nodeList.length;
            for (int n = 0; n < nodeCount; ++n)
            {
                if (!nodeList.GetItem(n, false)) return false;
                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tmpNode = nodeList.currentItem;
                    switch (tmpNode.sName)
                    {
                        case "x14:sparklines":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sparklines>(ref sparklines, tmpNode);
                            break;
                        default:
                            // Non-prefixed and unknown children are first offered to
                            // GET_ELEMNTDATA_MACRO_CHILD_NODE2 with the bare name and the node
                            // list. Only a false result sends the child to the default node list.
                            if (!GET_ELEMNTDATA_MACRO_CHILD_NODE2<CT_sparklines>(ref sparklines, "sparklines", nodeList))
                                AppendDefaultNodeList(tmpNode);
                            break;
                    }
                }
            }
            return true;
        }
        /// <returns>success or failure</returns>
        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                int attrLen = reader.AttributeCount;
                for (int i = 0; i < attrLen; ++i)
                {
                    //原本是 reader.MoveToNextAttribute()。因為怕連續read造成若干讀取上的不同版本差異所以改用索引式讀取。
                    reader.MoveToAttribute(i);
                    LearnAttribute(reader.Name, reader.Value);
                }
                // Returns to the element node so IsEmptyElement describes the element, not its
                // last attribute.
                reader.MoveToElement();
            }
            // A self-closing group has no sparklines child and no end tag, so returning here keeps
            // the reader inside this element's bounds.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // Breaks at the first end tag, which relies on the sparklines handler having read
                // its own subtree.
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "x14:sparklines":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sparklines>(ref sparklines, reader);
                            break;
                        // The bare name takes the same path as the prefixed one, matching the node
                        // overload's fallback.
                        case "sparklines":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sparklines>(ref sparklines, reader);
                            break;
                        default:
                            AppendDefaultNodeListXml(reader);
                            break;
                    }//endswitch
                }//endif
            }//endwhile
            return true;
        }
    }
};//endnamespace
