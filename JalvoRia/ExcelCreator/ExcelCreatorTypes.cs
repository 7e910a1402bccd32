namespace JalvoRia.ExcelCreator
{
    /// <summary>
    /// Error numbers of the last call (XlsxCore.ErrorNo). The success codes are 0.
    /// </summary>
    public enum ErrorNo
    {
        NoError = 0,
        Normal = 0,
        OK = 0,
        Succeeded = 0,
        /// <summary>Also the "nothing failed yet" mark of the cell loops.</summary>
        AllocatedSheetInitialize = 0,

        Unknown = 1,
        NotInit,
        NotAllocMemory,
        NotEnoughMemory,
        NotCreateTempFile,
        BadFileName,
        CtEaFile,
        InvalidTemplate,
        NotSetTemplateData,
        NotOpenedEmbeddedData,
        AlreadyOpenBook,
        BookIsNotOpen,
        BookPositionInvalid,
        NotRead,
        NotWrite,
        NoData,
        NotUseData,
        NotSheetId,
        InvalidSheetNo,
        NotSetCurrentSheet,
        SheetNameOverwove,
        IsExistName,
        ParameterError,
        InvalidParameter,
        FormatError,
        TextError,
        InputFailure,
        InvalidDouble,
        InvalidCell,
        InvalidRange,
        CantDecideRange,
        CellPositionError,
        PosOutOfRange,
        UndefinedCellPos,
        UndefinedCurPos,
        UndefinedVariable,
        VariableInvalid,
        VarNotFound,
        UsingVariable,
        CellReadFailure,
        CellWriteFailure,
        InvalidReadWrite,
        InvalidClip,
        InvalidPaste,
        FuncFailed,
        IllegalStreamFunction,
        CantUseSStreamMode,
        ERROR_ACCESS_MEMORY,
        ERROR_FILE_CLOSE,
        ERROR_PARAMETER_BOOKNAME,
        ERROR_PARAMETER_FILENAME,
        ERROR_PARAMETER_SHEET,
        ERROR_SHARED_MODE,
        ERROR_WRITE_MEMORY,
        ERROR_SSXLS_ILLEGAL_CELL_POSITION,
        ERROR_SSXLS_INVALID_SHAPE,
        ERROR_SSXLS_INVALID_SHEET,
        ERROR_SSXLS_NODEFINE_NAME,
        ERROR_SSXLS_READCELL_INVALID_ANSWER,
        ERROR_SSXLS_READCELL_INVALID_FUNCTION,
        ERROR_SSXLS_READCELL_INVALID_POSITION,
        ERROR_SSXLS_READFILE_INVALID_OBJECT_POSITION,
    }

    /// <summary>
    /// How cells are held and streamed. OutputMode (0) keeps every cell in memory.
    /// </summary>
    public enum StreamMode
    {
        OutputMode = 0,
        Search,
        Read,
        File,
        InputMode,
        CellStream,
        ForwardOnly,
        StreamOut,
        Streaming,
        STREAMING,
        TrueStreamMode,
        /// <summary>The in-memory mode under the name the cell writer tests (CT_c.WriteValue):
        /// a value written there first clears the cell's old value, formula and type, and a
        /// formula is entered in the calculation chain.</summary>
        mm1 = OutputMode,
    }

    /// <summary>Style of one cell (see XlsxCore.GetAttr).</summary>
    public struct CellAttrInfo
    {
        public short alcH;
        public short alcK;
        public short alcO;
        public short alcO97;
        public short alcV;
        public short mergeCell;
        public short formatNo;
        public short fontNo;
        public short pattern;
        public int backPal;
        public int forePal;
        public short fit;
        public short hidden;
        public short locked;
        public short indent;
        public int leftPal;
        public short left;
        public int topPal;
        public short top;
        public int rightPal;
        public short right;
        public int bottomPal;
        public short bottom;
        public int diagPal;
        public short diag;
        public short isDiag;
    }

    /// <summary>Cell attributes set through XlsxCore's style properties. The ranges
    /// FontName..FontULine, Pattern..BackColor and HorizontalAlignment..ShrinkToFit are contiguous.</summary>
    public enum CellStyles
    {
        FontName = 0,
        FontPoint,
        FontColor,
        FontStyle,
        FontULine,
        Pattern,
        ForeColor,
        BackColor,
        HorizontalAlignment,
        VerticalAlignment,
        Orientation,
        WrapText,
        ShrinkToFit,
        Format,
        MergeCells,
        LineLeft,
        LineTop,
        LineRight,
        LineBottom,
        LineRightUp,
        LineLeftUp,
    }

    /// <summary>State of a book.</summary>
    public enum OpenMode
    {
        NotOpen = 0,
        Create,
        CreateTemplate,
        Read,
    }

    /// <summary>How the cell position is given: by an address string (Cell) or by numbers (Pos).</summary>
    public enum CellMode
    {
        Cell = 0,
        Pos,
    }

    /// <summary>Which lines of a range a box draws.</summary>
    public enum BoxType
    {
        Box = 0,
        Left,
        Top,
        Right,
        Bottom,
        Middle,
    }

    /// <summary>Text direction of a cell.</summary>
    public enum Orientation
    {
        Horizontal = 0,
        CounterClock90 = 90,
        Clock90 = -90,
        Vertical = 255,
    }

    /// <summary>Which header or footer: 0 odd pages (also the text of all pages), 1 even, 2 first.</summary>
    public enum HeaderFooterType
    {
        ALL = 0,
        Text = 0,
        Even = 1,
        First = 2,
    }

    /// <summary>What Clear removes.</summary>
    public enum CellClearMode
    {
        AllClear = 0,
        BQClear,
    }

    /// <summary>How the last used cell is found.</summary>
    public enum MaxEndPoint
    {
        Normal = 0,
        OnlyDefaultfMode,
    }

    /// <summary>Border line styles; the top byte is the line type (ST_BorderStyle index - 1).</summary>
    public enum BorderStyle
    {
        None = 0x00000000,
        Thin = 0x01000000,
        Medium = 0x02000000,
        Dashed = 0x03000000,
        Dotted = 0x04000000,
        Thick = 0x05000000,
        Double = 0x06000000,
        Hair = 0x07000000,
        MediumDashed = 0x08000000,
        DashDot = 0x09000000,
        MediumDashDot = 0x0A000000,
        DashDotDot = 0x0B000000,
        MediumDashDotDot = 0x0C000000,
        SlantDashDot = 0x0D000000,
    }

    /// <summary>Palette colours: bits 28..30 mark a palette entry, the low bits its index (0 automatic).</summary>
    public enum xlColor
    {
        Automatic = 0x10000000,
        Black = 0x10000008,
        White = 0x10000009,
        Red = 0x1000000A,
        Lime = 0x1000000B,
        Blue = 0x1000000C,
        Yellow = 0x1000000D,
        Magenta = 0x1000000E,
        Cyan = 0x1000000F,
        DarkRed = 0x10000010,
        Green = 0x10000011,
        DarkBlue = 0x10000012,
        Olive = 0x10000013,
        Purple = 0x10000014,
        Teal = 0x10000015,
        Silver = 0x10000016,
        Gray = 0x10000017,
    }

    /// <summary>File version of a new book.</summary>
    public enum xlsxVersion
    {
        ver2007 = 2007,
        ver2010 = 2010,
    }

    /// <summary>Vertical alignment (ST_VerticalAlignment index).</summary>
    public enum VerticalAlignment
    {
        Top = 1,
        Center = 2,
        Bottom = 3,
        Justify = 4,
        Distributed = 5,
    }

    /// <summary>Horizontal alignment: 20 and above give ST_HorizontalAlignment index value - 19;
    /// smaller values mean left alignment with that indent.</summary>
    public enum HorizontalAlignment
    {
        General = 20,
        Left = 21,
        Center = 22,
        Right = 23,
        Fill = 24,
        Justify = 25,
        CenterContinuous = 26,
        Distributed = 27,
    }

    /// <summary>Fill patterns; the top byte is the ST_PatternType index.</summary>
    public enum Pattern
    {
        None = 0x01000000,
        Solid = 0x02000000,
        MediumGray = 0x03000000,
        DarkGray = 0x04000000,
        LightGray = 0x05000000,
        DarkHorizontal = 0x06000000,
        DarkVertical = 0x07000000,
        DarkDown = 0x08000000,
        DarkUp = 0x09000000,
        DarkGrid = 0x0A000000,
        DarkTrellis = 0x0B000000,
        LightHorizontal = 0x0C000000,
        LightVertical = 0x0D000000,
        LightDown = 0x0E000000,
        LightUp = 0x0F000000,
        LightGrid = 0x10000000,
        LightTrellis = 0x11000000,
        Gray125 = 0x12000000,
        Gray0625 = 0x13000000,
    }

    /// <summary>Underline (ST_UnderlineValues index).</summary>
    public enum FontULine
    {
        None = 0,
        Single = 1,
        Double = 2,
        SingleAccounting = 3,
        DoubleAccounting = 4,
    }

    /// <summary>Font style flags.</summary>
    public enum FontStyle
    {
        Regular = 0,
        Bold = 1,
        Italic = 2,
        CrossedOff = 4,
        Superscript = 8,
        Subscript = 16,
    }

    /// <summary>Which placeholders are not taken as variables: 1 formula strings, 2 text boxes, 4 shared strings.</summary>
    public enum VarInsertMode
    {
        Normal = 0,
        NoString = 1,
        NoTextBox = 2,
        NoSharedString = 4,
    }

    /// <summary>Header/footer page flags: 1 different odd and even pages, 2 different first page.</summary>
    public enum HeaderFooterMode
    {
        Normal = 0,
        OddEven = 1,
        FirstPage = 2,
        OddEvenFirstPage = 3,
    }

    /// <summary>Position of a variable (placeholder) cell.</summary>
    public class CellPosition
    {
        public CellPosition(int x, int y)
        {
            X = x;
            Y = y;
        }

        public int X { get; set; }
        public int Y { get; set; }
        public string VarName { get; set; }
    }
}
