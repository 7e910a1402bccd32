/*
 * Reads an auto-filter element. Its ref attribute is bound to a field, other attributes go to
 * LearnAttribute, and a filterColumn child is built as CT_filterColumn, which in turn reads
 * filters and the individual filter values. The node and reader overloads dispatch on the same
 * names. The constructors that take input set the parent before parsing, so child objects are
 * created under an attached parent. Element children with other names are kept through the default
 * node list rather than dropped.
 */
using System.Xml;
namespace JalvoRia.Xlsx
{
    internal class CT_SHEET_autoFilter : XlsxBase
    {
        /// <summary>
        /// Holds the ref attribute as read, with no parsing into cell positions here; null when the
        /// attribute is absent.
        /// </summary>
        internal XlsxBaseAttr reference;
        internal CT_filterColumn filterColumn;

        public CT_SHEET_autoFilter()
            : base()
        { }
        public CT_SHEET_autoFilter(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(node);
        }
        public CT_SHEET_autoFilter(XmlReader reader, XlsxBase p)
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
                // A failed lookup returns false at once; attributes read before it stay set and no
                // children are read.
                if (!attributeMap.GetItem(i)) return false;
                XlsxAttribute currentItem = attributeMap.currentItem;
                switch (currentItem.sName)
                {
                    // Attribute names are compared exactly, so only an unprefixed ref is bound;
                    // any other spelling falls to LearnAttribute.
                    case "ref":
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref reference, currentItem);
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
                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tmpNode = nodeList.currentItem;
                    switch (tmpNode.sName)
                    {
                        // Only the unprefixed name filterColumn matches; every other element child
                        // is appended to the default node list.
                        case "filterColumn":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_filterColumn>(ref filterColumn, tmpNode);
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
                    // reader.Name is the qualified name including any prefix, so the "ref" case
                    // matches only an unprefixed attribute, as in the node overload.
                    switch (reader.Name)
                    {
                        case "ref":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref reference, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value);
                            break;
                    }
                }//endfor
                // Moves back from the attribute to the element so that IsEmptyElement reports on
                // the element itself.
                reader.MoveToElement();
            }
            // A self-closing autoFilter has no content. Continuing to Read would pull the
            // following sibling's nodes into this object.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // Stops at the first end tag reached, which relies on the filterColumn handler
                // having consumed its own subtree.
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "filterColumn":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE<CT_filterColumn>(ref filterColumn, reader);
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
