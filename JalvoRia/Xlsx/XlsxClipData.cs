/*
 * Holds a block of sheet data as four lists (cells, rows, merged areas and column keys) with a
 * sheet id, a start point sx/sy, counts xcnt/ycnt and a ClipMode that starts as Cell. Clear
 * empties only the lists, so the object can be refilled. Dispose empties the lists and drops them,
 * so the object cannot be reused after it.
 */
using JalvoRia.ExcelCreator;
using System.Collections.Generic;

namespace JalvoRia.Xlsx
{
    class XlsxClipData : XlsxDisposable
    {
        internal int sheetId = -1;
        internal int sx = 0;
        internal int sy = 0;

        internal int xcnt = 0;
        internal int ycnt = 0;

        internal List<CT_c> blockList = new List<CT_c>();
        internal List<CT_row> rowList = new List<CT_row>();
        internal List<RectArea> mergeList = new List<RectArea>();
        internal List<ColumnKey> colList = new List<ColumnKey>();

        internal ClipMode clipMode = ClipMode.Cell;

        public XlsxClipData()
        {
        }

        /// <summary>
        /// sheetId, sx, sy, xcnt, ycnt and clipMode keep their values; only the four lists are
        /// emptied.
        /// </summary>
        public void Clear()
        {
            blockList.Clear();
            rowList.Clear();
            colList.Clear();
            mergeList.Clear();
        }

        /// <summary>
        /// Dispose
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposed == false)
            {
                if (disposing)
                {
                    blockList.Clear();
                    blockList = null;

                    rowList.Clear();
                    rowList = null;

                    colList.Clear();
                    colList = null;

                    mergeList.Clear();
                    mergeList = null;
                }
            }

            disposed = true;
        }
    }
}
