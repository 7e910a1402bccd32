/*
 * Reads a sparkline-groups container and passes each sparkline group child, named
 * x14:sparklineGroup or the bare sparklineGroup, to the array helpers as a CT_sparklineGroup. It
 * sits between CT_SHEET_ext above and CT_sparklineGroup below. In the node overload, the prefixed
 * name goes to GET_ELEMNTDATA_MACRO_CHILD_ARRAY, and any other child is offered to
 * GET_ELEMNTDATA_MACRO_CHILD_ARRAY2 with the bare name and the sparklineGroup field. In the reader
 * overload, both names go to GET_ELEMNTDATA_MACRO_CHILD_ARRAY. Attributes all go to
 * LearnAttribute.
 */
using System.Xml;
namespace JalvoRia.Xlsx
{
    /// <summary>
    /// sparklineGroup
    /// </summary>
    internal class CT_sparklineGroups : XlsxBase
    {
        /// <summary>
        /// Passed by ref only to GET_ELEMNTDATA_MACRO_CHILD_ARRAY2 in the node overload's fallback;
        /// the prefixed path and the reader path do not receive it.
        /// </summary>
        internal CT_sparklineGroup sparklineGroup;

        public CT_sparklineGroups()
            : base()
        { }
        public CT_sparklineGroups(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(node);
        }
        public CT_sparklineGroups(XmlReader reader, XlsxBase p)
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
                if (!attributeMap.GetItem(i)) return false;
                LearnAttribute(attributeMap.currentItem.sName, attributeMap.currentItem.sValue);
            }
            XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
            int nodeCount = nodeList.length;
            for (int n = 0; n < nodeCount; ++n)
            {
                // A failed child fetch returns false, with the groups before it already passed on.
                if (!nodeList.GetItem(n, false)) return false;
                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tmpNode = nodeList.currentItem;
                    switch (tmpNode.sName)
                    {
                        case "x14:sparklineGroup":
                            // Called once per occurrence, so several groups each go through the
                            // array helper.
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sparklineGroup>(tmpNode);
                            break;
                        default:
                            // Any other child is first offered to
                            // GET_ELEMNTDATA_MACRO_CHILD_ARRAY2 with the bare name. Only when that
                            // returns false is it kept in the default node list.
                            if (!GET_ELEMNTDATA_MACRO_CHILD_ARRAY2<CT_sparklineGroup>(ref sparklineGroup, "sparklineGroup", nodeList))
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
                // Moves back from the attribute to the element before testing IsEmptyElement.
                reader.MoveToElement();
            }
            // A self-closing container has no groups, so the loop is skipped.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // The first end tag seen ends the loop, so each group handler must leave the
                // reader past its own end tag.
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "x14:sparklineGroup":
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sparklineGroup>(reader);
                            break;
                        // The bare name is handled like the prefixed one, matching the node
                        // overload's ARRAY2 fallback.
                        case "sparklineGroup":
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_sparklineGroup>(reader);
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
