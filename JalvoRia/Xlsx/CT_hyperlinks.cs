/*
 * Reads and edits a sheet's hyperlinks. CT_hyperlinks collects each hyperlink child as a
 * CT_hyperlink in its main child list and keeps its own attributes and other children as read.
 * Each CT_hyperlink turns only its ref attribute into an editable object and keeps its other
 * attributes with their read values. ChangeAddress uses that ref to move links after rows or
 * columns are inserted or deleted, and removes links whose cells are deleted.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// One hyperlink of a sheet (hyperlink ref="A1" r:id=... or location=...); only ref is
    /// read into a field, everything else is kept as it is.
    /// </summary>
    internal class CT_hyperlink : XlsxBase
    {
        /// <summary>
        /// Null when the element has no ref. ChangeAddress checks it with XlsxBaseAttr.IsValid
        /// before using it.
        /// </summary>
        internal XlsxBaseAttr reference;

        public CT_hyperlink()
        {
        }

        /// <summary>
        /// Both GetElementData versions call this. The ref object is registered with
        /// LearnAttribute, so later changes to reference.value are what gets written out. Other
        /// attributes are registered with their read value and no field.
        /// </summary>
        private void ReadAttribute(string name, string value)
        {
            if (name == "ref")
            {
                reference = new XlsxBaseAttr();
                reference.value = value;
                LearnAttribute(name, value, reference, false, -1);
            }
            else
            {
                LearnAttribute(name, value, null, false, -1);
            }
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap(node.node);
            for (int i = 0; i < nodeMap.length; i++)
            {
                if (!nodeMap.GetItem(i)) return false;
                ReadAttribute(nodeMap.currentItem.sName, nodeMap.currentItem.sValue);
            }
            return true;
        }

        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                for (int i = 0; i < reader.AttributeCount; i++)
                {
                    reader.MoveToAttribute(i);
                    ReadAttribute(reader.Name, reader.Value);
                }
                reader.MoveToElement();
            }
            // Any content is read past, up to the end tag at this element's own depth, and none of
            // it is kept. This leaves the reader on that end tag for the parent's loop.
            if (!reader.IsEmptyElement)
            {
                int depth = reader.Depth;
                while (reader.Read())
                {
                    if (reader.NodeType == XmlNodeType.EndElement && reader.Depth == depth) break;
                }
            }
            return true;
        }
    }

    /// <summary>
    /// The hyperlinks of a sheet (hyperlinks).
    /// </summary>
    internal class CT_hyperlinks : XlsxBase
    {
        public CT_hyperlinks()
        {
            // This is the same flag CT_mergeCells sets so that an element with no children is left
            // out.
            this.baseExtendFlags |= BASEFLAG_NoExportByCountZero;
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap(node.node);
            for (int i = 0; i < nodeMap.length; i++)
            {
                if (!nodeMap.GetItem(i)) return false;
                LearnAttribute(nodeMap.currentItem.sName, nodeMap.currentItem.sValue, null, false, -1);
            }
            XlsxNodeList nodeList = new XlsxNodeList(node.node);
            for (int i = 0; i < nodeList.length; i++)
            {
                if (!nodeList.GetItem(i, false)) return false;
                // Non-element nodes are skipped. Only hyperlink elements go through the
                // child-array call, so the main list that ChangeAddress casts from holds
                // CT_hyperlink objects.
                if (nodeList.currentItem.nodeType != XmlNodeType.Element) continue;
                if (nodeList.currentItem.sName == "hyperlink")
                    GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_hyperlink>(nodeList.currentItem);
                else
                    AppendDefaultNodeList(nodeList.currentItem, null, -1, false);
            }
            return true;
        }

        internal override bool GetElementData(XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                for (int i = 0; i < reader.AttributeCount; i++)
                {
                    reader.MoveToAttribute(i);
                    LearnAttribute(reader.Name, reader.Value, null, false, -1);
                }
                reader.MoveToElement();
            }
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                // The first end tag seen is taken as this element's own. Each child call must
                // therefore leave the reader on its child's end tag, as CT_hyperlink does.
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType != XmlNodeType.Element) continue;
                if (reader.Name == "hyperlink")
                    GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_hyperlink>(reader);
                else
                    AppendDefaultNodeListXml(reader, null, -1, false);
            }
            return true;
        }

        /// <summary>
        /// Follows a row or column insert/delete: links move with their cells, links on deleted
        /// cells go.
        /// </summary>
        internal void ChangeAddress(int baseX, int baseY, int deleteXCount, int deleteYCount, int moveXCount, int moveYCount)
        {
            // The loop runs from the end so that RemoveChild(i, 1) shifts only entries that were
            // already visited.
            for (int i = GetMainChildCount() - 1; i >= 0; i--)
            {
                CT_hyperlink link = (CT_hyperlink)mainNodeList[i];
                int sx = -1, sy = -1, ex = -1, ey = -1, sf = 0, ef = 0;
                if (!XlsxBaseAttr.IsValid(link.reference) ||
                    !XlsxShared.A1toXYW(link.reference.value, ref sx, ref sy, ref ex, ref ey, ref sf, ref ef)) continue;
                int status = FormulaCtrl.ChangeAddressXYW(baseX, baseY, deleteXCount, deleteYCount, moveXCount, moveYCount,
                    ref sx, ref sy, 3, ref ex, ref ey, 3, false);
                // NO_CHANGE leaves both the link and the list unmarked. Any other status that is
                // not a deletion means sx..ey now hold the moved address, which is written back
                // into ref.
                if (status == (int)CalcSheet.CalcAdrFlag.EXCEL_NO_CHANGE) continue;
                if (status == (int)CalcSheet.CalcAdrFlag.EXCEL_DELETED_REFERENCE)
                    RemoveChild(i, 1);
                else
                {
                    link.reference.value = XlsxShared.SetRefAddress(sx, sy, ex, ey);
                    link.SetModify();
                }
                SetModify();
            }
        }
    }
}
