/*
 * Reads a filterColumn element of an auto filter. The colId attribute is bound to a field, and a
 * filters child is built as CT_filters, which holds the individual filter values. Other attributes
 * go to LearnAttribute and other element children to the default node list. The node overload
 * walks a DOM attribute map and child list, while the reader overload consumes the element from a
 * forward-only XmlReader. Both dispatch on the same unprefixed names.
 */
using System.Xml;
namespace JalvoRia.Xlsx
{
    /// <summary>
    /// filterColumn
    /// </summary>
    internal class CT_filterColumn : XlsxBase
    {
        /// <summary>
        /// colId as read, kept as an attribute object rather than parsed into a number here; null
        /// when absent.
        /// </summary>
        internal XlsxBaseAttr colId;
        /// <summary>
        /// Null when the column has no filters child.
        /// </summary>
        internal CT_filters filters;

        public CT_filterColumn()
            : base()
        { }
        public CT_filterColumn(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(node);
        }
        public CT_filterColumn(XmlReader reader, XlsxBase p)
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
                XlsxAttribute currentItem = attributeMap.currentItem;
                switch (currentItem.sName)
                {
                    // Exact, unprefixed match; every other attribute name is passed to
                    // LearnAttribute.
                    case "colId":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref colId, currentItem);
                        break;
                    default:
                        LearnAttribute(currentItem.sName, currentItem.sValue);
                        break;
                }
            }
            XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
            int nodeCount = nodeList.length;
            for (int n = 0; n < nodeCount; ++n)
            {
                if (!nodeList.GetItem(n, false)) return false;
                // Only element children are dispatched; text and comments are skipped.
                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tmpNode = nodeList.currentItem;
                    switch (tmpNode.sName)
                    {
                        case "filters":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_filters>(ref filters, tmpNode);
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
                    // reader.Name includes any prefix, so this case matches only the unprefixed
                    // colId, as the node overload does.
                    switch (reader.Name)
                    {
                        case "colId":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref colId, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value);
                            break;
                    }
                }//endfor
                // Returns to the element node after reading attributes by index, so IsEmptyElement
                // and Read start from the element.
                reader.MoveToElement();
            }
            // A self-closing filterColumn has no filters child; the early return keeps the loop
            // from reading past this element.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // Ends at the first end tag seen, which assumes the filters handler has consumed
                // its own subtree.
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "filters":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_filters>(ref filters, reader);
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
