/*
 * Reads a filters element, the container of individual filter values, and hands each filter child
 * to GET_ELEMNTDATA_MACRO_CHILD_ARRAY as a CT_filter, which escapes its val attribute while
 * parsing. Repeated filter children all go to that array helper rather than to a single field.
 * Attributes go to LearnAttribute, and element children with other names are kept in the default
 * node list. As in the other element classes here, the constructors that take input set the parent
 * and then parse.
 */
using System.Xml;
namespace JalvoRia.Xlsx
{
    /// <summary>
    /// filter
    /// </summary>
    internal class CT_filters : XlsxBase
    {
        internal CT_filter filter;

        public CT_filters()
            : base()
        { }
        public CT_filters(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(node);
        }
        public CT_filters(XmlReader reader, XlsxBase p)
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
                // A failed attribute fetch returns false before any filter child is read.
                if (!attributeMap.GetItem(i)) return false;
                LearnAttribute(attributeMap.currentItem.sName, attributeMap.currentItem.sValue);
            }
            XlsxNodeList nodeList = new XlsxNodeList((XmlElement)node.node);
            int nodeCount = nodeList.length;
            for (int n = 0; n < nodeCount; ++n)
            {
                // A failed child fetch returns false; filter children read before it have already
                // been passed on.
                if (!nodeList.GetItem(n, false)) return false;
                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tmpNode = nodeList.currentItem;
                    switch (tmpNode.sName)
                    {
                        // Each occurrence is passed on by itself, so three filter values produce
                        // three calls.
                        case "filter":
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_filter>(tmpNode);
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
                // Moves back from the attribute to the element node before the empty check.
                reader.MoveToElement();
            }
            // A self-closing filters element has no filter children, so there is nothing to read.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // The first end tag seen ends the loop, so each filter handler must read through
                // to its own end tag.
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "filter":
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_filter>(reader);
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
