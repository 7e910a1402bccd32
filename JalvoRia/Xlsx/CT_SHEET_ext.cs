/*
 * Reads one extension entry of a sheet's extension list and builds its sparkline-groups child as
 * CT_sparklineGroups. Both overloads accept that child under the qualified x14:sparklineGroups
 * name and under the bare sparklineGroups name, but by different routes. The reader overload lists
 * both names as cases, while the node overload offers every other child to
 * GET_ELEMNTDATA_MACRO_CHILD_NODE2 with the bare name. All attributes are passed to
 * LearnAttribute, and element children that match neither route are kept in the default node list.
 */
using System.Xml;
namespace JalvoRia.Xlsx
{
    internal class CT_SHEET_ext : XlsxBase
    {
        /// <summary>
        /// Set from either spelling of the child; stays null when neither form is present.
        /// </summary>
        internal CT_sparklineGroups sparklineGroups;

        public CT_SHEET_ext()
            : base()
        { }
        public CT_SHEET_ext(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(node);
        }
        public CT_SHEET_ext(XmlReader reader, XlsxBase p)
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
                // A failed attribute lookup returns false before any child is read.
                if (!attributeMap.GetItem(i)) return false;
                LearnAttribute(attributeMap.currentItem.sName, attributeMap.currentItem.sValue);
            }
            XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
            int nodeCount = nodeList.length;
            for (int n = 0; n < nodeCount; ++n)
            {
                if (!nodeList.GetItem(n, false)) return false;
                // Only element nodes take part in the dispatch below; text and comments are passed
                // over.
                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tmpNode = nodeList.currentItem;
                    switch (tmpNode.sName)
                    {
                        case "x14:sparklineGroups":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sparklineGroups>(ref sparklineGroups, tmpNode);
                            break;
                        default:
                            // Any child other than x14:sparklineGroups is first offered to
                            // GET_ELEMNTDATA_MACRO_CHILD_NODE2 with the bare name and the whole
                            // node list. Only when that call returns false does the child go to
                            // the default node list, so a matched child is not also appended
                            // there.
                            if (!GET_ELEMNTDATA_MACRO_CHILD_NODE2<CT_sparklineGroups>(ref sparklineGroups, "sparklineGroups", nodeList))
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
                // Returns the reader to the element node after the indexed attribute reads, so the
                // empty-element check below is about the element.
                reader.MoveToElement();
            }
            // A self-closing ext has no children and no end tag of its own; returning here keeps
            // the loop from reading into the parent's content.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "x14:sparklineGroups":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sparklineGroups>(ref sparklineGroups, reader);
                            break;
                        // The bare-name form is handled exactly like the prefixed one, matching
                        // the CHILD_NODE2 fallback of the node overload.
                        case "sparklineGroups":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_sparklineGroups>(ref sparklineGroups, reader);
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
