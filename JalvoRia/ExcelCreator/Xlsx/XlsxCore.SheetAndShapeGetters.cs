/*
 * Reads page-break, print, palette, font, cell-attribute, shape, text-box and cell data-type
 * information from the workbook and current sheet in xlsxBookInfo. It turns stored XLSX values
 * into the integer codes and structs the caller expects, passing results back through ref
 * parameters or arrays the caller supplies. Every public method first checks IsValid, and most
 * methods that read the sheet also report ErrorNo.NotInit through SetError when no sheet data is
 * loaded. Several calls belong in sequence: GetBreakCount before GetVBreak and GetHBreak,
 * GetShapeCount and then repeated GetShapeType to step through drawings by index, and
 * GetTextBoxInfo before GetTextBoxData to learn the paragraph and run counts. Font, fill, border
 * and shape colors are reduced to a single int through GetColor, GetSchemeColor and
 * Tools.GetColorRGB.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using JalvoRia.Xlsx;

namespace JalvoRia.ExcelCreator.Xlsx
{
    /// <summary>
    /// Excelファイルの読み込み
    /// Excel用Core
    /// </summary>
    public partial class XlsxCore : IDisposable
    {
        /// <summary>
        /// 改ページ数の取得
        /// </summary>
        /// <param name="vCount"><see cref="XlsxSheetData.GetColBreakCount()"></see>の返却値</param>
        /// <param name="hCount"><see cref="XlsxSheetData.GetRowBreakCount()"/>の返却値</param>
        public void GetBreakCount(ref int vCount, ref int hCount)
        {
            // When the core is invalid or no sheet is loaded, the method returns without writing
            // vCount or hCount, so callers should initialise both before calling.
            if (IsValid() == false) { return; }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.NotInit);
                return;
            }

            // vCount counts column breaks and hCount counts row breaks; these are the counts meant
            // to be passed as count to GetVBreak and GetHBreak.
            vCount = xlsxBookInfo.xlsxSheetData.GetColBreaksCount();
            hCount = xlsxBookInfo.xlsxSheetData.GetRowBreaksCount();
        }

        /// <summary>
        /// 縦ページ区切りの位置 → <see cref="XlsxSheetData.GetColBreak(int, ref int)"/>
        /// </summary>
        /// <param name="vBreak">縦ページ区切りの位置</param>
        /// <param name="count">カウント</param>
        public void GetVBreak(int[] vBreak, int count)
        {
            if (IsValid() == false) { return; }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.NotInit);
                return;
            }

            // count is not checked against vBreak.Length, so it must not exceed the array size;
            // the vCount from GetBreakCount is the intended value. Each position is read into a
            // fresh local set to 0, so a slot that GetColBreak leaves unset receives 0.
            for (int i = 0; i < count; ++i)
            {
                int v = 0;
                xlsxBookInfo.xlsxSheetData.GetColBreak(i, ref v);
                vBreak[i] = v;
            }
        }

        /// <summary>
        /// 横ページ区切りの位置 → <see cref="XlsxSheetData.GetRowBreak(int, ref int)"/>
        /// </summary>
        /// <param name="hBreak">横ページ区切りの位置</param>
        /// <param name="count">カウント</param>
        public void GetHBreak(int[] hBreak, int count)
        {
            if (IsValid() == false) { return; }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.NotInit);
                return;
            }

            // Works the same way as GetVBreak but over row breaks, so count should be the hCount
            // from GetBreakCount and must fit in hBreak.
            for (int i = 0; i < count; ++i)
            {
                int v = 0;
                xlsxBookInfo.xlsxSheetData.GetRowBreak(i, ref v);
                hBreak[i] = v;
            }
        }

        /// <summary>
        /// 印刷形態取得
        /// </summary>
        /// <param name="order"><see cref="XlsxSheetData.GetPageSetup"/> の返却値</param>
        /// <param name="center"><see cref="XlsxSheetData.GetPrintOptions"/> の返却値</param>
        public void GetSheetMode(ref int order, ref int center)
        {
            if (IsValid() == false) { return; }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.NotInit);
                return;
            }

            // Only order, from the page setup, and center, from the print options, reach the
            // caller; the paper size and fit-to-page values are read into these locals and then
            // discarded.
            int paperSize = -1;
            int fitToWidth = -1;
            int fitToHeight = -1;

            xlsxBookInfo.xlsxSheetData.GetPageSetup(ref paperSize
                                                    , ref fitToHeight
                                                    , ref fitToWidth
                                                    , ref order);
            xlsxBookInfo.xlsxSheetData.GetPrintOptions(ref center);
        }

        /// <summary>
        /// パレット色を取得する
        /// </summary>
        /// <returns>取得できない場合は null</returns>
        public Color[] GetColorPalette()
        {
            if (IsValid() == false) { return null; }

            // The palette lives in the colorPalettes field and is returned directly. Clearing it
            // first means a workbook with no palette entries leaves the field null and returns
            // null, rather than a palette left over from an earlier call.
            if (colorPalettes != null)
            {
                colorPalettes = null;
            }

            int count = xlsxBookInfo.xlsxBookData.GetPaletteCount();
            if (count <= 0) { return null; }

            // As soon as the count is positive, exactly 64 colors are built from indexes 0 to 63
            // whatever the reported count is, so GetPalette must answer for every one of those
            // indexes.
            colorPalettes = new Color[64];

            for (int i = 0; i < 64; i++)
            {

                CT_rgbColor pal = xlsxBookInfo.xlsxBookData.GetPalette(i);
                // The hex value (ARGB) keeps blue in the lowest byte, then green, then red, so
                // each channel is shifted down and masked by _MAX_FORMAT before being handed to
                // Color.FromArgb with full alpha.
                int col = (int)XlsxShared.hexToUint(pal.rgb.value);
                colorPalettes[i] = Color.FromArgb(_MAX_FORMAT
                                                  , (col >> 16) & _MAX_FORMAT
                                                  , (col >> 8) & _MAX_FORMAT
                                                  , col & _MAX_FORMAT);
            }
            return colorPalettes;
        }

        /// <summary>
        /// フォント情報の取得
        /// </summary>
        /// <param name="fontNo"><see cref="ExcelCreator.CrtFont.Ctx"/>コンテキスト構造体のフォント番号FONTNOとリンク</param>
        /// <param name="fontName"><see cref="ExcelCreator.CrtFont.Ctx"/>構造体のpFONTNAMEとリンク</param>
        /// <param name="fontPoint"><see cref="ExcelCreator.CrtFont.Ctx"/>構造体のPOINTとリンク</param>
        /// <param name="fontColor"><see cref="ExcelCreator.CrtFont.Ctx"/>構造体のCOLORとリンク<para/><see cref="ExcelCreator.CrtFont.FontRegist(ref CrtFont.Ctx, CrtFont.Ctx[])"/>で指定可能な定数も指定可能だが取得は定数以外のR/G/Bで取得される</param>
        /// <param name="fontStyle"><see cref="ExcelCreator.CrtFont.Ctx"/>構造体のSTYLEとリンク<para/>定数も指定可能だが取得は定数以外のR/G/Bで取得される</param>
        ///  <para><see cref="ExcelCreator.CrtFont.FONTSTYLE"/>定数か、または、<see cref="ExcelCreator.CrtFont.BOLD"/>/ <see cref="ExcelCreator.CrtFont.ITALIC"/> / <see cref="fileType.STRIKE"/>/ <see cref="ExcelCreator.CrtFont.SUPERSCRIPT"/> / <see cref="ExcelCreator.CrtFont.SUBSCRIPT"/> /<see cref="ExcelCreator.CrtFont.UNDERLINE"/>の論理和で指定する</para>
        /// <param name="fontULine">下線</param>
        public void GetFont(int fontNo, ref string fontName, ref double fontPoint, ref int fontColor
                            , ref int fontStyle, ref int fontULine)
        {
            if (IsValid() == false) { return; }

            // An unknown font number returns with every output left as the caller passed it.
            CT_font cfont = xlsxBookInfo.xlsxBookData.GetFont(fontNo);

            if (cfont == null) { return; }
            FontKey key = cfont.fontKey;
            fontName = key.name;
            fontPoint = key.attr.sz;
            // The font color is resolved by GetColor with false as the second argument, the same
            // flag the border colors in GetAttr use.
            fontColor = (int)GetColor(key.attr.col, false);

            // fontStyle is rebuilt from zero as bit flags: 1 bold, 2 italic, 4 strike, 8 when
            // vertAlign is 2 and 16 when vertAlign is 3. A bold italic font therefore gives 1 | 2
            // = 3.
            fontStyle = 0;
            if (key.attr.b != 0) { fontStyle |= 1; }
            if (key.attr.i != 0) { fontStyle |= 2; }
            if (key.attr.strike != 0) { fontStyle |= 4; }
            if (key.attr.vertAlign == 2) { fontStyle |= 8; }
            if (key.attr.vertAlign == 3) { fontStyle |= 16; }
            // fontULine is written only when the underline value is nonzero, so a font without
            // underline leaves whatever value the caller passed in.
            if (key.attr.u != 0) { fontULine = key.attr.u; }

        }

        /// <summary>
        /// 属性数の取得
        /// </summary>
        /// <param name="attr"><see cref="ExcelCreator.CrtSheet.GetAttrCount()"/>のhAttrを指定しているのとほとんど同じ</param>
        /// <param name="format"><see cref="ExcelCreator.CrtSheet.GetAttrCount()"/>のhFormatを指定しているのとほとんど同じ</param>
        /// <param name="font"><see cref="ExcelCreator.CrtSheet.GetAttrCount()"/>のhFontを指定しているのとほとんど同じ</param>
        public void GetAttrCount(ref int attr, ref int format, ref int font)
        {
            if (IsValid() == false) { return; }

            // Each of the three counts is clamped to 0, so a negative result from the book data
            // never reaches the caller.
            attr = xlsxBookInfo.xlsxBookData.GetXfCount();
            if (attr < 0) { attr = 0; }

            format = xlsxBookInfo.xlsxBookData.GetNumFmtCount();
            if (format < 0) { format = 0; }

            font = xlsxBookInfo.xlsxBookData.GetFontCount();
            if (font < 0) { font = 0; }
        }


        /// <summary>
        /// データを詰める構造体 -> <see cref="ExcelCreator.CrtCore.Attr"/> → <see cref="ExcelCreator.CrtSheet.GetAttr"/>
        /// </summary>
        /// <param name="xfno">属性番号 → <see cref="ExcelCreator.CrtSheet.GetAttr(int, ref CrtSheet.Info)"/></param>
        /// <param name="attr">属性情報 → <see cref="ExcelCreator.CrtSheet.GetAttr(int, ref CrtSheet.Info)"/></param>
        public void GetAttr(int xfno, ref CellAttrInfo attr)
        {
            if (IsValid() == false) { return; }

            CT_xf attrData = xlsxBookInfo.xlsxBookData.GetXf(xfno);
            // An unknown attribute number returns and leaves attr as passed in.
            if (attrData == null) { return; }

            // Stored alignment values are shifted down by one. A horizontal value of 3 becomes
            // alcH 2, while both 0 and 1 give 0. textRotation is copied as alcO97, and alcO is 1
            // only for a rotation of exactly 255.
            XFKey attrKey = attrData.xfKey;

            //alcH
            attr.alcH = (attrKey.alignmentKey.horizontal != 0)
                ? (short)(attrKey.alignmentKey.horizontal - 1)
                : (short)attrKey.alignmentKey.horizontal;

            //alcK
            attr.alcK = (short)attrKey.alignmentKey.wrapText;

            //alcO
            attr.alcO = (attrKey.alignmentKey.textRotation == 255) ? (short)1 : (short)0;

            //alcO97
            attr.alcO97 = (short)attrKey.alignmentKey.textRotation;

            //alcV
            if (attrKey.alignmentKey.vertical == 0)
            {
                // When no vertical alignment is stored, bit 0 of ApplyFlags chooses between 2 (bit
                // set) and 1 (bit clear). A stored value is reported one lower, so 3 becomes 2.
                attr.alcV = ((attrKey.ApplyFlags & 1) != 0)
                    ? (short)2 
                    : (short)1;
            }
            else
            {
                attr.alcV = (short)(attrKey.alignmentKey.vertical - 1);
            }

            //mergeCell
            attr.mergeCell = (short)attrKey.alignmentKey.mergeCell;

            //formatNo
            attr.formatNo = (short)attrKey.numFmtId;

            //fontNo
            attr.fontNo = (short)attrKey.fontId;

            // The fill and border records are looked up through the ids held in the xf. pattern is
            // patternType minus one, and a pattern of 1 changes which color gets GetColor's true
            // flag and then swaps the two colors.
            FillKey fillKey = xlsxBookInfo.xlsxBookData.GetFill(attrKey.fillId).fillKey;

            // pattern
            attr.pattern = (short)(fillKey.attr.patternType - 1);

            //attr.backPal
            attr.backPal = (int)GetColor(fillKey.attr.bgcol, attr.pattern == 1 ? false : true);

            //attr.forePal
            attr.forePal = (int)GetColor(fillKey.attr.fgcol, attr.pattern == 1 ? true : false);

            // Trace for pattern 1: backPal is computed from bgcol with false and forePal from
            // fgcol with true, then the swap leaves backPal holding the fgcol color and forePal
            // the bgcol color. For any other pattern the flags are reversed and no swap happens.
            if (attr.pattern == 1)
            {
                int tmp = attr.backPal;
                attr.backPal = attr.forePal;
                attr.forePal = tmp;
            }

            //fit
            attr.fit = (short)attrKey.alignmentKey.shrinkToFit;

            //protection
            if (attrData.protection != null)
            {
                // hidden and locked are parsed only when present. A value that is not a valid
                // short makes TryParse store 0, and without a protection element both fields keep
                // the caller's values.
                if (XlsxBaseAttr.IsValid(attrData.protection.hidden))
                {
                    short.TryParse(attrData.protection.hidden.value, out attr.hidden);
                }

                if (XlsxBaseAttr.IsValid(attrData.protection.locked))
                {
                    short.TryParse(attrData.protection.locked.value, out attr.locked);
                }
            }

            //indent
            attr.indent = (short)attrKey.alignmentKey.indent;

            //borders
            BorderKey borderKey = xlsxBookInfo.xlsxBookData.GetBorder(attrKey.borderId).borderKey;

            /*********/
            /* 罫線  */
            /*********/
            //左端線パターン
            attr.leftPal = (int)GetColor(borderKey.pos[0].col
                                         , false);
            // Border slots are read by fixed index: 0 left, 2 top, 1 right, 3 bottom and 4
            // diagonal. Each style number is reported one lower, so a stored 1 becomes 0.
            attr.left = (short)(borderKey.pos[0].styleNo - 1);
            //上端線パターン
            attr.topPal = (int)GetColor(borderKey.pos[2].col
                                        , false);
            attr.top = (short)(borderKey.pos[2].styleNo - 1);
            //右端線パターン
            attr.rightPal = (int)GetColor(borderKey.pos[1].col
                                          , false);
            attr.right = (short)(borderKey.pos[1].styleNo - 1);
            //下端線パターン
            attr.bottomPal = (int)GetColor(borderKey.pos[3].col
                                           , false);
            attr.bottom = (short)(borderKey.pos[3].styleNo - 1);
            //斜線パターン
            attr.diagPal = (int)GetColor(borderKey.pos[4].col
                                         , false);
            attr.diag = (short)(borderKey.pos[4].styleNo - 1);
            //斜線
            attr.isDiag = (short)borderKey.diagonal;
        }

        /// <summary>
        /// シェイプ数とポジションの取得
        /// </summary>
        /// <param name="count"> <see cref="ExcelCreator.CrtSheet.GetShapeCount"/>の返却値</param>
        /// <param name="pos"> <see cref="ExcelCreator.CrtSheet.GetShapeCount"/>の返却値</param>
        public void GetShapeCount(ref int count, ref int pos)
        {
            if (IsValid() == false) { return; }

            if (this.xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.NotInit);
                return;
            }

            // count is the number of drawing entries on the current sheet. pos is reset to 0, the
            // first index when stepping through drawings with GetShapeType.
            count = this.xlsxBookInfo.xlsxSheetData.GetDrawCount();
            pos = 0;
        }

        /// <summary>
        /// シェイプタイプの取得
        /// </summary>
        /// <param name="shapeType"> <see cref="ExcelCreator.CrtSheet.GetShapeType"/>の返却値 </param>
        /// <param name="pos">位置（呼び出すごとに加算される）</param>
        public void GetShapeType(ref int shapeType, ref int pos)
        {
            // Unlike the other shape getters, a missing sheet does not raise NotInit here. The
            // null-conditional lookup simply yields shapeType 0.
            if (IsValid() == false) { return; }

            // The type of the shape at pos, as GetShapeData reports it (0 when there is none). pos
            // is advanced by one on each call so the caller can walk the shapes in turn.
            XlsxDrawValue drv = xlsxBookInfo.xlsxSheetData?.GetDrawValue(pos);
            shapeType = drv == null ? 0 : drv.ShapeType;
            pos = ++pos;
        }

        /// <summary>
        /// シェイプ情報の取得
        /// </summary>
        /// <param name="pos"> </param>
        /// <param name="shapeData"> <paramref name="pos"/>の引数と <paramref name="shapeData"/> でテキストボックス(TXSHAPE) 構造体を使用</param>
        /// <param name="shapePosition">シェイプの位置</param> 
        public void GetShapeData(int pos, ref ShapeData shapeData, ref ShapePosition shapePosition)
        {
            if (IsValid() == false) { return; }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.NotInit);
                return;
            }

            XlsxDrawValue drv = xlsxBookInfo.xlsxSheetData.GetDrawValue(pos);
            // A pos with no drawing returns and leaves both shapeData and shapePosition untouched.
            if (drv == null) { return; }

            /*******************/
            /* 黄色ポイントの算出   */
            /*******************/
            shapeData.shapeType = drv.ShapeType;
            // Both adjustment points start at 0 and then receive defaults by shape type. Any "val"
            // guide in the shape's avLst replaces these defaults further down.
            shapeData.yellowPoint1 = shapeData.yellowPoint2 = 0;

            // Shape types that are not listed keep 0 for both points; only types 92 and 93 get a
            // default second point.
            switch (shapeData.shapeType)
            {
            case 3:
                shapeData.yellowPoint1 = 10800;
            break;

            case 7:
            case 8:
            case 11:
            case 73:
            case 74:
            case 131:
                shapeData.yellowPoint1 = 5400;
            break;

            case 13:
                shapeData.yellowPoint1 = 6326;
            break;

            case 26:
            case 34:
            case 94:
                shapeData.yellowPoint1 = 3600;
            break;

            case 82:
                shapeData.yellowPoint1 = 18900;
            break;

            case 83:
                shapeData.yellowPoint1 = 2700;
            break;

            case 90:
            case 91:
            case 95:
                shapeData.yellowPoint1 = 1800;
            break;

            case 92:
            case 93:
                shapeData.yellowPoint1 = 1800;
                shapeData.yellowPoint2 = 10800;
            break;

            default:
            break;
            }

            /*********************/
            /*	 黄色ポイントの算出	  */
            /*********************/
            if (drv.avLst.gd.Count > 1)
            {
                // The second guide feeds yellowPoint2 and is handled before the first. A formula
                // starting with "val" in any case has its number read from the fifth character on
                // and scaled by 216/1000 in integer arithmetic. For example "val 50000" gives
                // 50000*216/1000 = 10800, and a number that fails to parse gives 0.
                var avLst_gd = drv.avLst.gd[1];
                if (avLst_gd != null && string.Compare(avLst_gd.fmla, 0, "val", 0, 3, true) == 0)
                {
                    int buf = 0;
                    int.TryParse(avLst_gd.fmla.Substring(4), out buf);
                    shapeData.yellowPoint2 = buf * 216 / 1000;
                }
            }

            if (drv.avLst.gd.Count > 0)
            {
                // The first guide overrides yellowPoint1 in the same way, so "val 25000" gives
                // 25000*216/1000 = 5400, matching the default for types 7, 8 and the rest of that
                // group.
                var avLst_gd = drv.avLst.gd[0];
                if (avLst_gd != null && string.Compare(avLst_gd.fmla, 0, "val", 0, 3, true) == 0)
                {
                    int buf = 0;
                    int.TryParse(avLst_gd.fmla.Substring(4), out buf);
                    shapeData.yellowPoint1 = buf * 216 / 1000;
                }
            }

            // The line color is chosen in priority order. No line gives -1. Otherwise a theme
            // scheme color is used with its lumMod, lumOff and shade modifiers, then an explicit
            // hex RGB value, and last the theme color named by the shape style's lnRef with zero
            // modifiers.
            if (drv.ln.isNoFill)
            {
                shapeData.lineColor = -1;
            }
            else if (drv.ln.solidFill.schemeClr_val != 0)
            {
                shapeData.lineColor = (int)GetSchemeColor(Tools.GetColorRGB(GetThemeSchemeColorFromIndex(drv.ln.solidFill.schemeClr_val)),
                                                          drv.ln.solidFill.schemeClr_lumMod_val, drv.ln.solidFill.schemeClr_lumOff_val, drv.ln.solidFill.schemeClr_shade_val);
            }
            else if (drv.ln.solidFill.srgbClr_val != null && drv.ln.solidFill.srgbClr_val.Length != 0)
            {
                shapeData.lineColor = Tools.GetColorRGB((int)XlsxShared.hexToUint(drv.ln.solidFill.srgbClr_val));
            }
            else
            {
                shapeData.lineColor = (int)GetSchemeColor(Tools.GetColorRGB(GetThemeSchemeColorFromIndex(drv.style.lnRef.schemeClr_val)), 0, 0);
            }

            // A missing dash preset gives 0. A compound value of -1 gives 0, and any other
            // compound value is reported one lower. A width of 0 is replaced by 9525, the same
            // divisor used below to scale anchor offsets.
            shapeData.lineDash = (drv.ln.prstDash != null)
                ? ST_PresetLineDashValues.GetIndex(drv.ln.prstDash)
                : 0;

            shapeData.lineStyle = (drv.ln.cmpd == -1)
                ? 0
                : (drv.ln.cmpd - 1);

            shapeData.lineWidth = (drv.ln.w == 0)
                ? 9525
                : drv.ln.w;

            // Rotation is stored in DrawingML's 60000ths of a degree and integer-divided, so
            // 5400000 gives 90 and 2700001 gives 45.
            shapeData.angle = (drv.xfrm_rot != 0)
                ? (drv.xfrm_rot / 60000)
                : 0;

            shapeData.flipH = drv.isFlipH ? true : false;
            shapeData.flipV = drv.isFlipV ? true : false;

            shapeData.drawType = (int)drv.DrawType;

            // Each arrow end packs two lookups into one code. At the start end, the width index is
            // added to three times the length index, so a width index of 1 and a length index of 2
            // give 1 + 2*3 = 7.
            shapeData.arrowStyleS = (drv.ln.headEnd_type != null)
                ? ST_LineEndTypes.GetIndex(drv.ln.headEnd_type)
                : 0;

            shapeData.arrowSizeS = (drv.ln.headEnd_w != null)
                ? ST_LineEndSizes.GetIndex(drv.ln.headEnd_w)
                : 0;

            shapeData.arrowSizeS += (drv.ln.headEnd_len != null)
                ? ST_LineEndSizes.GetIndex(drv.ln.headEnd_len) * 3
                : 0;

            shapeData.arrowStyleE = (drv.ln.tailEnd_type != null)
                ? ST_LineEndTypes.GetIndex(drv.ln.tailEnd_type)
                : 0;

            // The tail end uses the opposite weighting, three times the width index plus the
            // length index, so the same indexes give 1*3 + 2 = 5.
            shapeData.arrowSizeE = (drv.ln.tailEnd_w != null)
                ? ST_LineEndSizes.GetIndex(drv.ln.tailEnd_w) * 3
                : 0;

            shapeData.arrowSizeE += (drv.ln.tailEnd_len != null)
                ? ST_LineEndSizes.GetIndex(drv.ln.tailEnd_len)
                : 0;

            shapeData.isNoFill = drv.isNoFill ? true : false;
            // isHalfCls becomes true when either the scheme-color alpha or the RGB alpha is
            // nonzero; the second assignment can only switch it on.
            shapeData.isHalfCls = (drv.solidFill.schemeClr_alpha_val == 0)
                ? false
                : true;
            shapeData.isHalfCls = (drv.solidFill.srgbClr_alpha_val == 0)
                ? shapeData.isHalfCls
                : true;


            // The fill color follows the same order as the line color but has no no-fill step,
            // since isNoFill carries that case; the final fallback uses the style's fillRef.
            if (drv.solidFill.schemeClr_val != 0)
            {
                shapeData.fillColor = (int)GetSchemeColor(Tools.GetColorRGB(GetThemeSchemeColorFromIndex(drv.solidFill.schemeClr_val)),
                                                          drv.solidFill.schemeClr_lumMod_val, drv.solidFill.schemeClr_lumOff_val, drv.solidFill.schemeClr_shade_val);
            }
            else if (drv.solidFill.srgbClr_val != null && drv.solidFill.srgbClr_val.Length != 0)
            {
                shapeData.fillColor = Tools.GetColorRGB((int)XlsxShared.hexToUint(drv.solidFill.srgbClr_val));
            }
            else
            {
                shapeData.fillColor = (int)GetSchemeColor(Tools.GetColorRGB(GetThemeSchemeColorFromIndex(drv.style.fillRef.schemeClr_val)), 0, 0);
            }

            shapeData.isImage = false;
            // Picture bytes are copied into a new array of dwSize bytes and decoded with
            // System.Drawing.Bitmap. The MemoryStream is not disposed here, and a GDI+ Bitmap
            // needs its source stream open for as long as the image is used.
            if (drv.DrawType == XlsxDrawType.Picture)
            {
                shapeData.isImage = true;
                var bytes = new byte[drv.dwSize];
                drv.pEntry.CopyTo(bytes, 0);
                MemoryStream ms = new MemoryStream(bytes);
                shapeData.image = new Bitmap(ms);
            }

            shapeData.isTextBox = drv.isTextBox ? true : false;
            // A text box whose first paragraph has no runs is reported as not a text box, so
            // callers that rely on isTextBox skip its text.
            if (shapeData.isTextBox && drv.txBody.ps.Count > 0)
            {
                XlsxDrawTxBody_p xlsxDrawTxBody_p = drv.txBody.ps[0];
                if (xlsxDrawTxBody_p.rs.Count == 0)
                {
                    shapeData.isTextBox = false;
                }
            }

            // Text margins default to 25 left and right and 13 top and bottom. Each nonzero inset
            // is integer-divided by 3600, so an inset of 91440 gives 25 and 45720 gives 12.
            shapeData.textMargin.X = 25;
            shapeData.textMargin.Width = 25;
            shapeData.textMargin.Y = 13;
            shapeData.textMargin.Height = 13;

            if (drv.txBody.lIns != 0) { shapeData.textMargin.X = drv.txBody.lIns / 3600; }
            if (drv.txBody.tIns != 0) { shapeData.textMargin.Y = drv.txBody.tIns / 3600; }
            if (drv.txBody.rIns != 0) { shapeData.textMargin.Width = drv.txBody.rIns / 3600; }
            if (drv.txBody.bIns != 0) { shapeData.textMargin.Height = drv.txBody.bIns / 3600; }

            // Anchor offsets are integer-divided by 9525 and cast to ushort, so a from.colOff of
            // 19050 gives sxh 2.
            shapePosition.sx = (ushort)drv.from.col;
            shapePosition.sxh = (ushort)(drv.from.colOff / 9525);
            shapePosition.sy = (ushort)drv.from.row;
            shapePosition.syv = (ushort)(drv.from.rowOff / 9525);

            // When the end anchor is absent (-1), the end cell falls back to the start cell, and
            // the end offset becomes the start offset plus the extent. For example sxh 2 with an
            // ext_cx of 952500 gives exh 2 + 100 = 102.
            shapePosition.ex = drv.to.col == -1 ? (ushort)drv.from.col : (ushort)drv.to.col;
            shapePosition.exh = drv.to.colOff == -1 ? (ushort)(shapePosition.sxh + drv.ext_cx / 9525) : (ushort)(drv.to.colOff / 9525);
            shapePosition.ey = drv.to.row == -1 ? (ushort)drv.from.row : (ushort)drv.to.row;
            shapePosition.eyv = drv.to.rowOff == -1 ? (ushort)(shapePosition.syv + drv.ext_cy / 9525) : (ushort)(drv.to.rowOff / 9525);

            //詳細設定へ 移行
            shapePosition.sxt = Tools.MakeLong(shapePosition.sx, shapePosition.sxh);
            // Tools.MakeLong packs each cell index and its offset into one value, for the start
            // and end on both axes.
            shapePosition.syt = Tools.MakeLong(shapePosition.sy, shapePosition.syv);
            shapePosition.ext = Tools.MakeLong(shapePosition.ex, shapePosition.exh);
            shapePosition.eyt = Tools.MakeLong(shapePosition.ey, shapePosition.eyv);
        }

        /// <summary>
        /// GetTextBoxInfo
        /// </summary>
        /// <param name="pos"></param>
        /// <param name="textBoxInfo"></param>
        /// <returns></returns>
        public bool GetTextBoxInfo(int pos, ref TextBoxInfo textBoxInfo)
        {
            // Returns false when the core is invalid, no sheet is loaded, or the drawing is not a
            // text box. A pos with no drawing returns true and leaves textBoxInfo untouched.
            if (IsValid() == false) { return false; }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.NotInit);
                return false;
            }

            XlsxDrawValue drv = xlsxBookInfo.xlsxSheetData.GetDrawValue(pos);
            if (drv == null) { return true; }
            if (drv.isTextBox == false) { return false; }
            // alcV and rot start as the raw anchor and vert values and are remapped by the switch
            // below. row is the paragraph count and col[i] is the run count of paragraph i; these
            // limit the row and col that GetTextBoxData accepts.
            textBoxInfo.alcV = (short)drv.txBody.anchor;
            textBoxInfo.rot = (short)drv.txBody.vert;
            textBoxInfo.row = drv.txBody.ps.Count;
            textBoxInfo.col = new int[textBoxInfo.row];

            for (int i = 0; i < textBoxInfo.row; i++)
            {
                XlsxDrawTxBody_p text = drv.txBody.ps[i];
                // Horizontal alignment is taken only from the first paragraph, and a negative
                // index returned by GetIndex is clamped to 0.
                if (i == 0)
                {
                    textBoxInfo.alcH = (short)ST_TextAlignType.GetIndex(text.pPr_algn);
                }
                if (textBoxInfo.alcH < 0) { textBoxInfo.alcH = 0; }
                textBoxInfo.col[i] = text.rs.Count;
            }

            // For vert values 1, 7, 4 and 5, the anchor and alignment pair is rewritten into
            // different alcV and alcH codes; any other vert keeps the values read above. Example:
            // vert 4 with alcH 5 and alcV 2 gives alcV 1 and alcH 1.
            switch (textBoxInfo.rot)
            {
            case 1:
            case 7:
                switch (textBoxInfo.alcH)
                {
                // For vert 1 or 7 with alcH 1, an alcV of 2 or anything outside 1 and 3 is left as
                // it is.
                case 1:
                    switch (textBoxInfo.alcV)
                    {
                    case 1:
                        textBoxInfo.alcV = 2;
                        textBoxInfo.alcH = 6;
                        break;
                    case 3:
                        textBoxInfo.alcV = 2;
                        textBoxInfo.alcH = 5;
                        break;
                    }
                    break;
                case 5:
                    switch (textBoxInfo.alcV)
                    {
                    case 1:
                        textBoxInfo.alcH = 6;
                        break;
                    case 2:
                        textBoxInfo.alcV = 1;
                        textBoxInfo.alcH = 1;
                        break;
                    case 3:
                        textBoxInfo.alcV = 1;
                        break;
                    }
                    break;
                case 6:
                    switch (textBoxInfo.alcV)
                    {
                    case 1:
                        textBoxInfo.alcV = 3;
                        break;
                    case 2:
                        textBoxInfo.alcV = 3;
                        textBoxInfo.alcH = 1;
                        break;
                    case 3:
                        textBoxInfo.alcV = 3;
                        textBoxInfo.alcH = 5;
                        break;
                    }
                    break;
                // For vert 1 or 7 with an alcH other than 1, 5 or 6, anchorCtr sets alcV to 1
                // (when 0) or 2, and alcV 1, 2 and 3 map alcH to 6, 1 and 5. Any other alcV passes
                // through unchanged.
                default:
                    switch (textBoxInfo.alcV)
                    {
                    case 1:
                        textBoxInfo.alcV = (drv.txBody.anchorCtr == 0) ? (short)1 : (short)2;
                        textBoxInfo.alcH = 6;
                        break;
                    case 2:
                        textBoxInfo.alcV = (drv.txBody.anchorCtr == 0) ? (short)1 : (short)2;
                        textBoxInfo.alcH = 1;
                        break;
                    case 3:
                        textBoxInfo.alcV = (drv.txBody.anchorCtr == 0) ? (short)1 : (short)2;
                        textBoxInfo.alcH = 5;
                        break;
                    }
                    break;
                }
                break;
            // For vert 4, alcH 1, 5 and 6 set alcV to 2, 1 and 3, and alcV 1, 2 and anything else
            // set alcH to 6, 1 and 5. alcH values outside 1, 5 and 6 pass through unchanged.
            case 4:
                switch (textBoxInfo.alcH)
                {
                case 1:
                    switch (textBoxInfo.alcV)
                    {
                    case 1:
                        textBoxInfo.alcV = 2;
                        textBoxInfo.alcH = 6;
                        break;
                    case 2:
                        textBoxInfo.alcV = 2;
                        textBoxInfo.alcH = 1;
                        break;
                    default:
                        textBoxInfo.alcV = 2;
                        textBoxInfo.alcH = 5;
                        break;
                    }
                    break;
                case 5:
                    switch (textBoxInfo.alcV)
                    {
                    case 1:
                        textBoxInfo.alcV = 1;
                        textBoxInfo.alcH = 6;
                        break;
                    case 2:
                        textBoxInfo.alcV = 1;
                        textBoxInfo.alcH = 1;
                        break;
                    default:
                        textBoxInfo.alcV = 1;
                        textBoxInfo.alcH = 5;
                        break;
                    }
                    break;
                case 6:
                    switch (textBoxInfo.alcV)
                    {
                    case 1:
                        textBoxInfo.alcV = 3;
                        textBoxInfo.alcH = 6;
                        break;
                    case 2:
                        textBoxInfo.alcV = 3;
                        textBoxInfo.alcH = 1;
                        break;
                    default:
                        textBoxInfo.alcV = 3;
                        textBoxInfo.alcH = 5;
                        break;
                    }
                    break;
                }
                break;
            // vert 5 mirrors vert 4 but maps alcH 5 to alcV 3 and alcH 6 to alcV 1, and sets alcH
            // to 5 for alcV 1 and to 6 for the default case.
            case 5:
                switch (textBoxInfo.alcH)
                {
                case 1:
                    switch (textBoxInfo.alcV)
                    {
                    case 1:
                        textBoxInfo.alcV = 2;
                        textBoxInfo.alcH = 5;
                        break;
                    case 2:
                        textBoxInfo.alcV = 2;
                        textBoxInfo.alcH = 1;
                        break;
                    default:
                        textBoxInfo.alcV = 2;
                        textBoxInfo.alcH = 6;
                        break;
                    }
                    break;
                case 5:
                    switch (textBoxInfo.alcV)
                    {
                    case 1:
                        textBoxInfo.alcV = 3;
                        textBoxInfo.alcH = 5;
                        break;
                    case 2:
                        textBoxInfo.alcV = 3;
                        textBoxInfo.alcH = 1;
                        break;
                    default:
                        textBoxInfo.alcV = 3;
                        textBoxInfo.alcH = 6;
                        break;
                    }
                    break;
                case 6:
                    switch (textBoxInfo.alcV)
                    {
                    case 1:
                        textBoxInfo.alcV = 1;
                        textBoxInfo.alcH = 5;
                        break;
                    case 2:
                        textBoxInfo.alcV = 1;
                        textBoxInfo.alcH = 1;
                        break;
                    default:
                        textBoxInfo.alcV = 1;
                        textBoxInfo.alcH = 6;
                        break;
                    }
                    break;
                }
                break;
            }

            return true;
        }

        /// <summary>
        /// GetTextBoxData
        /// </summary>
        /// <param name="pos"></param>
        /// <param name="row">行</param>
        /// <param name="col">列</param>
        /// <param name="textBoxData"></param>
        public void GetTextBoxData(int pos, int row, int col, ref TextBoxData textBoxData)
        {
            if (IsValid() == false) { return; }

            if (xlsxBookInfo.xlsxSheetData == null)
            {
                SetError(ErrorNo.NotInit);
                return;
            }

            XlsxDrawValue drv = xlsxBookInfo.xlsxSheetData.GetDrawValue(pos);
            // A pos with no drawing returns and leaves textBoxData untouched.
            if (drv == null) { return; }

            // row and col index the paragraph and run lists without a bounds check. They must lie
            // within the paragraph count and that paragraph's run count as reported by
            // GetTextBoxInfo, or the list indexer throws.
            XlsxDrawTxBody_p text_p = drv.txBody.ps[row];
            XlsxDrawTxBody_r text_r = text_p.rs[col];
            textBoxData.text = text_r.t;

            // When the run text is one of XlsxVarName's keywords, it is replaced by the first run
            // of the first paragraph in the raw txBody_DontTouch tree, whatever row and col were
            // requested. If that run or its text is missing, the parsed text stays.
            if (XlsxVarName.IsKeyWord(text_r.t))
            {
                CT_txBody txBody = drv.txBody_DontTouch;
                CT_p p = (CT_p)txBody.GetFirstChild();
                if (p != null)
                {
                    CT_r r = (CT_r)p.GetFirstChild();

                    if (r != null && r.t != null)
                    {
                        textBoxData.text = r.t.nodeValue;
                    }
                }
            }

            // An empty or missing typeface falls back to CT_QVShape.TEXTDEFNAME. sz is read in
            // hundredths of a point, so 1100 gives 11.0, and a size of 0 leaves fontPoint as
            // passed in.
            textBoxData.fontName = !string.IsNullOrEmpty(text_r.latin.typeface)
                ? text_r.latin.typeface
                : CT_QVShape.TEXTDEFNAME;
            if (text_r.sz != 0) { textBoxData.fontPoint = (double)(text_r.sz / 100d); }

            // Bold (1) and italic (2) are OR-ed into the fontStyle the caller passed in rather
            // than into a cleared value, so a zeroed struct should be supplied. Underline is
            // mapped through ST_CompoundLine.GetIndex only when present.
            if (text_r.b != 0) { textBoxData.fontStyle |= 1; }
            if (text_r.i != 0) { textBoxData.fontStyle |= 2; }
            if (text_r.u != null) { textBoxData.fontULine = ST_CompoundLine.GetIndex(text_r.u); }

            // The font color follows the same scheme-then-hex order as the shape colors, but falls
            // back to black instead of a style color.
            if (text_r.rPr_solidFill.schemeClr_val != 0)
            {
                textBoxData.fontColor = (int)GetSchemeColor(Tools.GetColorRGB(GetThemeSchemeColorFromIndex(text_r.rPr_solidFill.schemeClr_val)),
                                                            text_r.rPr_solidFill.schemeClr_lumMod_val, text_r.rPr_solidFill.schemeClr_lumOff_val, text_r.rPr_solidFill.schemeClr_shade_val);
            }
            else if (string.IsNullOrEmpty(text_r.rPr_solidFill.srgbClr_val) == false)
            {
                textBoxData.fontColor = Tools.GetColorRGB((int)XlsxShared.hexToUint(text_r.rPr_solidFill.srgbClr_val));
            }
            else
            {
                textBoxData.fontColor = (int)Tools.RGB(0, 0, 0);
            }
        }

        /// <summary>
        /// 入力データ型の取得
        /// </summary>
        /// <param name="x">Ｘ位置</param>
        /// <param name="y">Ｙ位置</param>
        /// <returns>なし,文字列,数値列,日時系の数値列</returns>
        public int GetDataType(int x, int y)
        {
            // Returns 0 for no cell, for inline strings and for any other non-numeric type, 1 for
            // errors and integer values, 2 for doubles, and 3 when a numeric cell's format looks
            // like a date or time.
            if (IsValid() == false) { return 0; }

            int back = 0;
            // x and y go straight to SelectCell, and a missing cell gives 0.
            CT_c cell = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(x, y);
            if (cell == null) { return back; }

            XlsxCellValue cellValue = new XlsxCellValue();

            cell.GetCellValue(ref cellValue);

            switch (cellValue.valueType)
            {
                case XlsxCellValueType.Error:
                case XlsxCellValueType.Long:
                case XlsxCellValueType.Int64:
                case XlsxCellValueType.Double:
                    {
                        // The numeric result depends only on the value type: Double gives 2, while
                        // Error, Long and Int64 give 1. The number format can then raise it to 3.
                        back = (cellValue.valueType == XlsxCellValueType.Double)
                           ? 2
                           : 1;

                        CT_xf xf = xlsxBookInfo.xlsxBookData.GetXf(cellValue.xfno);

                        // Without an xf record, the 1 or 2 chosen above is returned as is.
                        if (xf == null) { return back; }

                        XFKey key = xf.xfKey;

                        CT_numFmt numFormat = xlsxBookInfo.xlsxBookData.GetNumFmtId(key.numFmtId);

                        string code = "";

                        // A custom format registered for the id takes precedence; otherwise ids 1
                        // to _MAX_BUILTINFMT use the built-in format code. Id 0 and unregistered
                        // ids above the built-in range leave the code empty, so the numeric result
                        // stands.
                        if (numFormat == null && key.numFmtId > 0 && key.numFmtId <= _MAX_BUILTINFMT)
                        {
                            code = CT_numFmt.GetBuiltinNumFmt(key.numFmtId);
                        }
                        else if (numFormat != null)
                        {
                            code = numFormat.numFmtKey.formatCode;
                        }

                        if (code != null)
                        {
                            // The format code is scanned case-insensitively. Anything inside
                            // square brackets is skipped, so "[Red]0.00" stays numeric. The first
                            // Y, G, M, D, H or S outside brackets marks a date or time format and
                            // ends the scan, as in "yyyy/m/d" or "[h]:mm".
                            for (int i = 0; i < code.Length; ++i)
                            {
                                char c = code[i];

                                if (char.IsLower(c))
                                {
                                    c = char.ToUpper(c);
                                }

                                if (c == '[')
                                {
                                    // j counts the brackets still open, so a nested "[[a]b]" is
                                    // skipped as a whole. The inner loop advances i to the closing
                                    // bracket, and the outer ++i then steps past it.
                                    for (int j = 1; j != 0; )
                                    {
                                        c = code[++i];

                                        if (c == '[')
                                        {
                                            ++j;
                                        }

                                        if (c == ']')
                                        {
                                            --j;
                                        }
                                    }
                                }
                                else if (c == 'Y'
                                         || c == 'G'
                                         || c == 'M'
                                         || c == 'D'
                                         || c == 'H'
                                         || c == 'S')
                                {
                                    back = 3;
                                    break;
                                }
                            }
                        }
                    }
                    break;

                case XlsxCellValueType.InlineStr:
                // Inline strings and every other value type not listed above report 0.
                default:
                    back = 0;
                    break;
            }
            return back;
        }
    }
}
