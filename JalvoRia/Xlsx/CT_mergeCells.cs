/*
 * Keeps a sheet's merged ranges. Each CT_mergeCell holds its ref attribute and the corners that
 * SetRef parses from it, with rsx -1 marking a ref that is missing or unreadable. CT_mergeCells
 * collects mergeCell children into its main child list and passes other children through the
 * default list. SetMergeCell and ChangeAddress edit that list and mark it modified. On writing,
 * RefreshCount rewrites count from the child count, but only after such a change, so an unchanged
 * element keeps the count it was read with.
 */
using System.Globalization;
using System.Xml;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// One merged range (mergeCell ref="A1:B2"), with its corners zero-based in rsx .. rey.
    /// </summary>
    internal class CT_mergeCell : XlsxBase
    {
        internal XlsxBaseAttr reference;
        /// <summary>
        /// Only rsx is checked as the unreadable marker: SetMergeCell removes a range with rsx
        /// below 0, and ChangeAddress leaves it alone.
        /// </summary>
        internal int rsx = -1;
        internal int rsy = -1;
        internal int rex = -1;
        internal int rey = -1;

        public CT_mergeCell()
        {
        }

        /// <summary>
        /// For ref, the new XlsxBaseAttr is registered with LearnAttribute, so SetRange can later
        /// change its value in place. Other attributes are kept with their read values.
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
            // Runs after all attributes are read, so the corners match ref. If there is no ref,
            // rsx ends up -1.
            SetRef();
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
            // Corners are set before any content is read past, which happens up to the end tag at
            // this element's depth.
            SetRef();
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

        /// <summary>Reads the corners from ref; rsx is -1 when it cannot be read.</summary>
        internal void SetRef()
        {
            int sf = 0, ef = 0;
            // All corners are reset first so nothing from a previous ref survives. If parsing
            // fails, rsx is forced back to -1 because A1toXYW may already have written some
            // corners.
            rsx = rsy = rex = rey = -1;
            if (!XlsxBaseAttr.IsValid(reference) ||
                !XlsxShared.A1toXYW(reference.value, ref rsx, ref rsy, ref rex, ref rey, ref sf, ref ef))
            {
                rsx = -1;
            }
        }

        /// <summary>Sets the corners and writes them into ref.</summary>
        internal void SetRange(int sx, int sy, int ex, int ey)
        {
            rsx = sx; rsy = sy; rex = ex; rey = ey;
            // The attribute is registered only the first time. Later calls change only the value
            // of the same object, so ref is never learned twice.
            bool learn = reference == null;
            if (learn) reference = new XlsxBaseAttr();
            reference.value = XlsxShared.SetRefAddress(sx, sy, ex, ey);
            if (learn) LearnAttribute("ref", null, reference, false, -1);
            SetModify();
        }
    }

    /// <summary>
    /// The merged ranges of a sheet (mergeCells), with their count.
    /// </summary>
    internal class CT_mergeCells : XlsxBase
    {
        internal XlsxBaseAttr count;

        public CT_mergeCells()
        {
            // an empty mergeCells element is not valid: leave it out when it has no mergeCell
            this.baseExtendFlags |= BASEFLAG_NoExportByCountZero;
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap(node.node);
            for (int i = 0; i < nodeMap.length; i++)
            {
                if (!nodeMap.GetItem(i)) return false;
                XlsxAttribute attr = nodeMap.currentItem;
                if (attr.sName == "count")
                    GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref count, attr);
                else
                    LearnAttribute(attr.sName, attr.sValue, null, false, -1);
            }
            XlsxNodeList nodeList = new XlsxNodeList(node.node);
            for (int i = 0; i < nodeList.length; i++)
            {
                if (!nodeList.GetItem(i, false)) return false;
                if (nodeList.currentItem.nodeType != XmlNodeType.Element) continue;
                if (nodeList.currentItem.sName == "mergeCell")
                    GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_mergeCell>(nodeList.currentItem);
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
                    if (reader.Name == "count")
                        GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref count, reader);
                    else
                        LearnAttribute(reader.Name, reader.Value, null, false, -1);
                }
                reader.MoveToElement();
            }
            if (reader.IsEmptyElement) return true;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType != XmlNodeType.Element) continue;
                if (reader.Name == "mergeCell")
                    GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_mergeCell>(reader);
                else
                    AppendDefaultNodeListXml(reader, null, -1, false);
            }
            return true;
        }

        /// <summary>When changed, count is written again from the number of ranges.</summary>
        private void RefreshCount()
        {
            // Runs only when something marked this element modified. Otherwise the count that was
            // read is written back unchanged.
            if (!modify) return;
            if (count == null)
            {
                count = new XlsxBaseAttr();
                LearnAttribute("count", null, count, false, -1);
            }
            // Three ranges give "3". The invariant culture makes the text the same under any
            // locale.
            count.value = GetMainChildCount().ToString(CultureInfo.InvariantCulture);
        }

        internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
            // The count is refreshed before either write path, so it matches the ranges that are
            // written.
            RefreshCount();
            // Without a target document only the count is refreshed.
            if (domParam.document == null) return true;
            return SetDefaultElementData(domParam, baseElement);
        }

        internal override bool SetElementData(XlsxXml xml, string namespaceURI)
        {
            RefreshCount();
            return SetDefaultElementData(xml, namespaceURI);
        }

        /// <summary>
        /// Removes the ranges that overlap sx,sy .. ex,ey; unless deleteThisData, then merges
        /// that range (it must hold more than one cell).
        /// </summary>
        internal bool SetMergeCell(int sx, int sy, int ex, int ey, bool deleteThisData)
        {
            // The corners are put in order first. For example, (5, 2, 1, 0) becomes sx=1, ex=5,
            // sy=0, ey=2.
            if (sx > ex) { int t = sx; sx = ex; ex = t; }
            if (sy > ey) { int t = sy; sy = ey; ey = t; }
            // A corner outside 0..MAX_COLUMN or 0..MAX_ROW returns false before anything is
            // removed.
            if (sx < 0 || sy < 0 || ex > XlsxShared.MAX_COLUMN || ey > XlsxShared.MAX_ROW) return false;

            // Every range that overlaps the new one, and every unreadable range, is removed. The
            // loop runs from the end so removals do not shift entries not yet visited.
            for (int i = GetMainChildCount() - 1; i >= 0; i--)
            {
                CT_mergeCell cell = (CT_mergeCell)mainNodeList[i];
                if (cell.rsx < 0 || XlsxShared.IntersectRect(cell.rsx, cell.rsy, cell.rex, cell.rey, sx, sy, ex, ey))
                {
                    RemoveChild(i, 1);
                }
            }
            SetModify();
            // The list is marked modified even when nothing was removed, so count is rewritten.
            // With deleteThisData the call ends here, which clears the area.
            if (deleteThisData) return true;
            // A single cell returns false, but the overlapping ranges are already gone.
            if (sx == ex && sy == ey) return false;

            // The new range gets the tag mergeCell, and SetRange creates and registers its ref.
            CT_mergeCell newCell = new CT_mergeCell();
            newCell.SetParent(this, "mergeCell");
            newCell.SetRange(sx, sy, ex, ey);
            AddChild(newCell, -1, null);
            SetModify();
            return true;
        }

        /// <summary>
        /// Follows a row or column insert/delete (see FormulaCtrl.ChangeAddressXYW): ranges move
        /// or shrink, and ranges deleted whole go.
        /// </summary>
        internal void ChangeAddress(int baseX, int baseY, int deleteXCount, int deleteYCount, int moveXCount, int moveYCount)
        {
            for (int i = GetMainChildCount() - 1; i >= 0; i--)
            {
                CT_mergeCell cell = (CT_mergeCell)mainNodeList[i];
                // Unreadable ranges are kept as they are here, unlike in SetMergeCell, which
                // removes them.
                if (cell.rsx < 0) continue;
                int sx = cell.rsx, sy = cell.rsy, ex = cell.rex, ey = cell.rey;
                int status = FormulaCtrl.ChangeAddressXYW(baseX, baseY, deleteXCount, deleteYCount, moveXCount, moveYCount,
                    ref sx, ref sy, 3, ref ex, ref ey, 3, false);
                if (status == (int)CalcSheet.CalcAdrFlag.EXCEL_NO_CHANGE) continue;
                // A range that shrinks to one cell is removed as if it were deleted, just as
                // SetMergeCell will not create a one-cell range. Otherwise SetRange rewrites the
                // corners and ref.
                if (status == (int)CalcSheet.CalcAdrFlag.EXCEL_DELETED_REFERENCE || (sx == ex && sy == ey))
                    RemoveChild(i, 1);
                else
                    cell.SetRange(sx, sy, ex, ey);
                SetModify();
            }
        }
    }
}
