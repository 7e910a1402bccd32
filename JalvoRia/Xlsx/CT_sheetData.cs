/*
 * Keeps the rows of a worksheet's sheetData as CT_row children in mainNodeList, sorted by
 * zero-based row index ry and parsed from a DOM node or a streaming XmlReader. Lookups and
 * removals binary-search that list with a probe CT_row carrying only ry, ordered by ChildCompare,
 * and CreateRow inserts in the same order, so the list must stay sorted. start and next form a
 * cursor over all stored cells, held in read_row_index and read_col_index, which GetLastPos uses.
 * Column and row insertion and deletion first update addresses held by the parent CT_worksheet and
 * its workbook data. They then renumber rows and cells here and call SetModify.
 */
using System;
using System.Globalization;
using System.Xml;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx
{
    class CT_sheetData : XlsxBase
    {
        /// <summary>
        /// This is the cursor for start and next: the index in mainNodeList of the row being read
        /// and the index of the next cell within it. int.MaxValue means there is no position.
        /// </summary>
        internal int read_row_index = 0;
        internal int read_col_index = 0;
        internal int ownSheetIndex;
        internal int maxSharedIndex;
        internal XlsxBookData  xlsxBookData;
        internal XlsxSheetData xlsxSheetData;

        internal int defry;
        /// <summary>
        /// Set only by the XmlsEntry constructor, which copies it from the entry together with
        /// streamMode.
        /// </summary>
        internal TemporaryFile searchStream;
        internal StreamMode    streamMode;

        public CT_sheetData()
        {
        }

        public CT_sheetData(XlsxNode node , XlsxBase p)
        {
            // Reserves room for 1024 rows up front, so adding rows one by one does not keep
            // growing the list.
            mainNodeList.Capacity = 1024;

            this.SetParent(p , null);

            //子孫以下の解析
            this.GetElementData(node);
        }

        public CT_sheetData(XmlsEntry entry , XlsxBase p)
        {
            mainNodeList.Capacity = 1024;

            this.SetParent(p , null);

            // The stream settings are copied before parsing starts, so they are already in place
            // while rows are read.
            this.streamMode  = entry.streamMode;
            this.searchStream = entry.searchStream;

            //子孫以下の解析
            this.GetElementData(entry.xlsxXml.reader);
        }

        /// <summary>
        /// Disposes every row child before base.Dispose, only when disposing is true, and skips the
        /// loop once the disposed flag is set.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    int childCount = this.mainNodeList.Count;
                    for (int i = 0; i < childCount; i++)
                    {
                        this.mainNodeList[i].Dispose();
                    }
                }
            }

            base.Dispose(disposing);
        }

        internal override bool GetElementData(XlsxNode node)
        {
            #region dom_get
            this.SetOriginalNodeName(node);

            XlsxNodeList childNodeList = new XlsxNodeList(node.node);

            int length = childNodeList.length;
            for (int i = 0; i < length; i++)
            {
                if (!childNodeList.GetItem(i, false))
                {
                    return false;
                }

                if (childNodeList.currentItem.nodeType == XmlNodeType.Element)
                {
                    XlsxNode childNode = childNodeList.currentItem;
                    switch (childNode.sName)
                    {
                        case "row":
                            // Each row element becomes a CT_row child, and any other element is
                            // kept unparsed in the default node list.
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_row>(childNode);
                            break;

                        default:
                            AppendDefaultNodeList(childNode, null, -1, false);
                            break;
                    }
                }
            }
            #endregion
            return true;
        }

        internal override bool GetElementData(XmlReader reader)
        {
            #region xml_get
            SetOriginalNodeName(reader);

            if (reader.HasAttributes)
            {
                int attrLength = reader.AttributeCount;

                for (int i = 0; i < attrLength; i++)
                {
                    reader.MoveToAttribute(i);

                    // No attribute of sheetData has its own field, so each one is kept by name and
                    // value.
                    LearnAttribute(reader.Name, reader.Value, null, false, -1);
                }
                reader.MoveToElement();
            }

            if (reader.IsEmptyElement)
            {
                return true;
            }
            // Reads until the first end tag. That tag is sheetData's own only if each row handler
            // consumes its own subtree.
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
                        case "row":
                            GET_ELEMNTDATA_MACRO_CHILD_ARRAY<CT_row>(reader);
                            break;

                        default:
                            AppendDefaultNodeListXml(reader, null, -1, false);
                            break;
                    }
                }
            }
            #endregion
            return true;
        }

        /// <summary>
        /// Orders rows by zero-based row index for BinarySearch and SortedAddChild. For example, ry
        /// 3 against ry 7 gives -4, so row 3 sorts first.
        /// </summary>
        internal override int ChildCompare(XlsxBase item1, XlsxBase item2)
        {
            CT_row r1 = (CT_row)item1;
            CT_row r2 = (CT_row)item2;

            return r1.ry - r2.ry;
        }

        /// <summary>
        /// Finds row sy with a probe row that carries only ry, relying on mainNodeList being
        /// sorted. With create false a missing row gives null; with create true a new empty row is
        /// built and inserted through CreateRow.
        /// </summary>
        internal CT_row SelectRow(int sy, bool create)
        {
            #region ROW選択

            CT_row row = new CT_row();
            row.ry  = sy;
            int index = this.BinarySearch(row, SearchMode.FindOnly, null);
            row = null;

            if (index >= 0)
            {//発見
                return (CT_row)this.mainNodeList[index];
            }
            else
            {//見つからなかった
                if (!create)
                {//CreateModeではない
                    return null;
                }
                else
                {//CreateMode
                    return CreateRow(sy, null);
                }
            }
            #endregion
        }

        /// <summary>
        /// Builds a row for index sy, either empty or as a copy of sourceRow, and inserts it at its
        /// sorted position.
        /// </summary>
        internal CT_row CreateRow(int sy, CT_row sourceRow)
        {
            CT_row row = new CT_row();

            row.r       = new XlsxBaseAttr();
            row.spans   = new XlsxBaseAttr();

            bool CopyMode = sourceRow != null ? true : false;
            if (CopyMode)
            {
                row.Copy(sourceRow);

                //source注視
                int cellCount = row.GetMainChildCount();
                for (int cellIndex = 0; cellIndex < cellCount; cellIndex++)
                {
                    // Copied cells take the new row index, and their r reference is rebuilt from
                    // rx and the new ry.
                    CT_c destCell = (CT_c)row.mainNodeList[cellIndex];
                    destCell.ry = sy;
                    if (destCell.r == null)
                    {
                        destCell.r = new XlsxBaseAttr();
                    }
                    destCell.r.value = new XlsxShared.Cells(destCell.rx, destCell.ry).GetName();
                }
            }

            row.SetParent(this , "row");
            row.ry     = sy;
            // The r attribute is one-based while ry is zero-based: sy 0 writes "1" and sy 9 writes
            // "10".
            row.r.value  = (row.ry + 1).ToString();

            // Registers r and spans as attributes of the new row, passing CopyMode through to
            // LearnAttribute.
            row.LearnAttribute("r",      null , row.r,      CopyMode, -1);
            row.LearnAttribute("spans",  null , row.spans,  CopyMode, -1);

            CT_worksheet parentSheet = (CT_worksheet)this.parent;
            // When the sheet format marks a custom height of "1", the new row gets a height too.
            // ht comes from defaultRowHeight unless the copied row already had a valid ht, and
            // customHeight is set to "1".
            if (parentSheet.xlsxSheetData.worksheet.sheetFormatPr.customHeight != null
                && parentSheet.xlsxSheetData.worksheet.sheetFormatPr.customHeight.value == "1")
            {
                if(!XlsxBaseAttr.IsValid(row.ht))
                {
                    row.ht = new XlsxBaseAttr();
                    row.ht.name  = parentSheet.xlsxSheetData.worksheet.sheetFormatPr.defaultRowHeight.name;
                    row.ht.value = parentSheet.xlsxSheetData.worksheet.sheetFormatPr.defaultRowHeight.value;
                }
                row.customHeight = new XlsxBaseAttr();
                row.customHeight.value = "1";

                row.LearnAttribute("ht",    null, row.ht, CopyMode, -1);
                row.LearnAttribute("customHeight", null, row.customHeight, CopyMode, -1);
            }


            // Inserts in ChildCompare order, which keeps the list sorted for later binary
            // searches.
            this.SortedAddChild(row , null);
            this.SetModify();

            return row;
        }

        /// <summary>
        /// Removes row sy only when it exists. Otherwise it returns false without calling
        /// SetModify.
        /// </summary>
        internal bool RemoveRow(int sy)
        {//ROW削除
            CT_row row = new CT_row();

            row.ry = sy;
            int index = this.BinarySearch(row, SearchMode.FindOnly, null);

            if (index < 0)
            {//見つからず
                return false;
            }

            this.SetModify();
            return this.RemoveChild(index, 1);
        }

        internal bool RemoveCell(int sx, int sy)
        {
            //存在する行情報を手繰る
            CT_row row = SelectRow(sy, false);
            // The row is not created here, so a missing row means there is nothing to remove.
            if (row == null)
            {
                return false;
            }

            return row.RemoveCell(sx);
        }

        /// <summary>
        /// Goes through SelectRow with create true, so writing to an empty position creates the row
        /// first, and the row then stores the cell.
        /// </summary>
        internal bool WriteValue(int sx, int sy, XlsxCellValue cellValue)
        {
            #region 設定

            //存在する行情報を手繰る
            CT_row row = SelectRow(sy, true);
            if (row == null)
            {
                return false;
            }

            row.WriteValue(sx, cellValue);

            return true;
            #endregion
        }

        internal CT_c SelectCell(int sx, int sy)
        {
            #region セル選択

            // A read never creates rows or cells; a missing row or cell gives null.
            CT_row row = SelectRow(sy, false);
            if (row == null)
            {
                return null;
            }

            return row.SelectCell(sx, false);
            #endregion
        }

        /// <summary>
        /// Positions the cursor for next at row sy and column sx. The row search uses
        /// FindOfStartPos, and a negative result sets read_row_index to int.MaxValue, so next
        /// returns false at once. Otherwise the same search over that row's cells sets
        /// read_col_index. An int.MaxValue there makes next move straight on to the following row.
        /// </summary>
        internal bool start(int sx, int sy)
        {
            #region スタート

            CT_row row = new CT_row();
            row.ry = sy;
            int index = BinarySearch(row, SearchMode.FindOfStartPos, null);
            if (index < 0)
            {
                this.read_row_index = int.MaxValue;
                return false;
            }
            else
            {
                this.read_row_index = index;

                CT_c cell = new CT_c();
                cell.rx = sx;
                CT_row curRow = (CT_row)this.mainNodeList[this.read_row_index];
                index = curRow.BinarySearch(cell, SearchMode.FindOfStartPos, null);
                if (index < 0)
                {
                    this.read_col_index = int.MaxValue;
                }
                else
                {
                    this.read_col_index = index;
                }
                cell = null;
            }
            #endregion

            return true;
        }

        /// <summary>
        /// 次の行、列番号を返す。
        /// </summary>
        internal bool next(ref int sx, ref int sy, ref CT_row row, ref CT_c cell)
        {
            int maxRow = this.GetMainChildCount();

            //行単位
            while (this.read_row_index < maxRow)
            {
                CT_row curRow = (CT_row)this.mainNodeList[this.read_row_index];
                int    maxCol = curRow.GetMainChildCount();

                //列単位
                //次が見つかれば該当をセット
                //見つからなければ次列を照会。無ければ次行へ
                //行末に達すれば次行へ、行全部が終わればfalse

                if (this.read_col_index >= maxCol)
                {//次行へ
                    // The column index restarts at 0 only when moving to the next row, so the
                    // column from start applies to the first row alone.
                    this.read_col_index = 0;
                }
                else
                {
                    CT_c curCell = (CT_c)curRow.mainNodeList[this.read_col_index];
                    sy = curCell.ry;
                    sx = curCell.rx;
                    row = curRow;
                    cell = curCell;
                    this.read_col_index++;
                    return true;
                }
                this.read_row_index++;
            }

            this.SetModify();

            return false;
        }

        /// <summary>
        /// Walks every stored cell from (0, 0) and reports the last counted row in sy and a column
        /// in sx. A cell counts when its value mode is not NONE or its v text is non-empty; empty
        /// cells also count unless dataOnly is true. Rows come in ascending order, so sy is the
        /// largest counted row. With xOnly, sx is the largest counted column; otherwise it is the
        /// column of the last counted cell. Example: counted cells at (col 5, row 0) and (col 1,
        /// row 2) give sy 2, with sx 5 under xOnly and sx 1 without it.
        /// </summary>
        internal bool GetLastPos(ref int sx, ref int sy , bool dataOnly, bool xOnly )
        {
            //ファイル最大列
            int max_x = -1;
            //ファイル最大行
            int max_y = -1;

            bool result = start(0, 0);

            while (result)
            {
                CT_row row = null;
                CT_c   cell = null;
                int from_x = 0;
                int from_y = 0;

                result = next(ref from_x, ref from_y, ref row, ref cell);
                if (!result)
                {
                    break;
                }

                if (cell.vMode != (short)CELLVMODE.NONE || (cell.v != null && cell.v.nodeValue.Length > 0))
                {//有効なセル
                    max_y = from_y;
                    if (xOnly)
                    {
                        if (from_x > max_x)
                        {
                            max_x = from_x;
                        }
                    }
                    else
                    {
                        max_x = from_x;
                    }
                }
                else
                {
                    if (!dataOnly)
                    {
                        max_y = from_y;
                        if (xOnly)
                        {
                            if (from_x > max_x)
                            {
                                max_x = from_x;
                            }
                        }
                        else
                        {
                            max_x = from_x;
                        }
                    }
                }
            }
            sx = max_x;
            sy = max_y;
            // When nothing was counted, both outputs are -1 and the result is false.
            if (max_y < 0)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Inserts count columns at rx. Addresses held outside the cells move first through the
        /// parent worksheet: the calculation chain, defined names, merged cells, hyperlinks and
        /// varName. Then every row is updated from last to first, and finally the column
        /// definitions.
        /// </summary>
        internal bool ColumnInsert(int rx, int count)
        {
            var parentSheet = (CT_worksheet)parent;

            ((CT_worksheet)this.parent).xlsxBookData.CalcChainChangeAddress(rx, 0, 0, 0, count, 0, parentSheet);

            // definedNames, mergeCells and hyperlinks may be absent, and each is skipped when
            // null.
            if (((CT_worksheet)this.parent).xlsxBookData.workbook.definedNames != null)
            {
                ((CT_worksheet)this.parent).xlsxBookData.workbook.definedNames.ChangeAddress(rx, 0, 0, 0, count, 0, parentSheet.ownSheetIndex);
            }

            if (parentSheet.mergeCells != null)
            {
                parentSheet.mergeCells.ChangeAddress(rx, 0, 0, 0, count, 0);
            }
            if (parentSheet.hyperlinks != null)
            {
                parentSheet.hyperlinks.ChangeAddress(rx, 0, 0, 0, count, 0);
            }
            parentSheet.xlsxSheetData.varName.ChangeAddress(rx, 0, 0, 0, count, 0);

            int maxRow = this.GetMainChildCount();
            for (int rowIndex = maxRow - 1; rowIndex >= 0; rowIndex--)
            {//行単位
                CT_row curRow = (CT_row)this.mainNodeList[rowIndex];
                curRow.ColumnInsert(rx, count);
            }

            CT_cols cols = ((CT_worksheet)this.parent).cols;
            if (cols != null)
            {
                cols.ColumnInsert(rx, count);
            }

            this.SetModify();

            return true;
        }

        /// <summary>
        /// Clears calculation chain entries for columns rx to rx + count - 1 across all rows in
        /// both modes; for example, rx 2 and count 3 clears columns 2, 3 and 4. Only when condense
        /// is true are the outside addresses shifted. ChangeAddress then gets count in its third
        /// argument, where ColumnInsert uses the fifth, and the calculation chain gets -count.
        /// </summary>
        internal bool ColumnDelete(int rx, int count, bool condense)
        {
            var parentSheet = (CT_worksheet)parent;

            ((CT_worksheet)this.parent).xlsxBookData.CalcChainClear((CT_worksheet)this.parent, rx, 0, rx + count - 1, XlsxShared.MAX_ROW );

            if (condense)
            {
                ((CT_worksheet)this.parent).xlsxBookData.CalcChainChangeAddress(rx, 0, 0, 0, -count, 0, parentSheet);

                if (((CT_worksheet)this.parent).xlsxBookData.workbook.definedNames != null)
                {
                    ((CT_worksheet)this.parent).xlsxBookData.workbook.definedNames.ChangeAddress(rx, 0, count, 0, 0, 0, parentSheet.ownSheetIndex);
                }

                if (parentSheet.mergeCells != null)
                {
                    parentSheet.mergeCells.ChangeAddress(rx, 0, count, 0, 0, 0);
                }
                if (parentSheet.hyperlinks != null)
                {
                    parentSheet.hyperlinks.ChangeAddress(rx, 0, count, 0, 0, 0);
                }
                parentSheet.xlsxSheetData.varName.ChangeAddress(rx, 0, count, 0, 0, 0);
            }

            int maxRow = this.GetMainChildCount();
            for (int rowIndex = maxRow - 1; rowIndex >= 0; rowIndex--)
            {//行単位
                CT_row curRow = (CT_row)this.mainNodeList[rowIndex];
                // The condense flag is passed on to every row and to the column definitions.
                curRow.ColumnDelete(rx, count, condense);
            }

            CT_cols cols = ((CT_worksheet)this.parent).cols;
            if (cols != null)
            {
                cols.ColumnDelete(rx, count, condense);
            }

            this.SetModify();

            return true;
        }

        /// <summary>
        /// Inserts count rows at ry. It shifts the outside addresses, then moves every stored row
        /// from ry onward down by count.
        /// </summary>
        internal bool RowInsert(int ry, int count)
        {
            var parentSheet = (CT_worksheet)parent;

            ((CT_worksheet)this.parent).xlsxBookData.CalcChainChangeAddress(0, ry, 0, 0, 0, count, parentSheet);
            if (((CT_worksheet)this.parent).xlsxBookData.workbook.definedNames != null)
            {
                ((CT_worksheet)this.parent).xlsxBookData.workbook.definedNames.ChangeAddress(0, ry, 0, 0, 0, count, parentSheet.ownSheetIndex);
            }
            if (parentSheet.mergeCells != null)
            {
                parentSheet.mergeCells.ChangeAddress(0, ry, 0, 0, 0, count);
            }
            if (parentSheet.hyperlinks != null)
            {
                parentSheet.hyperlinks.ChangeAddress(0, ry, 0, 0, 0, count);
            }
            parentSheet.xlsxSheetData.varName.ChangeAddress(0, ry, 0, 0, 0, count);

            CT_row row = new CT_row();
            row.ry = ry;
            int index = BinarySearch(row, SearchMode.FindOfStartPos, null);
            // A negative index means there is no stored row to move; the outside addresses have
            // already been shifted by this point.
            if (index < 0)
            {
                return false;
            }

            int maxRow = this.GetMainChildCount();

            //行単位
            int removeStartIndex = -1;
            int removeCount = 0;
            for ( ; index < maxRow ; index++)
            {
                CT_row curRow = (CT_row)this.mainNodeList[index];
                // A row that would pass XlsxShared.MAX_ROW ends the loop. It and every later row
                // are removed afterwards in one RemoveChild call.
                if (curRow.ry + count > XlsxShared.MAX_ROW)
                {
                    removeStartIndex = index;
                    removeCount = maxRow - index;
                    break;
                }

                // Example: ry 10 with count 2 moves row 10 to 12 and writes r "13". Each of its
                // cells gets the new ry and a rebuilt r reference.
                curRow.ry += count;
                curRow.r.value = (curRow.ry + 1).ToString();

                int cellLength = curRow.GetMainChildCount();
                for (int cellIndex = 0; cellIndex < cellLength; cellIndex++)
                {
                    CT_c destCell = (CT_c)curRow.mainNodeList[cellIndex];
                    destCell.ry += count;
                    if (destCell.r == null)
                    {
                        destCell.r = new XlsxBaseAttr();
                    }
                    destCell.r.value = new XlsxShared.Cells(destCell.rx, destCell.ry).GetName();

                    // The rebuilt r is registered on the cell with the copy flag set to true.
                    destCell.LearnAttribute("r", null, destCell.r, true, -1);
                }
            }

            if (removeCount != 0)
            {
                RemoveChild(removeStartIndex, removeCount);
            }

            this.SetModify();

            return true;
        }

        /// <summary>
        /// Deletes count rows starting at ry. In both modes the cells of the block are cleared over
        /// columns 0 to 16383, the last column index of the xlsx grid, along with the matching
        /// calculation chain entries. With condense the outside addresses are also shifted up.
        /// </summary>
        internal bool RowDelete(int ry, int count, bool condense)
        {
            var parentSheet = (CT_worksheet)parent;

            parentSheet.xlsxSheetData.BlockClear(0, ry, 16383, count);

            ((CT_worksheet)this.parent).xlsxBookData.CalcChainClear((CT_worksheet)this.parent, 0, ry, 16383, ry + count - 1);

            if (condense)
            {
                ((CT_worksheet)this.parent).xlsxBookData.CalcChainChangeAddress(0, ry, 0, 0, 0, -count, parentSheet);

                if (((CT_worksheet)this.parent).xlsxBookData.workbook.definedNames != null)
                {
                    ((CT_worksheet)this.parent).xlsxBookData.workbook.definedNames.ChangeAddress(0, ry, 0, count, 0, 0, parentSheet.ownSheetIndex);
                }

                if (parentSheet.mergeCells != null)
                {
                    parentSheet.mergeCells.ChangeAddress(0, ry, 0, count, 0, 0);
                }
                if (parentSheet.hyperlinks != null)
                {
                    parentSheet.hyperlinks.ChangeAddress(0, ry, 0, count, 0, 0);
                }
                parentSheet.xlsxSheetData.varName.ChangeAddress(0, ry, 0, count, 0, 0);
            }

            CT_row row = new CT_row();
            row.ry = ry;
            int index = BinarySearch(row, SearchMode.FindOfStartPos, null);
            if (index < 0)
            {
                return false;
            }

            int maxRow = this.GetMainChildCount();

            //行単位
            int removeStartIndex = -1;
            int removeCount = 0;
            for ( ; index < maxRow ; index++)
            {
                CT_row curRow = (CT_row)this.mainNodeList[index];
                // Rows from ry to ry + count - 1 are collected as one run. Since rows are sorted,
                // they lie next to each other at the start of the scan.
                if (curRow.ry < ry + count)
                {
                    if (removeStartIndex < 0)
                    {
                        removeStartIndex = index;
                    }
                    removeCount++;
                    continue;
                }

                // Later rows move up only when condense is true. Example: ry 5 and count 2 remove
                // rows 5 and 6, and row 9 becomes row 7 with r "8".
                if (condense)
                {
                    curRow.r.value = (curRow.ry - count + 1).ToString();
                    curRow.ry -= count;

                    int cellLength = curRow.GetMainChildCount();
                    for (int cellIndex = 0; cellIndex < cellLength; cellIndex++)
                    {
                        CT_c destCell = (CT_c)curRow.mainNodeList[cellIndex];
                        destCell.ry -= count;
                        if (destCell.r == null)
                        {
                            destCell.r = new XlsxBaseAttr();
                        }
                        destCell.r.value = new XlsxShared.Cells(destCell.rx, destCell.ry).GetName();

                        destCell.LearnAttribute("r", null, destCell.r, true, -1);
                    }
                }
            }

            if (removeCount != 0)
            {
                // The deleted rows are removed after the scan, so the indexes the loop walked stay
                // valid while it runs.
                RemoveChild(removeStartIndex, removeCount);
            }

            this.SetModify();

            return true;
        }

        /// <summary>
        /// Gives 0 for a row whose hidden attribute is valid. Otherwise it parses ht with the
        /// invariant culture, accepting a decimal point and thousands separators. If ht does not
        /// parse, rowHeight becomes 0 and the result is still true. A missing row, or a row with
        /// neither attribute valid, returns false and leaves rowHeight unchanged.
        /// </summary>
        internal bool GetRowHeight(int sy, ref double rowHeight)
        {
            CT_row row = SelectRow(sy, false);
            if (row == null)
            {
                return false;
            }

            if (XlsxBaseAttr.IsValid(row.hidden))
            {
                rowHeight = 0;
                return true;
            }
            else if (XlsxBaseAttr.IsValid(row.ht))
            {
                double.TryParse(row.ht.value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out rowHeight);
                return true;
            }


            return false;

        }
        /// <summary>
        /// Rejects negative heights and rows outside 0..1048575, and creates the row when needed.
        /// The height is written with the invariant number format.
        /// </summary>
        internal bool SetRowHeight(int sy, double rowHeight)
        {
            if (rowHeight < 0)
            {
                return false;
            }
            if (sy < 0 || sy > 1048575)
            {
                return false;
            }

            CT_row row = SelectRow(sy, true);
            if (row == null)
            {
                return false;
            }

            if (row.ht == null)
            {
                row.ht = new XlsxBaseAttr();
            }
            if (row.customHeight == null)
            {
                row.customHeight = new XlsxBaseAttr();
            }

            // Checked before the value is written. An ht that was not valid is registered with
            // LearnAttribute together with customHeight; otherwise only the values change.
            bool createMode = !XlsxBaseAttr.IsValid(row.ht);

            // Invariant formatting always uses a point as the decimal separator, so 15.75 is
            // written as "15.75" in any current culture.
            row.ht.value = rowHeight.ToString(CultureInfo.InvariantCulture);
            row.customHeight.value = "1";

            if (createMode)
            {
                row.LearnAttribute("ht", null, row.ht, false, -1);
                row.LearnAttribute("customHeight", null, row.customHeight, false, -1);
            }

            return true;
        }

        /// <summary>
        /// Returns the row's s attribute as an integer, or -1 when the row is missing or s is not
        /// valid. Text that does not parse as an int gives 0.
        /// </summary>
        internal int GetRowXfNo(int sy)
        {
            CT_row row = SelectRow(sy, false);
            if (row == null)
            {
                return -1;
            }

            if (!XlsxBaseAttr.IsValid(row.s))
            {
                return -1;
            }

            int rowXfNo = 0;
            int.TryParse(row.s.value, out rowXfNo);

            return rowXfNo;
        }
    }
}
