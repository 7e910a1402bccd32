/*
 * Converts a shape's pixel placement into a two-cell anchor on drawValue: start and end column and
 * row, an offset inside each, and flip flags. The start cell comes from rc.X and rc.Y and moves
 * right or down while sx or sy is larger than the current column or row. The end is found in one
 * of three ways: by measuring w or h pixels from the start, from rc.Width and rc.Height with ex or
 * ey, or as the far edge of that cell. Widths and heights come from xlsxBookInfo.xlsxSheetData
 * with fallbacks, and reversed anchors are swapped and flagged as flipped.
 */
using System;
using System.Drawing;
using JalvoRia.Xlsx;
using JalvoRia.ExcelCreator;
using Compress = JalvoRia.Compression.Libs.zlib;

namespace JalvoRia.ExcelCreator.Xlsx {
    public partial class XlsxCore : IDisposable {
        /// <summary>
        /// Returns false only from the w or h walks, when the end lands past _MAX_COLUMN or
        /// _MAX_ROW; drawValue is already partly written by then. sx, sy, ex and ey are local
        /// copies that are reduced as columns and rows are consumed.
        /// </summary>
        private bool SetShapePosition(XlsxSheetData sheetData, ref XlsxDrawValue drawValue, Rectangle rc, int sx, int sy, int ex, int ey, int w, int h) {
            // ピクセル単位で指定された座標をセル＋オフセット指定に変換
            drawValue.from.col = rc.X;
            drawValue.from.row = rc.Y;
            // A value of -1 means no offset. Each pixel becomes 9525 offset units, so sy = 4 gives
            // 38100. A positive sx or sy is recomputed below once the real start cell is known.
            drawValue.from.colOff = (sx != -1 ? sx * 9525 : 0);
            drawValue.from.rowOff = (sy != -1 ? sy * 9525 : 0);
            // rc.Width and rc.Height are used as the end column and row index, not as a size.
            drawValue.to.col = rc.Width;
            drawValue.to.row = rc.Height;

            double colWidth;
            double pixelWidth;

            // X座標はオフセットが存在するため、オフセット算出
            if (sx > 0) {
                // Whole column widths are subtracted until sx fits inside a column. With 64-pixel
                // columns and sx = 150, sx goes 150 → 86 → 22, so from.col ends at rc.X + 2 and
                // colOff is 22 * 9525 = 209550. If sx is still not used up at _MAX_COLUMN, the
                // loop stops and the remainder is kept as the offset.
                for (int n = 0; rc.X + n <= _MAX_COLUMN; n++) {
                    colWidth = -1;
                    // Width lookup order is: the column's own width, then the sheet value for
                    // column -1, then GetDefaultColWidth() / 256.0. A negative result means not
                    // set.
                    xlsxBookInfo.xlsxSheetData.GetColWidth(rc.X + n, ref colWidth);
                    if (colWidth < 0) {
                        xlsxBookInfo.xlsxSheetData.GetColWidth(-1, ref colWidth);
                        if (colWidth < 0) {
                            colWidth = GetDefaultColWidth() / 256.0;
                        }
                    }
                    pixelWidth = colWidth * GetDefCharWidth();
                    if (sx <= pixelWidth)
                        break;
                    sx -= (int)pixelWidth;
                    drawValue.from.col++;
                }
                drawValue.from.colOff = sx * 9525;
            }
            // 終了座標が指定されていれば、終了座標算出
            if (w != -1) {
                double checkWidth = 0;
                double curWidth = 0;
                // Walks from from.col, adding column widths until w pixels are covered. With
                // 64-pixel columns, sx = 22 and w = 100, the first column gives 42, the next
                // reaches 106 ≥ 100, so to.col = from.col + 1 and to.colOff = (100 - 42) * 9525 =
                // 552450.
                for (int n = drawValue.from.col; checkWidth < w; n++) {
                    colWidth = -1;
                    xlsxBookInfo.xlsxSheetData.GetColWidth(n, ref colWidth);
                    if (colWidth < 0) {
                        xlsxBookInfo.xlsxSheetData.GetColWidth(-1, ref colWidth);
                        if (colWidth < 0) {
                            colWidth = GetDefaultColWidth() / 256.0;
                        }
                    }
                    pixelWidth = colWidth * GetDefCharWidth();
                    // At this point sx holds only the offset inside from.col, so the first column
                    // counts just the part to the right of the start point.
                    if (n == drawValue.from.col && sx > 0)
                        curWidth = checkWidth + (pixelWidth - sx);
                    else
                        curWidth = checkWidth + pixelWidth;
                    if (curWidth >= w) {
                        // An end past _MAX_COLUMN is refused instead of being clamped.
                        if (n > _MAX_COLUMN) {
                            return false;
                        }
                        drawValue.to.col = n;
                        drawValue.to.colOff = (int)((w - checkWidth) * 9525);
                        // When the end falls inside the start column, to.colOff must be measured
                        // from that column's left edge, so from.colOff is added. For example, sx =
                        // 22 and w = 30 gives 52 pixels, which is 495300.
                        if (n == drawValue.from.col && sx != 0)
                            drawValue.to.colOff += drawValue.from.colOff;
                        break;
                    }
                    checkWidth += pixelWidth;
                    if (n == drawValue.from.col && sx > 0)
                        checkWidth -= sx;
                }
            } else if (ex != -1) {
                // Without w, ex is a pixel offset counted from column rc.Width, and it spills into
                // later columns the same way sx does.
                for (int n = 0; rc.Width + n <= _MAX_COLUMN; n++) {
                    colWidth = -1;
                    xlsxBookInfo.xlsxSheetData.GetColWidth(rc.Width + n, ref colWidth);
                    if (colWidth < 0) {
                        xlsxBookInfo.xlsxSheetData.GetColWidth(-1, ref colWidth);
                        if (colWidth < 0) {
                            colWidth = GetDefaultColWidth() / 256.0;
                        }
                    }
                    pixelWidth = colWidth * GetDefCharWidth();
                    if (ex <= pixelWidth)
                        break;
                    ex -= (int)pixelWidth;
                    drawValue.to.col++;
                }
                drawValue.to.colOff = ex * 9525;
            } else {
                // With neither w nor ex, the shape ends at the right edge of column rc.Width, so
                // the offset is that column's full width.
                colWidth = -1;
                xlsxBookInfo.xlsxSheetData.GetColWidth(rc.Width, ref colWidth);
                if (colWidth < 0) {
                    xlsxBookInfo.xlsxSheetData.GetColWidth(-1, ref colWidth);
                    if (colWidth < 0) {
                        colWidth = GetDefaultColWidth() / 256.0;
                    }
                }
                pixelWidth = colWidth * GetDefCharWidth();
                drawValue.to.colOff = (int)(pixelWidth * 9525);
            }

            // Y座標はオフセットが存在するため、オフセット算出
            if (sy > 0) {
                // Same walk as for columns, using row heights. A 15-point row is 20 pixels, so sy
                // = 50 passes two rows (50 → 30 → 10) and stops at rc.Y + 2 with rowOff 95250.
                for (int n = 0; rc.Y + n <= _MAX_ROW; n++) {
                    double rowHeight = 0;
                    xlsxBookInfo.xlsxSheetData.GetRowHeight(rc.Y + n, ref rowHeight);
                    // Rows have a single fallback. A zero or negative height takes the sheet value
                    // for row -1, and there is no further default.
                    if (rowHeight <= 0) {
                        xlsxBookInfo.xlsxSheetData.GetRowHeight(-1, ref rowHeight);
                    }
                    // 行幅はポイント(1/72インチ)単位なのでピクセルに変換
                    pixelWidth = rowHeight * 96.0 / 72;
                    if (sy <= pixelWidth) {
                        break;
                    }
                    sy -= (int)pixelWidth;
                    drawValue.from.row++;
                }
                drawValue.from.rowOff = sy * 9525;
            }
            // 終了座標が指定されていれば、終了座標算出
            if (h != -1) {
                double checkWidth = 0;
                double curWidth = 0;
                // Measures h pixels down from the start point. As with width, the first row counts
                // only its height minus sy.
                for (int n = drawValue.from.row; checkWidth < h; n++) {
                    double rowHeight = 0;
                    xlsxBookInfo.xlsxSheetData.GetRowHeight(n, ref rowHeight);
                    if (rowHeight <= 0) {
                        xlsxBookInfo.xlsxSheetData.GetRowHeight(-1, ref rowHeight);
                    }
                    // 行幅はポイント(1/72インチ)単位なのでピクセルに変換
                    pixelWidth = rowHeight * 96.0 / 72;
                    if (n == drawValue.from.row && sy > 0)
                        curWidth = checkWidth + (pixelWidth - sy);
                    else
                        curWidth = checkWidth + pixelWidth;
                    if (curWidth >= h) {
                        // An end past _MAX_ROW is refused instead of being clamped.
                        if (n > _MAX_ROW) {
                            return false;
                        }
                        drawValue.to.row = n;
                        drawValue.to.rowOff = (int)((h - checkWidth) * 9525);
                        // An end inside the start row is measured from the row's top edge, so
                        // from.rowOff is added.
                        if (n == drawValue.from.row && sy > 0)
                            drawValue.to.rowOff += drawValue.from.rowOff;
                        break;
                    }
                    checkWidth += pixelWidth;
                    if (n == drawValue.from.row && sy > 0)
                        checkWidth -= sy;
                }
            } else if (ey != -1) {
                // Without h, ey is a pixel offset counted from row rc.Height and may spill into
                // later rows.
                for (int n = 0; rc.Height + n <= _MAX_ROW; n++) {
                    double rowHeight = 0;
                    xlsxBookInfo.xlsxSheetData.GetRowHeight(rc.Height + n, ref rowHeight);
                    if (rowHeight <= 0) {
                        xlsxBookInfo.xlsxSheetData.GetRowHeight(-1, ref rowHeight);
                    }
                    // 行幅はポイント(1/72インチ)単位なのでピクセルに変換
                    pixelWidth = rowHeight * 96.0 / 72;
                    if (ey <= pixelWidth) {
                        break;
                    }
                    ey -= (int)pixelWidth;
                    drawValue.to.row++;
                }
                drawValue.to.rowOff = ey * 9525;
            } else {
                // With neither h nor ey, the shape ends at the bottom edge of row rc.Height.
                double rowHeight = 0;
                xlsxBookInfo.xlsxSheetData.GetRowHeight(rc.Height, ref rowHeight);
                if (rowHeight <= 0) {
                    xlsxBookInfo.xlsxSheetData.GetRowHeight(-1, ref rowHeight);
                }
                // 行幅はポイント(1/72インチ)単位なのでピクセルに変換
                pixelWidth = rowHeight * 96.0 / 72;
                drawValue.to.rowOff = (int)(pixelWidth * 9525);
            }

            // 終点＜始点の場合は逆転させフリップ描画にする
            if (drawValue.from.col > drawValue.to.col) {
                int temp = drawValue.from.col;
                drawValue.from.col = drawValue.to.col;
                drawValue.to.col = temp;
                temp = drawValue.from.colOff;
                drawValue.from.colOff = drawValue.to.colOff;
                drawValue.to.colOff = temp;
                // The flip flags are only ever set to true here, so a flag already set on the
                // incoming drawValue is kept.
                drawValue.isFlipH = true;
            } else if (drawValue.from.col == drawValue.to.col && drawValue.from.colOff > drawValue.to.colOff) {
                int temp = drawValue.from.colOff;
                drawValue.from.colOff = drawValue.to.colOff;
                drawValue.to.colOff = temp;
                drawValue.isFlipH = true;
            }
            // Rows use the same two swap cases as columns and set isFlipV.
            if (drawValue.from.row > drawValue.to.row) {
                int temp = drawValue.from.row;
                drawValue.from.row = drawValue.to.row;
                drawValue.to.row = temp;
                temp = drawValue.from.rowOff;
                drawValue.from.rowOff = drawValue.to.rowOff;
                drawValue.to.rowOff = temp;
                drawValue.isFlipV = true;
            } else if (drawValue.from.row == drawValue.to.row && drawValue.from.rowOff > drawValue.to.rowOff) {
                int temp = drawValue.from.rowOff;
                drawValue.from.rowOff = drawValue.to.rowOff;
                drawValue.to.rowOff = temp;
                drawValue.isFlipV = true;
            }
            return true;
        }
    }
}
