using System;
using System.Collections.Generic;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// Kind of a drawing object, taken from the element under its anchor.
    /// </summary>
    internal enum XlsxDrawType
    {
        None = 0,
        Picture = 1,
        Shape = 2,
        Connect = 3,
        Group = 4,
        GraphicFrame = 5,
    }

    /// <summary>
    /// Default text values of a shape.
    /// </summary>
    internal class CT_QVShape
    {
        /// <summary>
        /// Font reported for a text run that names none.
        /// </summary>
        internal const string TEXTDEFNAME = "ＭＳ Ｐゴシック";
    }

    /// <summary>
    /// A cell anchor as read from xdr:from or xdr:to: column, row and the offsets (EMU) into them.
    /// </summary>
    internal class XlsxDrawRect
    {
        internal int col;
        internal int colOff;
        internal int row;
        internal int rowOff;
    }

    /// <summary>
    /// Start or end anchor of a drawing value. -1 in a field means not given (a one-cell or
    /// absolute anchor has no end cell).
    /// </summary>
    internal class XlsxDrawPos
    {
        internal int col = -1;
        internal int colOff = -1;
        internal int row = -1;
        internal int rowOff = -1;
    }

    /// <summary>
    /// A colour fill: literal colour (hex text) or theme colour index (ST_SchemeColorVal) with its
    /// luminance and shade modifiers (in 1/1000 percent, 0 = not given) and alpha.
    /// </summary>
    internal class XlsxDrawSolidFill
    {
        internal string srgbClr_val;
        internal int srgbClr_alpha_val;
        internal int schemeClr_val;
        internal int schemeClr_lumMod_val;
        internal int schemeClr_lumOff_val;
        internal int schemeClr_shade_val;
        internal int schemeClr_alpha_val;
    }

    /// <summary>
    /// Outline of a shape (a:ln). w is in EMU (0 = not given), cmpd is the ST_CompoundLine index
    /// (-1 = not given); the dash and arrow values are schema names.
    /// </summary>
    internal class XlsxDrawLn
    {
        internal int w;
        internal int cmpd = -1;
        internal bool isNoFill;
        internal string prstDash;
        internal string headEnd_type;
        internal string headEnd_w;
        internal string headEnd_len;
        internal string tailEnd_type;
        internal string tailEnd_w;
        internal string tailEnd_len;
        internal XlsxDrawSolidFill solidFill = new XlsxDrawSolidFill();
    }

    /// <summary>
    /// Theme reference of a shape style (a:lnRef, a:fillRef): its scheme colour index.
    /// </summary>
    internal class XlsxDrawStyleRef
    {
        internal int schemeClr_val;
    }

    /// <summary>
    /// Shape style (xdr:style).
    /// </summary>
    internal class XlsxDrawStyle
    {
        internal XlsxDrawStyleRef lnRef = new XlsxDrawStyleRef();
        internal XlsxDrawStyleRef fillRef = new XlsxDrawStyleRef();
    }

    /// <summary>
    /// One adjustment guide (a:gd) of a preset geometry.
    /// </summary>
    internal class XlsxDrawGd
    {
        internal string fmla;
    }

    /// <summary>
    /// Adjustment list (a:avLst) of a preset geometry.
    /// </summary>
    internal class XlsxDrawAvLst
    {
        internal List<XlsxDrawGd> gd = new List<XlsxDrawGd>();
    }

    /// <summary>
    /// Font of a text run (a:latin or a:ea).
    /// </summary>
    internal class XlsxDrawFont
    {
        internal string typeface;
        internal int pitchFamily;
        internal int charset;
    }

    /// <summary>
    /// One text run (a:r): text, size in 1/100 pt (0 = not given), bold/italic flags, underline
    /// name, colour and fonts.
    /// </summary>
    internal class XlsxDrawTxBody_r
    {
        internal string t;
        internal int sz;
        internal int b;
        internal int i;
        internal string u;
        internal XlsxDrawSolidFill rPr_solidFill = new XlsxDrawSolidFill();
        internal XlsxDrawFont latin = new XlsxDrawFont();
        internal XlsxDrawFont ea = new XlsxDrawFont();
    }

    /// <summary>
    /// The run written into a new text box, with the paragraph alignment name.
    /// </summary>
    internal class XlsxDrawWriteString : XlsxDrawTxBody_r
    {
        internal string align;
    }

    /// <summary>
    /// One paragraph (a:p): its alignment name and runs.
    /// </summary>
    internal class XlsxDrawTxBody_p
    {
        internal string pPr_algn;
        internal List<XlsxDrawTxBody_r> rs = new List<XlsxDrawTxBody_r>();
    }

    /// <summary>
    /// Text body of a shape: orientation and anchoring (ST_TextVerticalType /
    /// ST_TextAnchoringType indexes), insets in EMU (0 = default), paragraphs, and the run to
    /// write for a new text box.
    /// </summary>
    internal class XlsxDrawTxBody
    {
        internal int vert;
        internal int anchor;
        internal int anchorCtr;
        internal int lIns;
        internal int tIns;
        internal int rIns;
        internal int bIns;
        internal List<XlsxDrawTxBody_p> ps = new List<XlsxDrawTxBody_p>();
        internal XlsxDrawWriteString writeStringData = new XlsxDrawWriteString();
    }

    /// <summary>
    /// One drawing object of a sheet, as read from its drawing part or as given to create a new
    /// one. Positions and sizes are in EMU; -1 in xfrm_rot means no rotation given.
    /// </summary>
    internal class XlsxDrawValue
    {
        internal XlsxDrawType DrawType = XlsxDrawType.None;
        internal int ShapeType;
        internal int id;
        internal string fileName;

        internal XlsxDrawPos from = new XlsxDrawPos();
        internal XlsxDrawPos to = new XlsxDrawPos();

        internal int off_x;
        internal int off_y;
        internal int ext_cx;
        internal int ext_cy;
        internal int xfrm_rot = -1;
        internal bool isFlipH;
        internal bool isFlipV;

        /// <summary>
        /// Adjustment values to write (a:avLst); int.MaxValue means not set.
        /// </summary>
        internal int[] YellowPoints = new int[] { int.MaxValue, int.MaxValue, int.MaxValue, int.MaxValue, int.MaxValue };
        internal XlsxDrawAvLst avLst = new XlsxDrawAvLst();

        internal bool isNoFill;
        internal XlsxDrawSolidFill solidFill = new XlsxDrawSolidFill();
        internal XlsxDrawLn ln = new XlsxDrawLn();
        internal XlsxDrawStyle style = new XlsxDrawStyle();

        internal bool isTextBox;
        internal XlsxDrawTxBody txBody = new XlsxDrawTxBody();
        /// <summary>
        /// The text body element itself, for writing into a text box placeholder.
        /// </summary>
        internal CT_txBody txBody_DontTouch;

        /// <summary>
        /// Picture bytes (the media part) and their size.
        /// </summary>
        internal byte[] pEntry;
        internal int dwSize;
    }
}
