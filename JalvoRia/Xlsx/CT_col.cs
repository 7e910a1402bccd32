/*
 * Models the sheet's column ranges and the edits made to them. CT_col loads one col element from a
 * DOM node or an XmlReader, keeps each attribute, and derives the zero-based internalMin and
 * internalMax from min and max. CT_cols holds these ranges in a list sorted by internalMin and
 * loads col children into it. Its edit methods first cut ranges with SplitAt so that every range
 * lies wholly inside or wholly outside the affected span. They then reshape, add or remove whole
 * ranges, using SetRange to keep the zero-based bounds and the one-based attributes in step.
 */
using System.Globalization;
using System.Xml;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// One column range of the sheet (col): min and max are one-based in the XML;
    /// internalMin and internalMax hold them zero-based and are the sort key of CT_cols.
    /// </summary>
    internal class CT_col : XlsxBase
    {
        /// <summary>
        /// Each of these stays null until its attribute is read from XML or first written through
        /// SetValue.
        /// </summary>
        internal XlsxBaseAttr min;
        internal XlsxBaseAttr max;
        internal XlsxBaseAttr width;
        internal XlsxBaseAttr style;
        internal XlsxBaseAttr hidden;
        internal XlsxBaseAttr bestFit;
        internal XlsxBaseAttr customWidth;
        internal XlsxBaseAttr phonetic;
        internal XlsxBaseAttr outlineLevel;
        internal XlsxBaseAttr collapsed;

        /// <summary>
        /// Stays -1 when min is missing or not an integer; a -1 range matches no non-negative
        /// column in SelectColumn.
        /// </summary>
        internal int internalMin = -1;
        internal int internalMax = -1;

        public CT_col()
        {
        }

        /// <summary>
        /// Every attribute gets a fresh XlsxBaseAttr, so a Clone that replays attributes through
        /// here never shares attribute objects with its source.
        /// </summary>
        private void ReadAttribute(string name, string value)
        {
            XlsxBaseAttr attr = new XlsxBaseAttr();
            attr.value = value;
            switch (name)
            {
                case "min": min = attr; break;
                case "max": max = attr; break;
                case "width": width = attr; break;
                case "style": style = attr; break;
                case "hidden": hidden = attr; break;
                case "bestFit": bestFit = attr; break;
                case "customWidth": customWidth = attr; break;
                case "phonetic": phonetic = attr; break;
                case "outlineLevel": outlineLevel = attr; break;
                case "collapsed": collapsed = attr; break;
                // Unknown names keep no field but still reach LearnAttribute below, with a null
                // attribute object, so they are kept by name and value.
                default: attr = null; break;
            }
            LearnAttribute(name, value, attr, false, -1);
        }

        private void SetInternal()
        {
            int n;
            // One-based to zero-based, e.g. min="3" gives internalMin 2.
            internalMin = (XlsxBaseAttr.IsValid(min) && int.TryParse(min.value, out n)) ? n - 1 : -1;
            // A missing max falls back to internalMin, so a col with only min="3" becomes the
            // single-column range 2..2.
            internalMax = (XlsxBaseAttr.IsValid(max) && int.TryParse(max.value, out n)) ? n - 1 : internalMin;
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap(node.node);
            for (int i = 0; i < nodeMap.length; i++)
            {
                // A failed fetch stops the load and leaves the attributes read so far in place.
                if (!nodeMap.GetItem(i)) return false;
                ReadAttribute(nodeMap.currentItem.sName, nodeMap.currentItem.sValue);
            }
            // Run after the loop so the result does not depend on the order of min and max in the
            // XML.
            SetInternal();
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
            // Same derivation as the DOM path, so both loaders yield the same bounds.
            SetInternal();
            // a col has no children; skip anything inside
            if (!reader.IsEmptyElement)
            {
                // End tags of nested elements sit deeper than this depth, so only the col's own
                // end tag stops the loop.
                int depth = reader.Depth;
                while (reader.Read())
                {
                    // Leaves the reader on the col's end tag, which CT_cols relies on to avoid
                    // treating that tag as its own end.
                    if (reader.NodeType == XmlNodeType.EndElement && reader.Depth == depth) break;
                }
            }
            return true;
        }

        /// <summary>Sets (or adds) an attribute of this column.</summary>
        internal XlsxBaseAttr SetValue(ref XlsxBaseAttr attr, string name, string value)
        {
            // On the first write the attribute is created and learned with false; later writes
            // update it in place and pass true.
            if (attr == null)
            {
                attr = new XlsxBaseAttr();
                attr.value = value;
                LearnAttribute(name, null, attr, false, -1);
            }
            else
            {
                attr.value = value;
                LearnAttribute(name, null, attr, true, -1);
            }
            // Marks the column as changed on every call, even when the value is the same.
            SetModify();
            return attr;
        }

        /// <summary>Sets the range (zero-based) and writes it into min and max.</summary>
        internal void SetRange(int sx, int ex)
        {
            internalMin = sx;
            internalMax = ex;
            // Both the sort key and the written attributes change together, e.g. SetRange(0, 2)
            // writes min="1" and max="3".
            SetValue(ref min, "min", (sx + 1).ToString(CultureInfo.InvariantCulture));
            SetValue(ref max, "max", (ex + 1).ToString(CultureInfo.InvariantCulture));
        }

        /// <summary>A copy of this column (its attributes) for another range.</summary>
        internal CT_col Clone(int sx, int ex)
        {
            CT_col col = new CT_col();
            col.SetParent(parent, nodeName);
            for (int i = 0; i < attributeList.Count; i++)
            {
                // Replays every learned attribute, unknown ones included, so the copy keeps width,
                // style and other settings.
                col.ReadAttribute(attributeList[i].name, attributeList[i].value);
            }
            // Overwrites the copied min and max with the new range.
            col.SetRange(sx, ex);
            return col;
        }
    }

    /// <summary>
    /// The column ranges of a sheet (cols), kept sorted by their first column.
    /// </summary>
    internal class CT_cols : XlsxBase
    {
        public CT_cols()
        {
            // an empty cols element is not valid: leave it out when it has no col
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
                // Text, whitespace and comment nodes between cols are passed over.
                if (nodeList.currentItem.nodeType != XmlNodeType.Element) continue;
                if (nodeList.currentItem.sName == "col")
                    GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_col>(nodeList.currentItem);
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
                // The first end tag seen is taken as the end of cols, because each child handler
                // has already consumed its own subtree.
                if (reader.NodeType == XmlNodeType.EndElement) break;
                if (reader.NodeType != XmlNodeType.Element) continue;
                if (reader.Name == "col")
                    GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_col>(reader);
                else
                    AppendDefaultNodeListXml(reader, null, -1, false);
            }
            return true;
        }

        internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
            // Writing needs no extra work here; the col children and learned attributes are
            // written by the default path.
            return SetDefaultElementData(domParam, baseElement);
        }

        internal override bool SetElementData(XlsxXml xml, string namespaceURI)
        {
            return SetDefaultElementData(xml, namespaceURI);
        }

        internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
        {
            // Sorts ascending by first column; a range whose min did not parse (-1) sorts before
            // all others.
            return ((CT_col)item1).internalMin - ((CT_col)item2).internalMin;
        }

        /// <summary>The column range holding zero-based column rx, or null.</summary>
        internal CT_col SelectColumn(int rx)
        {
            // Linear scan that returns the first range covering rx.
            for (int i = 0; i < mainNodeList.Count; i++)
            {
                CT_col col = (CT_col)mainNodeList[i];
                if (col.internalMin <= rx && rx <= col.internalMax) return col;
            }
            return null;
        }

        /// <summary>Splits the range holding column x so that a range starts at x.</summary>
        private void SplitAt(int x)
        {
            for (int i = 0; i < mainNodeList.Count; i++)
            {
                CT_col col = (CT_col)mainNodeList[i];
                // Example: for range 2..6, SplitAt(4) shortens it to 2..3 and inserts a copy 4..6
                // right after it, keeping the list sorted. If x already starts a range, or lies in
                // no range, nothing changes.
                if (col.internalMin < x && x <= col.internalMax)
                {
                    CT_col tail = col.Clone(x, col.internalMax);
                    col.SetRange(col.internalMin, x - 1);
                    mainNodeList.Insert(i + 1, tail);
                    // Stops after the first range it cuts.
                    return;
                }
            }
        }

        /// <summary>
        /// Gives columns columnKey.min .. columnKey.max (zero-based) their own ranges and sets the
        /// width (with customWidth) and the style the key holds (-1 leaves them); with
        /// deleteThisData the ranges are removed. Returns the first range, or null.
        /// </summary>
        internal CT_col CreateColumn(ColumnKey columnKey)
        {
            int sx = columnKey.min;
            // A negative max means a single column.
            int ex = columnKey.max < 0 ? sx : columnKey.max;
            // Bad ranges return null before anything is split or marked modified.
            if (sx < 0 || ex < sx || ex > XlsxShared.MAX_COLUMN) return null;

            SplitAt(sx);
            // Example: with one range 0..9 and a key of 3..5, the two splits give 0..2, 3..5 and
            // 6..9.
            SplitAt(ex + 1);
            SetModify();

            if (columnKey.deleteThisData)
            {
                // Walks backwards so RemoveChild does not shift entries that are still to be
                // visited.
                for (int i = mainNodeList.Count - 1; i >= 0; i--)
                {
                    CT_col col = (CT_col)mainNodeList[i];
                    if (col.internalMin >= sx && col.internalMax <= ex) RemoveChild(i, 1);
                }
                return null;
            }

            // add ranges for the gaps
            int x = sx;
            // Example: with only 4..4 present and a request for 2..6, the loop adds 2..3, skips 4,
            // then adds 5..6. Each new range carries only min and max.
            while (x <= ex)
            {
                CT_col found = null;
                int next = ex + 1;
                for (int i = 0; i < mainNodeList.Count; i++)
                {
                    CT_col col = (CT_col)mainNodeList[i];
                    if (col.internalMin <= x && x <= col.internalMax) { found = col; break; }
                    // Tracks the start of the nearest range to the right, which bounds the gap
                    // being filled.
                    if (col.internalMin > x && col.internalMin < next) next = col.internalMin;
                }
                if (found != null)
                {
                    x = found.internalMax + 1;
                    continue;
                }
                CT_col newCol = new CT_col();
                newCol.SetParent(this, "col");
                newCol.SetRange(x, next - 1);
                // Inserts at the position given by ChildCompare, so the list stays ordered for
                // later scans.
                SortedAddChild(newCol, null);
                x = next;
            }

            CT_col first = null;
            for (int i = 0; i < mainNodeList.Count; i++)
            {
                CT_col col = (CT_col)mainNodeList[i];
                // After the splits and gap filling, sx..ex is covered by ranges that lie wholly
                // inside it. Because the list is sorted, the first match is the lowest one.
                if (col.internalMin < sx || col.internalMax > ex) continue;
                if (first == null) first = col;
                if (columnKey.width >= 0)
                {
                    col.SetValue(ref col.width, "width", columnKey.width.ToString(CultureInfo.InvariantCulture));
                    // A width set here is always paired with customWidth="1".
                    col.SetValue(ref col.customWidth, "customWidth", "1");
                }
                if (columnKey.style >= 0)
                {
                    col.SetValue(ref col.style, "style", columnKey.style.ToString(CultureInfo.InvariantCulture));
                }
            }
            return first;
        }

        /// <summary>Moves the columns from rx on count columns right; ranges pushed past the last column go.</summary>
        internal void ColumnInsert(int rx, int count)
        {
            // A zero or negative count changes nothing and does not mark the list modified.
            if (count <= 0) return;
            // The split keeps the part of a range left of rx in place while only the part from rx
            // on moves.
            SplitAt(rx);
            for (int i = mainNodeList.Count - 1; i >= 0; i--)
            {
                CT_col col = (CT_col)mainNodeList[i];
                if (col.internalMin < rx) continue;
                // Example with count 2: range 3..5 becomes 5..7. A range whose new start passes
                // MAX_COLUMN is dropped, and an end that passes it is clamped.
                if (col.internalMin + count > XlsxShared.MAX_COLUMN) { RemoveChild(i, 1); continue; }
                col.SetRange(col.internalMin + count, System.Math.Min(col.internalMax + count, XlsxShared.MAX_COLUMN));
            }
            SetModify();
        }

        /// <summary>Removes columns rx .. rx + count - 1; with condense the columns after them move left.</summary>
        internal void ColumnDelete(int rx, int count, bool condense)
        {
            if (count <= 0) return;
            SplitAt(rx);
            // Example: deleting 3 columns at 2 from range 0..9 splits it into 0..1, 2..4 and 5..9,
            // then removes 2..4.
            SplitAt(rx + count);
            for (int i = mainNodeList.Count - 1; i >= 0; i--)
            {
                CT_col col = (CT_col)mainNodeList[i];
                if (col.internalMin >= rx && col.internalMax < rx + count)
                {
                    RemoveChild(i, 1);
                }
                else if (condense && col.internalMin >= rx + count)
                {
                    // With condense, 5..9 from the example becomes 2..6. Without it, later ranges
                    // keep their columns and a gap is left.
                    col.SetRange(col.internalMin - count, col.internalMax - count);
                }
            }
            SetModify();
        }
    }
}
