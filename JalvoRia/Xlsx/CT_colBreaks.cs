/*
 * Parses and edits a list of page-break entries. CT_colBreaks reads its count attributes and
 * parses each brk child into a CT_brk, whose id attribute is also stored as the integer
 * internalId. SetBreak inserts or removes entries keyed by internalId, using BinarySearch and
 * SortedAddChild, with ChildCompare supplying the order. When the object is marked modified, both
 * SetElementData overloads rebuild count and manualBreakCount from the child count before the base
 * writers produce output. rowBreakMode chooses whether positions are limited by the row bound or
 * the column bound.
 */
using System.Xml;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// One break entry. The five known attributes go to fields, any other attribute is passed to
    /// LearnAttribute, and internalId holds id as a number for ordering and lookup.
    /// </summary>
    internal class CT_brk : XlsxBase
    {
        internal XlsxBaseAttr id;
        internal XlsxBaseAttr man;
        internal XlsxBaseAttr max;
        internal XlsxBaseAttr min;
        internal XlsxBaseAttr pt;
        /// <summary>
        /// Numeric form of id. It stays 0 when id is absent, and becomes 0 when id is not a valid
        /// integer, because int.TryParse writes 0 on failure.
        /// </summary>
        internal int internalId = 0;

        /// <summary>
        /// SetBreak uses this empty constructor both for search probes and for new entries, and
        /// fills in their fields itself.
        /// </summary>
        public CT_brk()
        {
        }

        /// <summary>
        /// The parent is linked before the parse, so the parse runs with the parent already set.
        /// </summary>
        public CT_brk(XlsxNode node, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(node);
        }
        public CT_brk(System.Xml.XmlReader reader, XlsxBase p)
        {
            SetParent(p, null);
            GetElementData(reader);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            {
                // Attributes are fetched by index. If GetItem fails, the method returns false at
                // once: attributes already assigned are kept and internalId is not updated.
                XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap(node.node);
                int num = nodeMap.length;
                for (int i = 0; i < num; i++)
                {
                    if (!nodeMap.GetItem(i))
                    {
                        return false;
                    }
                    XlsxAttribute attr = nodeMap.currentItem;
                    switch (attr.sName)
                    {
                        case "id":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref id, attr);
                            break;
                        case "man":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref man, attr);
                            break;
                        case "max":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref max, attr);
                            break;
                        case "min":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref min, attr);
                            break;
                        case "pt":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref pt, attr);
                            break;
                        // Attribute names with no field here are still passed to LearnAttribute
                        // with their value rather than dropped.
                        default:
                            LearnAttribute(attr.sName, attr.sValue, null, false, -1);
                            break;
                    }
                }
            }
            // internalId is computed only after every attribute has been read, because id can
            // appear anywhere in the attribute order; for example, id="12" gives internalId 12.
            if (XlsxBaseAttr.IsValid(id))
            {
                int.TryParse(id.value, out internalId);
            }
            return true;
        }

        internal override bool GetElementData(System.Xml.XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                int count = reader.AttributeCount;
                for (int num = 0; num < count; num++)
                {
                    // MoveToAttribute puts the reader on each attribute in turn, so Name and Value
                    // refer to that attribute.
                    reader.MoveToAttribute(num);
                    switch (reader.Name)
                    {
                        case "id":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref id, reader);
                            break;
                        case "man":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref man, reader);
                            break;
                        case "max":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref max, reader);
                            break;
                        case "min":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref min, reader);
                            break;
                        case "pt":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref pt, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false, -1);
                            break;
                    }
                }
                // Moves the reader from the last attribute back to the element node, so the caller
                // continues from the element and not from an attribute.
                reader.MoveToElement();
            }
            if (XlsxBaseAttr.IsValid(id))
            {
                int.TryParse(id.value, out internalId);
            }
            return true;
        }

    }

    internal class CT_colBreaks : XlsxBase
    {
        /// <summary>
        /// When true, SetBreak limits positions to XlsxShared.MAX_ROW and gives new breaks max =
        /// MAX_COLUMN. When false, the two limits swap roles.
        /// </summary>
        internal bool rowBreakMode = false;
        internal XlsxBaseAttr count;
        internal XlsxBaseAttr manualBreakCount;

        public CT_colBreaks()
        {
            Init();
        }

        public CT_colBreaks(XlsxNode node, XlsxBase p)
        {
            Init();
            SetParent(p, null);
            GetElementData(node);
        }
        public CT_colBreaks(System.Xml.XmlReader reader, XlsxBase p)
        {
            Init();
            SetParent(p, null);
            GetElementData(reader);
        }
        private void Init()
        {
            // Every constructor sets bit 1 of baseExtendFlags through Init; the other bits are
            // left as they are.
            this.baseExtendFlags |= 1;

        }
        internal override bool GetElementData(XlsxNode node)
        {
            SetOriginalNodeName(node);
            {
                XlsxAttributeNodeMap nodeMap = new XlsxAttributeNodeMap(node.node);
                int num = nodeMap.length;
                for (int i = 0; i < num; i++)
                {
                    if (!nodeMap.GetItem(i))
                    {
                        return false;
                    }
                    XlsxAttribute attr = nodeMap.currentItem;
                    switch (attr.sName)
                    {
                        case "count":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref count, attr);
                            break;
                        case "manualBreakCount":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref manualBreakCount, attr);
                            break;
                        default:
                            LearnAttribute(attr.sName, attr.sValue, null, false, -1);
                            break;

                    }
                }
            }
            {
                // Child nodes are walked in document order. Only element nodes are handled, so
                // text and comments between breaks are skipped.
                XlsxNodeList nodeList = new XlsxNodeList((System.Xml.XmlElement)node.node);
                int num = nodeList.length;
                for (int i = 0; i < num; i++)
                {
                    if (!nodeList.GetItem(i, false))
                    {
                        return false;
                    }
                    if (nodeList.currentItem.nodeType == XmlNodeType.Element)
                    {
                        XlsxNode currentItem = nodeList.currentItem;
                        switch (currentItem.sName)
                        {

                            case "brk":
                                // Each brk child is parsed as a CT_brk through the child-array
                                // helper.
                                GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_brk>(currentItem);
                                break;
                            default:
                                // Other element names are kept through AppendDefaultNodeList
                                // rather than discarded.
                                AppendDefaultNodeList(currentItem, null, -1, false);
                                break;
                        }
                    }
                }
            }
            return true;
        }
        internal override bool GetElementData(System.Xml.XmlReader reader)
        {
            SetOriginalNodeName(reader);
            if (reader.HasAttributes)
            {
                int count = reader.AttributeCount;
                for (int num = 0; num < count; num++)
                {
                    reader.MoveToAttribute(num);
                    switch (reader.Name)
                    {
                        case "count":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref this.count, reader);
                            break;
                        case "manualBreakCount":
                            GET_ELEMNTDATA_MACRO_ATTRIBUTES(ref manualBreakCount, reader);
                            break;
                        default:
                            LearnAttribute(reader.Name, reader.Value, null, false, -1);
                            break;
                    }
                }
                reader.MoveToElement();
            }
            // An empty element has no end tag, so reading further would move into the parent's
            // content; returning here leaves the reader on this element.
            if (reader.IsEmptyElement)
            {
                return true;
            }
            // Reads children until the first EndElement, which is taken as this element's end tag.
            // Each child handler must therefore leave the reader past its own child, or an inner
            // end tag would end the loop early.
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.EndElement)
                {
                    break;
                }
                else if (reader.NodeType == XmlNodeType.Element)
                {
                    switch (reader.Name)
                    {

                        case "brk":
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_brk>(reader);
                            break;
                        default:
                            AppendDefaultNodeListXml(reader, null, -1, false);
                            break;
                    }
                }
            }
            return true;
        }

        internal override bool SetElementData(DOMPARAM domParam, XlsxElement baseElement)
        {
            // Counts are rebuilt from the children only when the object is marked modified.
            // Otherwise the attribute values read from the file are written unchanged.
            if (modify)
            {
                if (count == null)
                {
                    count = new XlsxBaseAttr();
                }
                // For example, with 3 break entries count becomes "3".
                count.value = GetMainChildCount().ToString();
                if (manualBreakCount == null)
                {
                    manualBreakCount = new XlsxBaseAttr();
                }
                // manualBreakCount is copied from count, so both hold the same number, "3" in the
                // example above.
                manualBreakCount.value = count.value;
            }
            // With no target document there is nothing to write into, so the method reports
            // success once the counts are updated.
            if (domParam.document == null)
            {
                return true;
            }
            return SetDefaultElementData(domParam, baseElement);
        }
        internal override bool SetElementData(XlsxXml xml, string namespaceURI)
        {
            if (modify)
            {
                if (count == null)
                {
                    count = new XlsxBaseAttr();
                }
                count.value = GetMainChildCount().ToString();
                if (manualBreakCount == null)
                {
                    manualBreakCount = new XlsxBaseAttr();
                }
                manualBreakCount.value = count.value;
            }
            return SetDefaultElementData(xml, namespaceURI);
        }

        /// <summary>
        /// pos is a 1-based position. In delete mode, 0 removes every break and a positive pos
        /// removes the entry whose internalId matches. In insert mode a new break is added at pos.
        /// Returns false for a negative delete position, a delete target that is not found, or an
        /// insert position that is below 1, above the limit, or already present.
        /// </summary>
        internal bool SetBreak(int pos, bool deleteThisData)
        {
            int count = GetMainChildCount();
            if (deleteThisData)
            {
                if (pos < 0)
                {
                    return false;
                }
                if (pos == 0)
                {   // 削除モード位置指定無し
                    for (int i = 0; i < count; i++)
                    {
                        mainNodeList[i] = null;
                    }
                    mainNodeList.Clear();
                    SetModify();
                }
                else
                {
                    // A probe with only internalId set is enough for the search, because
                    // ChildCompare reads nothing else.
                    CT_brk brk = new CT_brk();
                    brk.internalId = pos;
                    int findPos = BinarySearch(brk, SearchMode.FindOnly, null);
                    if (findPos < 0)
                    {
                        return false;
                    }
                    // Removes exactly one entry, at the index the search returned.
                    RemoveChild(findPos, 1);
                }
                return true;
            }
            // 挿入モード
            if (pos < 1)
            {   // 指定位置が正当ではない
                return false;
            }
            // The position limit depends on rowBreakMode: MAX_ROW when it is true, MAX_COLUMN
            // otherwise.
            int maxIdx = (this.rowBreakMode == true ? XlsxShared.MAX_ROW : XlsxShared.MAX_COLUMN);
            if (pos > maxIdx)
            {   // 指定位置が範囲オーバー
                return false;
            }
            CT_brk srchbrk = new CT_brk();
            srchbrk.internalId = pos;
            // Rejecting a position that already exists stops SetBreak from adding a second entry
            // with the same internalId.
            int findIdx = BinarySearch(srchbrk, SearchMode.FindOnly, null );
            if (findIdx >= 0)
            {   // 指定位置と同じ値があった
                return false;
            }

            // New breaks receive id, man and max only; min and pt stay unset.
            CT_brk cbrk = new CT_brk();
            cbrk.id = new XlsxBaseAttr();
            cbrk.max = new XlsxBaseAttr();
            cbrk.man = new XlsxBaseAttr();
            cbrk.SetParent(this, "brk");
            cbrk.internalId = pos;
            cbrk.id.value = cbrk.internalId.ToString();
            cbrk.man.value = "1";
            // max takes the opposite bound from the one checked on pos: MAX_COLUMN when
            // rowBreakMode is true, MAX_ROW otherwise.
            cbrk.max.value = (rowBreakMode == true ? XlsxShared.MAX_COLUMN : XlsxShared.MAX_ROW).ToString();
            cbrk.LearnAttribute("id", null, cbrk.id, false, -1);
            cbrk.LearnAttribute("max", null, cbrk.max, false, -1);
            cbrk.LearnAttribute("man", null, cbrk.man, false, -1);
            // The entry is added in sorted position, and the object is then marked modified so the
            // counts are rebuilt on the next write.
            SortedAddChild(cbrk, null);
            SetModify();
            return true;
        }
        /// <summary>
        /// Orders breaks by internalId. Comparing 5 with 3 gives 2, so 5 sorts after 3.
        /// </summary>
        internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
        {
            CT_brk col1 = (CT_brk)item1;
            CT_brk col2 = (CT_brk)item2;
            return col1.internalId - col2.internalId;
        }

    }
}
