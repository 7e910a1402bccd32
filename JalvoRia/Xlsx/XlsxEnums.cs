namespace JalvoRia.Xlsx
{
    /// <summary>How sheet and shared-string parts are read: as a stream (SAX) or as a document (DOM).</summary>
    internal enum XmlMode
    {
        SAX = 0,
        DOM = 1,
    }

    /// <summary>Kinds of relationship a sheet or drawing part holds (see XlsxBookData.GetRelationType).</summary>
    internal enum XlsxRelationType
    {
        Unknown = 0,
        Drawing,
        PivotTable,
        Table,
        Chart,
        Comments,
        Hyperlink,
    }

    /// <summary>Where a cell keeps its value: 0 in its v element, 1 in vValue.</summary>
    internal enum CELLVMODE
    {
        NONE = 0,
        VALUE = 1,
    }

    /// <summary>Sides of a border, as BorderKey.DEF_BorderIndex_*.</summary>
    internal enum BorderPos
    {
        LEFT = BorderKey.DEF_BorderIndex_left,
        RIGHT = BorderKey.DEF_BorderIndex_right,
        TOP = BorderKey.DEF_BorderIndex_top,
        BOTTOM = BorderKey.DEF_BorderIndex_bottom,
        DIAGONAL = BorderKey.DEF_BorderIndex_diagonal,
        VERTICAL = BorderKey.DEF_BorderIndex_vertical,
        HORIZONTAL = BorderKey.DEF_BorderIndex_horizontal,
    }

    /// <summary>Diagonal line flags of a border (DiagLine: 1 left-up, 2 right-up).</summary>
    internal enum DiagonalFlg
    {
        DOWN = 1,
        UP = 2,
    }

    /// <summary>What the clip data holds.</summary>
    internal enum ClipMode
    {
        Cell = 0,
        Block,
        Row,
        Column,
    }

    /// <summary>Which part of a cell's xf ChangeXfno replaces.</summary>
    internal enum ChangeXfnoMode
    {
        ChangeBorder = 0,
        ChangeFont,
        ChangeFill,
        ChangeNumFmt,
        ChangeCellStyle,
        ChangeAlignment,
    }

    /// <summary>Border sides set by the line writers; the same order as BorderPos, slash is the diagonal.</summary>
    internal enum MasterForSet
    {
        left = 0,
        right = 1,
        top = 2,
        bottom = 3,
        slash = 4,
        max = 5,
    }

    /// <summary>Attribute positions of a formula element (t, ref, si).</summary>
    internal enum CELLATTRREF
    {
        T = 0,
        SHARED = 1,
        SI = 2,
    }

    /// <summary>Results of the reference shifts.</summary>
    internal class CalcSheet
    {
        internal enum CalcAdrFlag
        {
            EXCEL_NO_CHANGE = 0,
            EXCEL_AREACHANGE = 1,
            EXCEL_DELETED_REFERENCE = 2,
        }
    }

    /// <summary>A cell range (zero-based, inclusive ends).</summary>
    internal class RectArea
    {
        internal int sx;
        internal int sy;
        internal int ex;
        internal int ey;
    }

    /// <summary>A reference parsed by XlsxBookData.GetRefValue: sheet, corners and absolute flags.</summary>
    internal class XlsxRefValue
    {
        internal int sheetNo = -1;
        internal bool isInvalidSheetName = false;
        internal int sx = -1;
        internal int sy = -1;
        internal int ex = -1;
        internal int ey = -1;
        internal int sflg = 0;
        internal int eflg = 0;
    }

    /// <summary>Kind of value held in an XlsxCellValue.</summary>
    internal enum XlsxCellValueType
    {
        Clear = 0,
        InitValue,
        XFNO,
        Long,
        Int64,
        Double,
        String,
        InlineStr,
        Boolean,
        Error,
        FormulaV,
        FormulaS,
    }

    /// <summary>A value read from or written to a cell.</summary>
    internal class XlsxCellValue
    {
        internal XlsxCellValueType valueType = XlsxCellValueType.Clear;
        /// <summary>The style number; -1 keeps the cell's own style.</summary>
        internal int xfno = -1;
        internal string s = null;
        internal string strVal = null;
        internal double dblVal = 0;
        internal int lVal = 0;
        internal long i64Val = 0;
        internal bool bVal = false;
        /// <summary>Writes a formula without its cached value.</summary>
        internal bool isNonValueTag = false;
    }
}
