/*
 * Reads an anchor position element from either a DOM node or a forward-only XmlReader and keeps
 * four integer children: column, column offset, row and row offset. It then parses their text into
 * a private XlsxDrawRect. The constructors that take input attach the parent first and then call
 * the matching GetElementData overload, so the parent is set before any child object is built.
 * Every attribute is handed to LearnAttribute. The four xdr:-prefixed children go to
 * GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE, any other element child goes to the default node
 * list, and the integer conversion runs only after all children have been read.
 */
using System;
using System.Xml;
namespace JalvoRia.Xlsx
{
    internal class CT_Alt_from : XlsxBase
    {
        /// <summary>
        /// Each child holder stays null when its element is absent, and the conversion at the end
        /// of GetElementData then turns that missing value into 0.
        /// </summary>
        internal CT_COMMON_has_int_only col;
        internal CT_COMMON_has_int_only colOff;
        internal CT_COMMON_has_int_only row;
        internal CT_COMMON_has_int_only rowOff;
        /// <summary>
        /// Numeric copy of the four children, filled at the end of each GetElementData call; it is
        /// created here so the out arguments of Int32.TryParse always have a target.
        /// </summary>
        private XlsxDrawRect rc = new XlsxDrawRect();

        /// <summary>
        /// Leaves all four children null; rc keeps its initial values until a GetElementData
        /// overload runs.
        /// </summary>
        public CT_Alt_from()
            : base()
        { }
        public CT_Alt_from(XlsxNode node, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(node);
        }
        public CT_Alt_from(XmlReader reader, XlsxBase p)
            : base()
        {
            SetParent(p, null);
            GetElementData(reader);
        }
        /// <summary>
        /// The child references are cleared only on an explicit dispose and only while the base
        /// class's disposed flag is still false; base.Dispose is called in every case.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    col = null;
                    colOff = null;
                    row = null;
                    rowOff = null;
                }
            }
            base.Dispose(disposing);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            // No attribute is bound to a field here, so each one goes to LearnAttribute as read. A
            // failed GetItem stops the parse with false, and whatever was read before it stays
            // set.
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
                if (!nodeList.GetItem(n, false)) return false;
                // Only element children are dispatched; text, whitespace and comment nodes are
                // skipped.
                if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode tmpNode = nodeList.currentItem;
                    switch (tmpNode.sName)
                    {
                        case "xdr:col":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_has_int_only>(ref col, tmpNode);
                            break;
                        case "xdr:colOff":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_has_int_only>(ref colOff, tmpNode);
                            break;
                        case "xdr:row":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_has_int_only>(ref row, tmpNode);
                            break;
                        case "xdr:rowOff":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_has_int_only>(ref rowOff, tmpNode);
                            break;
                        default:
                            AppendDefaultNodeList(tmpNode);
                            break;
                    }
                }
            }
            // Int32.TryParse writes 0 when the text is null (child missing), non-numeric or
            // outside the Int32 range. For example, a colOff text of "190500" gives rc.colOff =
            // 190500, while an absent xdr:row gives rc.row = 0.
            Int32.TryParse(col == null ? null : col.nodeValue, out rc.col);
            Int32.TryParse(colOff == null ? null : colOff.nodeValue, out rc.colOff);
            Int32.TryParse(row == null ? null : row.nodeValue, out rc.row);
            Int32.TryParse(rowOff == null ? null : rowOff.nodeValue, out rc.rowOff);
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
                // Returns the reader from the last attribute to the element itself, which the
                // IsEmptyElement check and the Read loop below depend on.
                reader.MoveToElement();
            }
            // A self-closing element has no children and no end tag, so reading on would consume
            // the parent's content. This early return also skips the TryParse block, leaving rc at
            // its previous values.
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // The loop ends at the first EndElement it sees. That is this element's own end
                // tag only if each child handler has read its child through to its end.
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {
                        case "xdr:col":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_has_int_only>(ref col, reader);
                            break;
                        case "xdr:colOff":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_has_int_only>(ref colOff, reader);
                            break;
                        case "xdr:row":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_has_int_only>(ref row, reader);
                            break;
                        case "xdr:rowOff":
                            GET_ELEMNTDATA_MACRO_CHILD_NODE_WITH_VALUE<CT_COMMON_has_int_only>(ref rowOff, reader);
                            break;
                        default:
                            AppendDefaultNodeListXml(reader);
                            break;
                    }//endswitch
                }//endif
            }//endwhile
            // Same conversion as the node overload, so both input paths give the same rc values
            // for the same XML.
            Int32.TryParse(col == null ? null : col.nodeValue, out rc.col);
            Int32.TryParse(colOff == null ? null : colOff.nodeValue, out rc.colOff);
            Int32.TryParse(row == null ? null : row.nodeValue, out rc.row);
            Int32.TryParse(rowOff == null ? null : rowOff.nodeValue, out rc.rowOff);
            return true;
        }
    }
};//endnamespace
