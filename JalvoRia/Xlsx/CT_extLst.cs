/*
 * Reads an extension-list element and builds its ext child as CT_SHEET_ext, which is where
 * sparkline groups are picked up. Attributes all go to LearnAttribute, and any element other than
 * ext is kept in the default node list. The constructors that take input attach the parent and
 * then parse. Of the two GetElementData overloads, only the node one can return false, and only
 * when fetching an attribute or child fails.
 */
using System.Xml;
namespace JalvoRia.Xlsx
{
    internal class CT_extLst : XlsxBase
    {
        /// <summary>
        /// Null when the list contains no ext child.
        /// </summary>
        internal CT_SHEET_ext ext;

        public CT_extLst()
            : base()
        { }
        public CT_extLst(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(node);
        }
        public CT_extLst(XmlReader reader, XlsxBase p)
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
                // Returns false on a failed attribute fetch; children are then not read at all.
                if (!attributeMap.GetItem(i)) return false;
                LearnAttribute(attributeMap.currentItem.sName, attributeMap.currentItem.sValue);
            }
            XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
            int nodeCount = nodeList.length;
            for (int n = 0; n < nodeCount; ++n)
            {
                // A failed child fetch returns false with the children before it already stored.
                if (!nodeList.GetItem(n, false)) return false;
                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tmpNode = nodeList.currentItem;
                    switch (tmpNode.sName)
                    {
                        // Only the unprefixed name ext is matched; any other element, prefixed or
                        // not, goes to the default node list.
                        case "ext":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_SHEET_ext>(ref ext, tmpNode);
                            break;
                        default:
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
                // Brings the reader back from the attribute to the element before checking whether
                // it is empty.
                reader.MoveToElement();
            }
            // A self-closing extLst has no content, so the early return keeps the loop from
            // reading past this element.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // The first end tag seen ends the loop, so the ext handler must leave the reader
                // past the ext element's own end tag.
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "ext":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_SHEET_ext>(ref ext, reader);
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
