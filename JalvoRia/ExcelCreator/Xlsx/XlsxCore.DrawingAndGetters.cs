/*
 * Writes formula cells, cell borders and drawing objects (pictures, lines, shapes, text boxes)
 * into the current sheet of an xlsx workbook, and reads back merge ranges, page setup, cell data,
 * number formats, column widths and row heights. Most public methods first call IsValid and return
 * quietly, with a neutral value for getters, when it fails. Most then need
 * xlsxBookInfo.xlsxSheetData and record ERROR_SSXLS_INVALID_SHEET through SetError when it is
 * null. Writers build an XlsxCellValue or XlsxDrawValue and pass it to the sheet data. Readers
 * turn sheet-data results into plain ints, doubles, strings and Rectangles, and report problems
 * through SetError rather than return values.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using JalvoRia.Xlsx;

namespace JalvoRia.ExcelCreator.Xlsx
{
    public partial class XlsxCore : IDisposable
    {
        #region 文字列処理メソッド

        /// <summary>
        /// 指定した数式のセル位置にセルの値を書き込む
        /// </summary>
        /// <param name="function">数式</param>
        /// <param name="answer">セルの値</param>
        public void Func2(string function, object answer)
        {
            // Func2 stores function as a formula at the position held in cellString, or at every
            // cell tied to a defined name. When answer is given, it is cached as the formula's
            // result. Too-short or unconvertible input stops before anything is written. A null or
            // empty function returns without recording any error.
            if (!IsValid())
            {
                return;
            }

            if (string.IsNullOrEmpty(function))
            {
                return;
            }

            // Any single-character formula is rejected, including "=" alone, which would be empty
            // once the leading '=' below is removed.
            if (function.Length <= 1)
            {
                SetError(ErrorNo.ERROR_SSXLS_READCELL_INVALID_FUNCTION);
                return;
            }
            // <f> holds the formula without its leading '='
            if (function[0] == '=')
            {
                // Only one leading '=' is removed, so "==A1" becomes "=A1".
                function = function.Substring(1);
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            // The target comes from the cellString field, not from a parameter, so the wanted
            // position has to be in cellString before this call.
            string str = cellString;
            string address = "";
            string defineName = "";
            ErrorNo retCode = ErrorNo.Succeeded;
            // isWrite records whether the defined-name path wrote successfully; the cell loop
            // further down also reads it.
            bool isWrite = false;

            // Starts as a string-result formula carrying the formula text in s; the switch below
            // changes this to FormulaV for numeric and date answers.
            var cellValue = new XlsxCellValue {valueType = XlsxCellValueType.FormulaS, s = function};

            if (answer != null)
            {
                // The answer's TypeCode picks how it is cached: numbers and dates become a double
                // result (FormulaV), DBNull keeps the default, and anything else is stored through
                // ToString as a string result.
                var type = answer.GetType();
                var t = Type.GetTypeCode(type);
                try
                {
                    switch (t)
                    {
                            #region switch

                        case TypeCode.Double:
                            cellValue.valueType = XlsxCellValueType.FormulaV;
                            cellValue.dblVal = Convert.ToDouble(answer);
                            break;
                        case TypeCode.DateTime:
                            // Dates are cached as OLE Automation serial numbers, with the time of
                            // day as the fraction, so 18:00 adds 0.75 to the day number.
                            DateTime datetime = Convert.ToDateTime(answer);
                            cellValue.valueType = XlsxCellValueType.FormulaV;
                            cellValue.dblVal = datetime.ToOADate();
                            break;
                        case TypeCode.SByte:
                        case TypeCode.Byte:
                        case TypeCode.Int16:
                        case TypeCode.UInt16:
                        case TypeCode.Int32:
                        case TypeCode.UInt32:
                        case TypeCode.Int64:
                        case TypeCode.UInt64:
                        case TypeCode.Single:
                        case TypeCode.Decimal:
                            cellValue.valueType = XlsxCellValueType.FormulaV;
                            cellValue.dblVal = Convert.ToDouble(answer);
                            // Single can hold NaN or infinity, which cannot be stored as a numeric
                            // result, so such an answer records
                            // ERROR_SSXLS_READCELL_INVALID_ANSWER and nothing is written.
                            if (double.IsNaN(cellValue.dblVal) ||
                                double.IsInfinity(cellValue.dblVal))
                            {
                                SetError(ErrorNo.ERROR_SSXLS_READCELL_INVALID_ANSWER);
                                return;
                            }
                            break;
                        case TypeCode.DBNull:
                            //データ的にはブランクセルなので何もしない
                            break;
                        default:
                            // An empty ToString result keeps the default FormulaS value, with no
                            // strVal set.
                            string valstr = answer.ToString();
                            if (valstr.Length != 0)
                            {
                                cellValue.valueType = XlsxCellValueType.FormulaS;
                                cellValue.strVal = valstr;
                            }
                            break;

                            #endregion
                    }
                }
                catch
                {
                    SetError(ErrorNo.ERROR_SSXLS_READCELL_INVALID_ANSWER);
                }
            }
            else
            {
                // With no answer, the formula is written as FormulaV flagged isNonValueTag, so
                // this call supplies no cached result.
                cellValue.valueType = XlsxCellValueType.FormulaV;
                cellValue.isNonValueTag = true;
            }

            Rectangle rc;
            // Each pass turns the address text into a rectangle and, when the text is a defined
            // name, into defineName as well. X and Y give the first cell; Width and Height give
            // the last column and row, or -1 for a single cell. The loop repeats while
            // CellToPosition leaves a non-empty address and retCode is still Succeeded.
            do
            {
                rc = CellToPosition(xlsxBookInfo.xlsxBookData, str, ref address, ref defineName);
                if (!string.IsNullOrEmpty(defineName))
                {
                    // Named targets are refused in STREAMING mode; only plain cell positions can
                    // be written there.
                    if (streamMode == StreamMode.STREAMING)
                    {
                        SetError(ErrorNo.ERROR_SSXLS_READCELL_INVALID_POSITION);
                        return;
                    }

                    int start = -1;
                    int count = -1;
                    // GetVarIndexPosition gives the first index and the count of definitions for
                    // the name. Each definition's sx/sy is added to rc.X/rc.Y, e.g. sx 2, sy 3
                    // with rc at (1,0) writes cell (3,3).
                    isWrite = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(defineName, ref start, ref count);
                    if (isWrite)
                    {
                        for (int i = 0; i < count; i++)
                        {
                            XlsxVarNameDef varValue = xlsxBookInfo.xlsxSheetData.GetVarNameDef(start + i);

                            //テキストボックスはスキップ
                            if (varValue.txtBoxId == 0 || varValue.txBody == null)
                            {
                                // An entry is skipped only when it has both a non-zero txtBoxId
                                // and a txBody. The first failed WriteValue stops the remaining
                                // definitions.
                                isWrite = xlsxBookInfo.xlsxSheetData.WriteValue(varValue.sx + rc.X, varValue.sy + rc.Y,
                                                                                cellValue);
                                if (!isWrite)
                                {
                                    break;
                                }
                            }
                        }
                    }

                    // An unknown name or a failed write becomes ERROR_SSXLS_NODEFINE_NAME, which
                    // also ends the do-while because retCode is no longer Succeeded.
                    if (!isWrite) retCode = ErrorNo.ERROR_SSXLS_NODEFINE_NAME;
                    continue;
                }

                // An origin of (-1,-1) means no usable position was found, so nothing is written.
                if ((rc.X == -1) && (rc.Y == -1))
                {
                    SetError(ErrorNo.ERROR_SSXLS_READFILE_INVALID_OBJECT_POSITION);
                    return;
                }

                // Rows and columns run inclusively from the origin to Height/Width, e.g. X=1, Y=2,
                // Width=3, Height=2 writes (1,2), (2,2) and (3,2). A -1 collapses that axis to the
                // origin alone.
                for (int y = rc.Y; y <= (rc.Height == -1 ? rc.Y : rc.Height); y++)
                {
                    for (int x = rc.X; x <= (rc.Width == -1 ? rc.X : rc.Width); x++)
                    {
                        if (!xlsxBookInfo.xlsxSheetData.WriteValue(x, y, cellValue))
                        {
                            // A failed write records ERROR_SSXLS_ILLEGAL_CELL_POSITION and leaves
                            // the current row; the do-while then ends on the non-success code.
                            retCode = ErrorNo.ERROR_SSXLS_ILLEGAL_CELL_POSITION;
                            break;
                        }
                    }
                    if (isWrite)
                    {
                        break;
                    }
                }
            } while (!string.IsNullOrEmpty(address) && retCode == ErrorNo.Succeeded);

            // SetError receives the final code even when it is Succeeded.
            SetError(retCode);
        }

        #endregion

        #region 罫線処理メソッド

        /// <summary>
        /// 罫線右を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineRight(BorderStyle borderStyle, xlColor borderColor)
        {
            // Each Line* pair differs only in how the colour arrives: the xlColor overload passes
            // the enum's integer value unchanged, and the Color overload passes only its RGB part.
            // Both forward to WriteLine with the CellStyles value that names the edge or diagonal.
            if (!IsValid())
            {
                return;
            }

            WriteLine(CellStyles.LineRight, borderStyle, (int)borderColor);
        }

        /// <summary>
        /// 罫線右を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineRight(BorderStyle borderStyle, Color borderColor)
        {
            if (!IsValid())
            {
                return;
            }

            // ToArgb puts alpha in the top byte; the mask keeps only RGB, e.g. opaque red
            // 0xFFFF0000 becomes 0x00FF0000.
            WriteLine(CellStyles.LineRight, borderStyle, borderColor.ToArgb() & 0x00FFFFFF);
        }

        /// <summary>
        /// 罫線左を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineLeft(BorderStyle borderStyle, xlColor borderColor)
        {
            if (!IsValid())
            {
                return;
            }

            // Same pattern as LineRight, with CellStyles.LineLeft as the edge.
            WriteLine(CellStyles.LineLeft, borderStyle, (int)borderColor);
        }

        /// <summary>
        /// 罫線左を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineLeft(BorderStyle borderStyle, Color borderColor)
        {
            if (!IsValid())
            {
                return;
            }

            // Alpha is masked off exactly as in the LineRight Color overload.
            WriteLine(CellStyles.LineLeft, borderStyle, borderColor.ToArgb() & 0x00FFFFFF);
        }

        /// <summary>
        /// 罫線上を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineTop(BorderStyle borderStyle, xlColor borderColor)
        {
            if (!IsValid())
            {
                return;
            }

            // Same pattern, with CellStyles.LineTop as the edge.
            WriteLine(CellStyles.LineTop, borderStyle, (int)borderColor);
        }

        /// <summary>
        /// 罫線上を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineTop(BorderStyle borderStyle, Color borderColor)
        {
            if (!IsValid())
            {
                return;
            }

            WriteLine(CellStyles.LineTop, borderStyle, borderColor.ToArgb() & 0x00FFFFFF);
        }

        /// <summary>
        /// 罫線下を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineBottom(BorderStyle borderStyle, xlColor borderColor)
        {
            if (!IsValid())
            {
                return;
            }

            // Same pattern, with CellStyles.LineBottom as the edge.
            WriteLine(CellStyles.LineBottom, borderStyle, (int)borderColor);
        }

        /// <summary>
        /// 罫線下を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineBottom(BorderStyle borderStyle, Color borderColor)
        {
            if (!IsValid())
            {
                return;
            }

            WriteLine(CellStyles.LineBottom, borderStyle, borderColor.ToArgb() & 0x00FFFFFF);
        }

        /// <summary>
        /// 右上がり線を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineRightUp(BorderStyle borderStyle, xlColor borderColor)
        {
            if (!IsValid())
            {
                return;
            }

            // The two diagonals use CellStyles.LineRightUp and CellStyles.LineLeftUp and are
            // otherwise handled like the edges.
            WriteLine(CellStyles.LineRightUp, borderStyle, (int)borderColor);
        }

        /// <summary>
        /// 右上がり線を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineRightUp(BorderStyle borderStyle, Color borderColor)
        {
            if (!IsValid())
            {
                return;
            }

            WriteLine(CellStyles.LineRightUp, borderStyle, borderColor.ToArgb() & 0x00FFFFFF);
        }

        /// <summary>
        /// 左上がり線を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineLeftUp(BorderStyle borderStyle, xlColor borderColor)
        {
            if (!IsValid())
            {
                return;
            }

            WriteLine(CellStyles.LineLeftUp, borderStyle, (int)borderColor);
        }

        /// <summary>
        /// 左上がり線を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル</param>
        /// <param name="borderColor">罫線色</param>
        public void LineLeftUp(BorderStyle borderStyle, Color borderColor)
        {
            if (!IsValid())
            {
                return;
            }

            WriteLine(CellStyles.LineLeftUp, borderStyle, borderColor.ToArgb() & 0x00FFFFFF);
        }

        /// <summary>
        /// 外枠罫線を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル(ffffff00)</param>
        /// <param name="boxType">外枠タイプ(hhhhllll)(右上左下)(外枠:00 外枠なし:ff) </param>
        /// <param name="borderColor">罫線色</param>
        public void Box(BorderStyle borderStyle, BoxType boxType, xlColor borderColor)
        {
            // Box forwards the style, boxType and colour straight to WriteBox, casting the xlColor
            // value to int.
            WriteBox(borderStyle, boxType, (int)borderColor);
        }

        /// <summary>
        /// 外枠罫線を描く
        /// </summary>
        /// <param name="borderStyle">罫線スタイル(ffffff00)</param>
        /// <param name="boxType">外枠タイプ(hhhhllll)(右上左下)(外枠:00 外枠なし:ff)</param>
        /// <param name="borderColor">罫線色</param>
        public void Box(BorderStyle borderStyle, BoxType boxType, Color borderColor)
        {
            // Alpha is dropped with the same 0x00FFFFFF mask as the Line* Color overloads.
            WriteBox(borderStyle, boxType, borderColor.ToArgb() & 0x00FFFFFF);
        }

        #endregion

        #region セル結合の後処理メソッド

        /// <summary>
        /// 結合セルの数を返す
        /// </summary>
        /// <returns></returns>
        public int GetMergeCellCount()
        {
            // Returns 0 for an invalid object, for a missing sheet and for a sheet with no merged
            // ranges, so 0 alone does not tell these cases apart.
            if (!IsValid())
            {
                return 0;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return 0;
            }

            return xlsxBookInfo.xlsxSheetData.GetMergeCellCount();
        }

        /// <summary>
        /// 結合セルの範囲を返す
        /// </summary>
        /// <returns>範囲（Left,Top,Width,Height）</returns>
        public Rectangle[] GetMergeCellScope()
        {
            if (!IsValid())
            {
                return null;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return null;
            }

            // No merged ranges gives null rather than an empty array, so callers have to check for
            // null.
            int count = GetMergeCellCount();
            if (count == 0)
            {
                return null;
            }

            var ret = new List<Rectangle>();
            for (int i = 0; i < count; i++)
            {
                int x1 = -1, y1 = -1, x2 = -1, y2 = -1;
                xlsxBookInfo.xlsxSheetData.GetMergeCell(i, ref x1, ref y1, ref x2, ref y2);
                // GetMergeCell fills four values per index. The third and fourth go into
                // Rectangle's Width and Height slots as returned, e.g. (2,1,4,3) becomes X=2, Y=1,
                // Width=4, Height=3.
                var rect = new Rectangle(x1, y1, x2, y2);
                ret.Add(rect);
            }

            return ret.ToArray();
        }

        #endregion

        #region 図形描画処理メソッド

        /// <summary>
        /// 指定ファイルの画像を表示する。
        /// </summary>
        /// <param name="fileName">ファイル名</param>
        /// <param name="sxOffset">開始位置のオフセットX</param>
        /// <param name="syOffset">開始位置のオフセットY</param>
        /// <param name="exOffset">終了位置のオフセットX</param>
        /// <param name="eyOffset">終了位置のオフセットY</param>
        /// <param name="width">サイズ幅（エクセルの最小単位はブック情報で取得する）</param>
        /// <param name="height">サイズ高さ（エクセルの最小単位はブック情報で取得する）</param>
        /// <param name="drawValue"></param>
        /// <param name="rowOffset">オブジェクトの行オフセット</param>
        public void AddImage(string fileName, int sxOffset, int syOffset, int exOffset, int eyOffset, int width,
                             int height, DrawValue drawValue, int rowOffset)
        {
            // Adds the named picture file as a drawing anchored over the selected cell scope. The
            // steps match the other drawing methods: resolve the scope, fill the line settings,
            // let SetShapePosition compute the anchors, shift the rows, then register with
            // CreateDrawData.
            if (!IsValid())
            {
                return;
            }

            // An empty file name returns without recording an error.
            if (string.IsNullOrEmpty(fileName))
            {
                return;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            // GetCellScope supplies the selected range; any -1 in it means no complete range is
            // selected, so no drawing is created.
            Rectangle cellRc = GetCellScope();
            if (cellRc.X == -1 || cellRc.Y == -1 || cellRc.Width == -1 || cellRc.Height == -1)
            {
                //IllegalCellScope
                SetError(ErrorNo.ERROR_SSXLS_READFILE_INVALID_OBJECT_POSITION);
                return;
            }

            var xlsxDrawValue = new XlsxDrawValue();
            // X6 writes the masked colour as six upper-case hex digits, e.g. 0x00FF8000 becomes
            // "FF8000"; the mask removes any high byte first.
            string color = string.Format("{0,0:X6}", drawValue.lineColor & 0x00FFFFFF);
            xlsxDrawValue.ln.solidFill.srgbClr_val = color;
            xlsxDrawValue.ln.w = drawValue.lineWeight;
            // lineStyle packs two fields: the low nibble minus one indexes the dash preset, and
            // the bits above it become cmpd, e.g. 0x21 gives dash index 0 and cmpd 2.
            xlsxDrawValue.ln.prstDash = ST_PresetLineDashValues.GetName((drawValue.lineStyle & 0x0F) - 1);
            xlsxDrawValue.ln.cmpd = drawValue.lineStyle >> 4;
            xlsxDrawValue.ln.isNoFill = drawValue.islnNoFill;

            //サイズチェック
            if (!SetShapePosition(xlsxBookInfo.xlsxSheetData, ref xlsxDrawValue, cellRc,
                                  sxOffset, syOffset, exOffset, eyOffset, width, height))
            {
                // SetShapePosition fills the from/to anchors from the cell scope, the four offsets
                // and width/height; when it rejects them, the shape is reported invalid and
                // nothing is added.
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHAPE);
                return;
            }

            //ローオフセット
            xlsxDrawValue.from.row += rowOffset;
            // rowOffset is added to both anchors, so the drawing moves down that many rows while
            // keeping its row span; a negative value moves it up.
            xlsxDrawValue.to.row += rowOffset;

            // Pictures are stored as a "rect" shape with DrawType Picture and the file name, while
            // AddLine, AddShape and AddTextBox take the shape type from the caller.
            xlsxDrawValue.ShapeType = ST_ShapeType.GetIndex("rect");
            xlsxDrawValue.DrawType = XlsxDrawType.Picture;
            xlsxDrawValue.fileName = fileName;

            // The second argument is -1 in all four drawing methods in this file.
            xlsxBookInfo.xlsxSheetData.CreateDrawData(xlsxDrawValue, -1);
        }

        /// <summary>
        /// 図形を描く。
        /// </summary>
        /// <param name="shapeType">図形のタイプ</param>
        /// <param name="sxOffset">開始位置のオフセットX</param>
        /// <param name="syOffset">開始位置のオフセットY</param>
        /// <param name="exOffset">終了位置のオフセットX</param>
        /// <param name="eyOffset">終了位置のオフセットY</param>
        /// <param name="width">サイズ幅（エクセルの最小単位はブック情報で取得する）</param>
        /// <param name="height">サイズ高さ（エクセルの最小単位はブック情報で取得する）</param>
        /// <param name="drawValue"></param>
        /// <param name="rowOffset">オブジェクトの行オフセット</param>
        public void AddLine(int shapeType, int sxOffset, int syOffset, int exOffset, int eyOffset, int width,
                            int height, DrawValue drawValue, int rowOffset)
        {
            // Same flow as AddImage plus arrow-head settings. No fill or font data is read, so
            // only the line part of drawValue matters here.
            if (!IsValid())
            {
                return;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            Rectangle cellRc = GetCellScope();
            if (cellRc.X == -1 || cellRc.Y == -1 || cellRc.Width == -1 || cellRc.Height == -1)
            {
                //IllegalCellScope
                SetError(ErrorNo.ERROR_SSXLS_READFILE_INVALID_OBJECT_POSITION);
                return;
            }

            var xlsxDrawValue = new XlsxDrawValue();
            string color = string.Format("{0,0:X6}", drawValue.lineColor & 0x00FFFFFF);
            xlsxDrawValue.ln.solidFill.srgbClr_val = color;
            xlsxDrawValue.ln.w = drawValue.lineWeight;
            xlsxDrawValue.ln.prstDash = ST_PresetLineDashValues.GetName((drawValue.lineStyle & 0x0F) - 1);
            xlsxDrawValue.ln.cmpd = drawValue.lineStyle >> 4;
            xlsxDrawValue.ln.isNoFill = drawValue.islnNoFill;

            // arrowTypeS and arrowTypeE each pack three fields: low nibble end type, bits 4–5
            // width, bits 6–7 length, e.g. 0x92 gives type 2, width 1, length 2.
            xlsxDrawValue.ln.headEnd_type = ST_LineEndTypes.GetName(drawValue.arrowTypeS & 0x0F);
            xlsxDrawValue.ln.headEnd_len = ST_LineEndSizes.GetName((drawValue.arrowTypeS & 0xC0) >> 6);
            xlsxDrawValue.ln.headEnd_w = ST_LineEndSizes.GetName((drawValue.arrowTypeS & 0x30) >> 4);
            xlsxDrawValue.ln.tailEnd_type = ST_LineEndTypes.GetName(drawValue.arrowTypeE & 0x0F);
            xlsxDrawValue.ln.tailEnd_len = ST_LineEndSizes.GetName((drawValue.arrowTypeE & 0xC0) >> 6);
            xlsxDrawValue.ln.tailEnd_w = ST_LineEndSizes.GetName((drawValue.arrowTypeE & 0x30) >> 4);

            //サイズチェック
            if (!SetShapePosition(xlsxBookInfo.xlsxSheetData, ref xlsxDrawValue, cellRc,
                                  sxOffset, syOffset, exOffset, eyOffset, width, height))
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHAPE);
                return;
            }

            //ローオフセット
            xlsxDrawValue.from.row += rowOffset;
            xlsxDrawValue.to.row += rowOffset;

            // The caller's shapeType is stored as is, with DrawType Shape.
            xlsxDrawValue.ShapeType = shapeType;
            xlsxDrawValue.DrawType = XlsxDrawType.Shape;

            xlsxBookInfo.xlsxSheetData.CreateDrawData(xlsxDrawValue, -1);
        }

        /// <summary>
        /// 図形を描く。
        /// </summary>
        /// <param name="shapeType">図形のタイプ</param>
        /// <param name="sxOffset">開始位置のオフセットX</param>
        /// <param name="syOffset">開始位置のオフセットY</param>
        /// <param name="exOffset">終了位置のオフセットX</param>
        /// <param name="eyOffset">終了位置のオフセットY</param>
        /// <param name="width">サイズ幅（エクセルの最小単位はブック情報で取得する）</param>
        /// <param name="height">サイズ高さ（エクセルの最小単位はブック情報で取得する）</param>
        /// <param name="drawValue"></param>
        /// <param name="rowOffset">オブジェクトの行オフセット</param>
        public void AddShape(int shapeType, int sxOffset, int syOffset, int exOffset, int eyOffset, int width,
                             int height, DrawValue drawValue, int rowOffset)
        {
            // Same flow as AddLine without arrow heads, adding a fill colour and the isNoFill flag
            // for the shape body.
            if (!IsValid())
            {
                return;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            Rectangle cellRc = GetCellScope();
            if (cellRc.X == -1 || cellRc.Y == -1 || cellRc.Width == -1 || cellRc.Height == -1)
            {
                //IllegalCellScope
                SetError(ErrorNo.ERROR_SSXLS_READFILE_INVALID_OBJECT_POSITION);
                return;
            }

            var xlsxDrawValue = new XlsxDrawValue();
            string color = string.Format("{0,0:X6}", drawValue.lineColor & 0x00FFFFFF);
            xlsxDrawValue.ln.solidFill.srgbClr_val = color;
            xlsxDrawValue.ln.w = drawValue.lineWeight;
            xlsxDrawValue.ln.prstDash = ST_PresetLineDashValues.GetName((drawValue.lineStyle & 0x0F) - 1);
            xlsxDrawValue.ln.cmpd = drawValue.lineStyle >> 4;
            xlsxDrawValue.ln.isNoFill = drawValue.islnNoFill;

            // The fill colour goes through the same mask and six-digit hex format as the line
            // colour, reusing the color variable.
            color = string.Format("{0,0:X6}", drawValue.fillColor & 0x00FFFFFF);
            xlsxDrawValue.solidFill.srgbClr_val = color;
            xlsxDrawValue.isNoFill = drawValue.isNoFill;

            //サイズチェック
            if (!SetShapePosition(xlsxBookInfo.xlsxSheetData, ref xlsxDrawValue, cellRc,
                                  sxOffset, syOffset, exOffset, eyOffset, width, height))
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHAPE);
                return;
            }

            //ローオフセット
            xlsxDrawValue.from.row += rowOffset;
            xlsxDrawValue.to.row += rowOffset;

            xlsxDrawValue.ShapeType = shapeType;
            xlsxDrawValue.DrawType = XlsxDrawType.Shape;

            xlsxBookInfo.xlsxSheetData.CreateDrawData(xlsxDrawValue, -1);
        }

        /// <summary>
        /// テキストボックスを描く。
        /// </summary>
        /// <param name="shapeType">図形のタイプ</param>
        /// <param name="text">テキスト</param>
        /// <param name="sxOffset">開始位置のオフセットX</param>
        /// <param name="syOffset">開始位置のオフセットY</param>
        /// <param name="exOffset">終了位置のオフセットX</param>
        /// <param name="eyOffset">終了位置のオフセットY</param>
        /// <param name="width">サイズ幅（エクセルの最小単位はブック情報で取得する）</param>
        /// <param name="height">サイズ高さ（エクセルの最小単位はブック情報で取得する）</param>
        /// <param name="drawValue"></param>
        /// <param name="rowOffset">オブジェクトの行オフセット</param>
        public void AddTextBox(int shapeType, string text, int sxOffset, int syOffset, int exOffset, int eyOffset,
                               int width, int height, DrawValue drawValue, int rowOffset)
        {
            // Builds a shape like AddShape and adds a text body: font, size, colour, style bits,
            // underline, text, vertical mode, anchor and alignment. The result is flagged
            // isTextBox.
            if (!IsValid())
            {
                return;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            Rectangle cellRc = GetCellScope();
            if (cellRc.X == -1 || cellRc.Y == -1 || cellRc.Width == -1 || cellRc.Height == -1)
            {
                //IllegalCellScope
                SetError(ErrorNo.ERROR_SSXLS_READFILE_INVALID_OBJECT_POSITION);
                return;
            }

            var xlsxDrawValue = new XlsxDrawValue();
            string color = string.Format("{0,0:X6}", drawValue.lineColor & 0x00FFFFFF);
            xlsxDrawValue.ln.solidFill.srgbClr_val = color;
            xlsxDrawValue.ln.w = drawValue.lineWeight;
            xlsxDrawValue.ln.prstDash = ST_PresetLineDashValues.GetName((drawValue.lineStyle & 0x0F) - 1);
            xlsxDrawValue.ln.cmpd = drawValue.lineStyle >> 4;
            xlsxDrawValue.ln.isNoFill = drawValue.islnNoFill;

            color = string.Format("{0,0:X6}", drawValue.fillColor & 0x00FFFFFF);
            xlsxDrawValue.solidFill.srgbClr_val = color;
            xlsxDrawValue.isNoFill = drawValue.isNoFill;

            // The font name is set for both the latin and ea runs only when one is given, together
            // with fixed charset and pitchFamily values; otherwise those fields keep their
            // defaults.
            if (!string.IsNullOrEmpty(drawValue.fontName))
            {
                xlsxDrawValue.txBody.writeStringData.latin.typeface = drawValue.fontName;
                xlsxDrawValue.txBody.writeStringData.latin.charset = -128;
                xlsxDrawValue.txBody.writeStringData.latin.pitchFamily = 65;

                xlsxDrawValue.txBody.writeStringData.ea.typeface = drawValue.fontName;
                xlsxDrawValue.txBody.writeStringData.ea.charset = -128;
                xlsxDrawValue.txBody.writeStringData.ea.pitchFamily = 65;
            }

            // fontPoint is copied unchanged into sz.
            xlsxDrawValue.txBody.writeStringData.sz = drawValue.fontPoint;

            color = string.Format("{0,0:X6}", drawValue.fontColor & 0x00FFFFFF);
            xlsxDrawValue.txBody.writeStringData.rPr_solidFill.srgbClr_val = color;

            // Bit 0 of fontStyle sets bold and bit 1 sets italic, e.g. 3 sets both; other bits are
            // not read here.
            if ((drawValue.fontStyle & 1) != 0)
            {
                xlsxDrawValue.txBody.writeStringData.b = 1;
            }
            if ((drawValue.fontStyle & 2) != 0)
            {
                xlsxDrawValue.txBody.writeStringData.i = 1;
            }
            // The underline name is looked up from fontULine with ST_CompoundLine.GetName.
            xlsxDrawValue.txBody.writeStringData.u = ST_CompoundLine.GetName(drawValue.fontULine);

            // Null or empty text leaves t unset, which gives a box without text.
            if (!string.IsNullOrEmpty(text))
            {
                xlsxDrawValue.txBody.writeStringData.t = text;
            }

            xlsxDrawValue.txBody.vert = drawValue.textVertical;
            xlsxDrawValue.txBody.anchor = drawValue.textAnchor;
            xlsxDrawValue.txBody.writeStringData.align = ST_TextAlignType.GetName(drawValue.textAlign);

            //サイズチェック
            if (!SetShapePosition(xlsxBookInfo.xlsxSheetData, ref xlsxDrawValue, cellRc,
                                  sxOffset, syOffset, exOffset, eyOffset, width, height))
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHAPE);
                return;
            }

            //ローオフセット
            xlsxDrawValue.from.row += rowOffset;
            xlsxDrawValue.to.row += rowOffset;

            // isTextBox marks the drawing as a text box, although it is still stored with DrawType
            // Shape and the caller's shapeType.
            xlsxDrawValue.isTextBox = true;
            xlsxDrawValue.ShapeType = shapeType;
            xlsxDrawValue.DrawType = XlsxDrawType.Shape;

            xlsxBookInfo.xlsxSheetData.CreateDrawData(xlsxDrawValue, -1);
        }

        #endregion

        #region ページ設定の情報取得処理メソッド

        /// <summary>
        /// ページ設定用解析情報を返す(Ver.20以降)
        /// </summary>
        /// <param name="paperSize">用紙のサイズ</param>
        /// <param name="scale">印刷倍率</param>
        /// <param name="orientation">印刷の向き</param>
        /// <param name="resolution">印刷解像度</param>
        public void GetPageMode2(ref int paperSize, ref int scale, ref int orientation, ref int resolution)
        {
            // Fills the four ref values from the sheet's page setup and printer settings. A value
            // that neither source sets keeps what the caller passed, except for the defaults
            // applied below.
            if (!IsValid())
                return;

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            int pageOrder = -1;
            bool isSetupTag = xlsxBookInfo.xlsxSheetData.GetPageSetup(ref paperSize, ref scale, ref orientation, ref pageOrder);
            // A zero from GetPageSetup is replaced by fixed defaults: paperSize 9 and scale 100.
            // orientation becomes 2 only when no setup tag was found and it is still 0.
            if (paperSize == 0) paperSize = 9;
            if (scale == 0) scale = 100;
            if (!isSetupTag && orientation == 0) orientation = 2;

            var printerData = new XlsxPrinterSettingsBin();
            xlsxBookInfo.xlsxSheetData.GetPrinterSettingsBin(ref printerData);
            // resolution is read only when the printer settings blob is non-empty: two bytes at
            // offset 90 form a 16-bit integer in the machine's byte order. Otherwise the caller's
            // value is kept.
            if (printerData.size != 0)
            {
                byte[] bData = new byte[2];
                Array.Copy(printerData.data, 90, bData, 0, 2);
                resolution = BitConverter.ToInt16(bData, 0);
            }
        }

        /// <summary>
        /// 用紙サイズ取得処理(詳細版)
        /// </summary>
        /// <param name="height">用紙長辺</param>
        /// <param name="width">用紙短辺</param>
        /// <param name="paperName">用紙名</param>
        public void GetPaperSize(ref int height, ref int width, ref string paperName)
        {
            // Reads the paper dimensions and name from the printer settings blob; with an empty
            // blob all three ref values stay as passed.
            if (!IsValid())
                return;

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            var printerData = new XlsxPrinterSettingsBin();
            xlsxBookInfo.xlsxSheetData.GetPrinterSettingsBin(ref printerData);

            if (printerData.size != 0)
            {
                byte[] bData = new byte[2];

                Array.Copy(printerData.data, 80, bData, 0, 2);
                // height, width and orient are 16-bit integers read from the fixed offsets 80, 82
                // and 76, each through the same 2-byte buffer.
                height = BitConverter.ToInt16(bData, 0);

                Array.Copy(printerData.data, 82, bData, 0, 2);
                width = BitConverter.ToInt16(bData, 0);

                Array.Copy(printerData.data, 76, bData, 0, 2);
                short orient = BitConverter.ToInt16(bData, 0);
                // When orient is 2 and width exceeds height, the two are swapped so height remains
                // the long side, e.g. width 2970 and height 2100 become height 2970 and width
                // 2100.
                if ((orient == 2) && (width > height))
                {
                    int tmp = width;
                    width = height;
                    height = tmp;
                }

                bData = new byte[64];

                Array.Copy(printerData.data, 102, bData, 0, 64);
                // The paper name is a 64-byte field at byte 102, decoded as UTF-16; the text ends
                // at the first NUL character and trailing blanks are trimmed.
                paperName = System.Text.Encoding.Unicode.GetString(bData);
                paperName = paperName.Split('\0')[0].TrimEnd();
            }
        }

        /// <summary>
        /// マージン幅を取得
        /// </summary>
        /// <param name="margin">マージン</param>
        /// <param name="header">ヘッダ</param>
        /// <param name="footer">フッタ</param>
        public void GetMargin(ref Rectangle margin, ref short header, ref short footer)
        {
            // Multiplies each page margin from GetPageMargins by 25.4 and truncates it. margin is
            // used as four slots: X=left, Y=top, Width=right, Height=bottom, not as a real
            // rectangle.
            if (!IsValid())
            {
                return;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            double left = 0, right = 0, top = 0, bottom = 0, hMag = 0, fMag = 0;

            xlsxBookInfo.xlsxSheetData.GetPageMargins(ref left, ref right, ref top, ref bottom, ref hMag, ref fMag);

            // The int cast truncates toward zero, e.g. 0.7 × 25.4 = 17.78 gives 17.
            margin.X = (int)(left * 25.4);
            margin.Y = (int)(top * 25.4);
            margin.Width = (int)(right * 25.4);
            margin.Height = (int)(bottom * 25.4);

            // Header and footer distances are converted the same way and then narrowed to short.
            header = (short)(hMag * 25.4);
            footer = (short)(fMag * 25.4);
        }

        /// <summary>
        /// ヘーダ・フッター文字列を取得
        /// </summary>
        /// <param name="header">ヘッダ文字列</param>
        /// <param name="footer">フッタ文字列</param>
        public void GetHeaderFooter2(ref string header, ref string footer)
        {
            // Overwrites both ref values with the header and footer strings at index 0 of the
            // sheet's lists.
            if (!IsValid())
            {
                return;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            header = xlsxBookInfo.xlsxSheetData.GetHeaderString(0);
            footer = xlsxBookInfo.xlsxSheetData.GetFooterString(0);
        }

        #endregion

        #region 読み込み処理メソッド

        /// <summary>
        /// キャッシュシートの読み込み反復処理
        /// </summary>
        /// <param name="x">位置X</param>
        /// <param name="y">位置Y</param>
        /// <param name="xfno">XF番号</param>
        /// <param name="stringData">文字列データ</param>
        /// <param name="dataType">データタイプ</param>
        /// <param name="dbldata">数値データ（数値タイプ時）</param>
        /// <param name="intData">数値データ（整数タイプ時）</param>
        /// <param name="offset">次回の起点のオフセット</param>
        /// <param name="nextOffset">次回の起点のオフセット</param>
        public void GetReadBin(ref int x, ref int y, ref int xfno, ref string stringData,
                               ref int dataType, ref double dbldata, ref int intData,
                               int offset, ref int nextOffset)
        {
            // Walks the sheet's cells one per call. The caller passes offset 0 to start, then
            // keeps calling with a non-zero offset until nextOffset comes back as -1. Each cell
            // found has its position and value written to the ref parameters.
            if (!IsValid())
            {
                return;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            // offset 0 rewinds the sheet-data iterator with top() and sets nextOffset to 1. Any
            // other offset continues where the previous call stopped, so the iteration state lives
            // in the sheet data between calls.
            if (offset == 0)
            {
                xlsxBookInfo.xlsxSheetData.top();
                nextOffset = 1;
            }

            var row = new CT_row();
            var cell = new CT_c();
            // next starts from copies of the caller's x and y. x and y are updated only when a
            // cell is found, so at the end they still hold the last cell.
            int curX = x;
            int curY = y;

            if (xlsxBookInfo.xlsxSheetData.next(ref curX, ref curY, ref row, ref cell))
            {
                var cellVal = new XlsxCellValue();
                cell.GetCellValue(ref cellVal);

                // dataType codes: 0 style only, 1 string, 2 double, 3 integer (Long, or Boolean as
                // 1/0). FormulaV reports 1 but fills both dbldata and stringData. A missing xfno
                // (-1) becomes 0. Other value types update only x and y, and any output a case
                // does not set keeps its value from earlier calls.
                switch (cellVal.valueType)
                {
                    case XlsxCellValueType.XFNO:
                        dataType = 0;
                        xfno = cellVal.xfno != -1 ? cellVal.xfno : 0;
                        break;
                    case XlsxCellValueType.Long:
                        dataType = 3;
                        intData = cellVal.lVal;
                        xfno = cellVal.xfno != -1 ? cellVal.xfno : 0;
                        break;
                    case XlsxCellValueType.Double:
                        dataType = 2;
                        dbldata = cellVal.dblVal;
                        xfno = cellVal.xfno != -1 ? cellVal.xfno : 0;
                        break;
                    case XlsxCellValueType.Boolean:
                        dataType = 3;
                        intData = cellVal.bVal ? 1 : 0;
                        xfno = cellVal.xfno != -1 ? cellVal.xfno : 0;
                        break;
                    case XlsxCellValueType.String:
                        dataType = 1;
                        stringData = cellVal.s;
                        xfno = cellVal.xfno != -1 ? cellVal.xfno : 0;
                        break;
                    case XlsxCellValueType.FormulaS:
                        dataType = 1;
                        stringData = cellVal.strVal;
                        xfno = cellVal.xfno != -1 ? cellVal.xfno : 0;
                        break;
                    case XlsxCellValueType.FormulaV:
                        dataType = 1;
                        dbldata = cellVal.dblVal;
                        stringData = cellVal.strVal;
                        xfno = cellVal.xfno != -1 ? cellVal.xfno : 0;
                        break;
                }
                x = curX;
                y = curY;
            }
            else
            {
                //終了
                nextOffset = -1;
            }
        }

        #endregion

        #region 書式関係の情報取得処理メソッド

        /// <summary>
        /// 書式文字列の取得
        /// </summary>
        /// <param name="fmtNo">書式番号</param>
        /// <returns>書式文字列</returns>
        public string GetFormat(int fmtNo)
        {
            // Looks the id up among the workbook's own number formats first, and only then among
            // the built-in ids 1 to _MAX_BUILTINFMT. Id 0, negative ids and unknown ids above that
            // range return an empty string.
            if (!IsValid())
            {
                return "";
            }

            CT_numFmt numFmt = xlsxBookInfo.xlsxBookData.GetNumFmtId(fmtNo);

            string strVal = "";

            if (numFmt == null)
            {
                // A custom format registered under a built-in id takes precedence over the
                // built-in text.
                if (fmtNo > 0 && fmtNo <= _MAX_BUILTINFMT)
                {
                    strVal = CT_numFmt.GetBuiltinNumFmt(fmtNo);
                }
            }
            else
            {
                strVal = numFmt.numFmtKey.formatCode;
            }
            return strVal;
        }

        /// <summary>
        /// 書式文字列取得
        /// </summary>
        /// <param name="x">セルX位置</param>
        /// <param name="y">セルY位置</param>
        /// <returns>書式文字列</returns>
        public string GetFormat(int x, int y)
        {
            // Resolves the cell's xf index to its numFmtId, then uses the same
            // custom-then-built-in lookup as GetFormat(int).
            if (!IsValid())
            {
                return "";
            }

            CT_c cell = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(x, y);
            if (cell == null)
            {
                // A position with no stored cell has no format here, so "" is returned.
                return "";
            }

            var cellVal = new XlsxCellValue();
            cell.GetCellValue(ref cellVal);

            // The xfno from the cell value indexes the workbook's cell formats; an unknown index
            // gives "".
            CT_xf xf = xlsxBookInfo.xlsxBookData.GetXf(cellVal.xfno);
            if (xf == null)
            {
                return "";
            }

            XFKey xfKey = xf.xfKey;
            CT_numFmt numFmt = xlsxBookInfo.xlsxBookData.GetNumFmtId(xfKey.numFmtId);
            string strVal = "";

            if (numFmt == null)
            {
                if (xfKey.numFmtId > 0 && xfKey.numFmtId <= _MAX_BUILTINFMT)
                {
                    strVal = CT_numFmt.GetBuiltinNumFmt(xfKey.numFmtId);
                }
            }
            else
            {
                strVal = numFmt.numFmtKey.formatCode;
            }
            return strVal;
        }

        /// <summary>
        /// 書式種類値を取得
        /// </summary>
        /// <param name="x">セルX位置</param>
        /// <param name="y">セルY位置</param>
        /// <returns>書式種類値（異常時は-1）</returns>
        public int GetFormatNo(int x, int y)
        {
            // Returns the raw numFmtId of the cell's xf without resolving it to text. It returns
            // -1 for an invalid object, no cell or no xf.
            if (!IsValid())
            {
                return -1;
            }

            CT_c cell = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(x, y);
            if (cell == null)
            {
                return -1;
            }

            var cellVal = new XlsxCellValue();
            cell.GetCellValue(ref cellVal);

            CT_xf xf = xlsxBookInfo.xlsxBookData.GetXf(cellVal.xfno);
            if (xf == null)
            {
                return -1;
            }
            return xf.xfKey.numFmtId;
        }

        /// <summary>
        /// 数値・文字列を書式文字列に従ってフォーマットして返す。
        /// </summary>
        /// <param name="dataType">データタイプ</param>
        /// <param name="stringData">文字列データ</param>
        /// <param name="dblData">データ値</param>
        /// <param name="format">書式文字列</param>
        /// <param name="formatNo">書式番号</param>
        /// <param name="formatMode">書式モード</param>
        /// <param name="color">色</param>
        /// <returns>フォーマット後の文字列</returns>
        public string FormatCellData(int dataType, string stringData, double dblData, string format, int formatNo, bool formatMode, ref int color)
        {
            // Delegates to Format.FormatString, marking numeric data beforehand and stripping the
            // result's leading marker afterwards so the caller gets display text. color is
            // overwritten only when the format picks one.
            if (!IsValid())
            {
                return "";
            }

            int retColor = -1;

            // For dataType 2 or 3, a \x01 character is placed in front of stringData before
            // formatting, e.g. "12" becomes "\x0112", and null or empty becomes "\x01".
            if ((dataType == 2) || (dataType == 3))
            {
                const char lowVal = '\x01';
                if (string.IsNullOrEmpty(stringData))
                {
                    stringData = new string(lowVal, 1);
                }
                else
                {
                    stringData = stringData.Insert(0, new string(lowVal, 1));
                }
            }

            string ret = JalvoRia.ExcelCreator.Format.FormatString(stringData, dblData, format, formatNo, ref retColor, false);
            // retColor starts at -1, so the caller's color is kept unless FormatString reports
            // one.
            if (retColor != -1)
                color = retColor;

            // Format.FormatString marks its result with a leading control character; when it is
            // non-zero and the input was numeric (the prefix added above) or the marker is 2, that
            // first character is stripped so the caller gets only display text. An empty result
            // (a section that shows nothing) has no marker.
            if (ret.Length > 0 && ret[0] != 0)
            {
                if ((dataType == 2) || (dataType == 3) || (ret[0] == 2))
                {
                    ret = ret.Remove(0, 1);
                }
            }
            return ret;
        }

        #endregion

        #region 行・行項目のサイズ情報取得処理メソッド

        /// <summary>
        /// 指定列のXF番号を返す
        /// </summary>
        /// <param name="col">列番号</param>
        /// <returns>XF</returns>
        public int GetColXfNo(int col)
        {
            // Returns the column's XF number from the sheet, or 0 for an invalid object or missing
            // sheet.
            if (!IsValid())
            {
                return 0;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return 0;
            }

            return xlsxBookInfo.xlsxSheetData.GetColXfNo(col);
        }

        /// <summary>
        /// 指定列の幅を返す
        /// </summary>
        /// <param name="col">列番号</param>
        /// <returns>幅（非表示の場合は0）</returns>
        public double GetColWidth(int col)
        {
            if (!IsValid())
            {
                return 0;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return 0;
            }

            // width starts at -1, so a column without its own width is still negative after
            // GetColWidth; a width of exactly 0 is returned as is.
            double width = -1;
            xlsxBookInfo.xlsxSheetData.GetColWidth(col, ref width);
            if (width == 0)
            {
                return width;
            }

            // Negative means no width. The sheet default (column -1) is tried next, then
            // GetDefaultColWidth, whose result is in 1/256 units and is therefore divided by 256.
            if (width < 0)
            {
                xlsxBookInfo.xlsxSheetData.GetColWidth(-1, ref width);
                if (width < 0)
                {
                    width = GetDefaultColWidth() / 256.0;
                }
            }

            // The stored width is converted to the returned value: 0.625 is taken off widths of
            // 1.625 or more, and smaller positive widths are divided by 1.625, e.g. 9.140625 gives
            // 8.515625 and 1.0 gives about 0.615.
            double ret = width;
            if (width >= 1.625)
            {
                ret = width - 0.625;
            }
            else if (width > 0)
            {
                ret = width / 1.625;
            }
            // Rounds to two decimals by scaling by 100, adding 0.5 with the value's sign and
            // truncating, e.g. 8.515625 → 852.06 → 852 → 8.52.
            long workWidth = (long)((((double)ret) * 100) + ((width < 0) ? -0.5 : 0.5));
            width = workWidth / (double)100;

            return width;
        }

        /// <summary>
        /// 指定列内の列幅をまとめて返す
        /// </summary>
        /// <param name="colWidth">列幅の格納配列</param>
        /// <param name="col">最大列数</param>
        public void GetColWidthEx(ref int[] colWidth, int col)
        {
            // Fills colWidth[0..col-1] with widths in 1/256 units: first the sheet default
            // everywhere, then each column definition that has a width, over its
            // internalMin..internalMax range. colWidth must already hold at least col entries,
            // because the array is written in place and never replaced.
            if (!IsValid())
                return;

            if (col == 0)
                return;

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            int i, colCount = xlsxBookInfo.xlsxSheetData.GetColCount();
            double worksheetWidth = -1;
            xlsxBookInfo.xlsxSheetData.GetColWidth(-1, ref worksheetWidth);
            // The sheet default is converted to 1/256 units, e.g. 8.43 → 2158. When there is none,
            // GetDefaultColWidth is used as is, already in those units.
            int size = (worksheetWidth >= 0) ? (int)(worksheetWidth * 256) : GetDefaultColWidth();

            //0 ～ "列数"を標準幅で埋める
            for (i = 0; i < col; i++)
                colWidth[i] = size;

            for (i = 0; i < colCount; i++)
            {
                CT_col ctCol = xlsxBookInfo.xlsxSheetData.GetCol(i);

                // Definitions without a width are skipped even when hidden; a hidden one with a
                // width gets 0, and otherwise e.g. width "10.5" gives 2688.
                if (XlsxBaseAttr.IsValid(ctCol.width))
                {
                    if (XlsxBaseAttr.IsValid(ctCol.hidden))
                        size = 0;
                    else
                        size = (int)(double.Parse(ctCol.width.value) * 256);

                    // Indexes at or beyond col are ignored, and a later definition overwrites an
                    // earlier one for the same index.
                    for (int j = ctCol.internalMin; j <= ctCol.internalMax; j++)
                    {
                        if (j < col)
                            colWidth[j] = size;
                    }
                }
            }
        }

        /// <summary>
        /// 指定行の高さを返す
        /// </summary>
        /// <param name="row">行番号</param>
        /// <returns>高さ（非表示の場合は0）</returns>
        public double GetRowHeight(int row)
        {
            // Returns the row's height as the sheet data gives it. -1 means the row has none, and
            // the sheet default (row -1) is returned instead.
            if (!IsValid())
            {
                return 0;
            }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return 0;
            }

            double height = 0;
            xlsxBookInfo.xlsxSheetData.GetRowHeight(row, ref height);
            if (height == -1)
            {
                xlsxBookInfo.xlsxSheetData.GetRowHeight(-1, ref height);
            }
            return height;
        }

        /// <summary>
        /// 指定行内の行高をまとめて返す
        /// </summary>
        /// <param name="rowHeight">行高の格納配列</param>
        /// <param name="row">最大行数</param>
        public void GetRowHeightEx(int[] rowHeight, int row)
        {
            // Fills rowHeight[0..row-1] with heights scaled by 100 and truncated: the sheet
            // default first, then rows that are hidden (0) or carry an explicit ht. rowHeight must
            // already hold at least row entries.
            if (!IsValid())
                return;

            if (row == 0)
                return;

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.ERROR_SSXLS_INVALID_SHEET);
                return;
            }

            double work = 0;
            xlsxBookInfo.xlsxSheetData.GetRowHeight(-1, ref work);
            // Scaling by 100 turns, e.g., a default height of 15 into 1500.
            int size = (int)(work * 100);  // シート最大行の高さを取得し標準高さとする

            //0 ～ "行数"を標準高さで埋める
            for (int i = 0; i < row; i++)
                rowHeight[i] = size;

            int worksheetRow = xlsxBookInfo.xlsxSheetData.GetRowCount();
            for (int y = 0; y < worksheetRow; y++)
            {
                // Each row entry carries its own index ry, which is used as the array index. Only
                // indexes below row are written, and hidden takes precedence over ht.
                CT_row ctRow = xlsxBookInfo.xlsxSheetData.GetRow(y);

                if (XlsxBaseAttr.IsValid(ctRow.hidden) || XlsxBaseAttr.IsValid(ctRow.ht))
                {
                    if (row > ctRow.ry)
                    {
                        if (XlsxBaseAttr.IsValid(ctRow.hidden))
                            rowHeight[ctRow.ry] = 0;
                        else
                            rowHeight[ctRow.ry] = (int)(double.Parse(ctRow.ht.value) * 100);
                    }
                }
            }
        }

        #endregion
    }
}
