/*
 * Maps the string values of a set of drawing and spreadsheet attributes to small integer codes and
 * back. Each class holds a private static name table in which an entry's array position is its
 * code. GetName turns a code into its string, and GetIndex scans the table for an exact match and
 * returns the first matching position. Tables that begin with an empty string reserve code 0 for
 * an unset value, so GetIndex("") gives 0 there but -1 in the line-end and dash tables, which
 * start with a real name. The scheme colour class also keeps a colour table parallel to its names,
 * so a code from GetIndex can go straight into GetColorFromIndex.
 */
using System;

namespace JalvoRia.Xlsx {
    /// <summary>
    /// Theme colour names. Index 0 is the empty string, for an unset value; 1 to 12 follow the spreadsheet's theme numbering (lt1, dk1, lt2, dk2, accent1-6, hlink, folHlink: theme 0 is lt1, theme 1 the dk1 of the default text), so a theme number n is index n + 1. 13 to 16 are the background/text aliases of lt1, dk1, lt2, dk2. GetColorFromIndex gives the built-in (Office) theme colour as 0xRRGGBB, used until a theme part is imported.
    /// </summary>
    internal sealed class ST_SchemeColorVal {
        /// <summary>
        /// Array positions are the stored codes, so inserting or reordering an entry shifts every
        /// code after it and puts the names out of step with ST_SchemeColorVal_ColorTable; 18
        /// entries, 0 to 17, with phClr last at 17.
        /// </summary>
        private static string[] ST_SchemeColorVal_NameTable = {
            "",
            "lt1",
            "dk1",
            "lt2",
            "dk2",
            "accent1",
            "accent2",
            "accent3",
            "accent4",
            "accent5",
            "accent6",
            "hlink",
            "folHlink",
            "bg1",
            "tx1",
            "bg2",
            "tx2",
            "phClr",
        };
        /// <summary>
        /// The bounds check runs before indexing, so -1 or 18 give null instead of throwing; index
        /// 0 gives "" rather than null, which lets a caller tell an unset but valid code from an
        /// invalid one.
        /// </summary>
        public static string GetName(int index) {
            if (index < 0 || index >= ST_SchemeColorVal_NameTable.Length) {
                return null;
            }
            return ST_SchemeColorVal_NameTable[index];
        }
        /// <summary>
        /// Null returns -1 before the scan. String.Compare(string, string) is case-sensitive, so
        /// "Accent1" gives -1 while "accent1" gives 5; the scan returns the first match, e.g. "tx1"
        /// gives 14.
        /// </summary>
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_SchemeColorVal_NameTable.Length; i++) {
                if (String.Compare(ST_SchemeColorVal_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
        /// <summary>
        /// Each position holds the colour of the name at the same position in
        /// ST_SchemeColorVal_NameTable, 18 entries in both. Positions 13 to 16 repeat 1 to 4, so
        /// bg1 and lt1 both give 0xFFFFFF; position 0 and phClr at 17 hold 0x000000. Any edit to
        /// one table needs the same edit at the same position in the other.
        /// </summary>
        private static int[] ST_SchemeColorVal_ColorTable = {
            0x000000,
            0xFFFFFF, 0x000000, 0xEEECE1, 0x1F497D,
            0x4F81BD, 0xC0504D, 0x9BBB59, 0x8064A2, 0x4BACC6, 0xF79646,
            0x0000FF, 0x800080,
            0xFFFFFF, 0x000000, 0xEEECE1, 0x1F497D,
            0x000000,
        };
        /// <summary>
        /// Returns 18, the name table's length, which equals the colour table's length, so any
        /// index from 0 to GetCount() - 1 is accepted by both GetName and GetColorFromIndex.
        /// </summary>
        public static int GetCount() {
            return ST_SchemeColorVal_NameTable.Length;
        }
        /// <summary>
        /// Built-in colour (0xRRGGBB) of the index; -1 for an index outside the table.
        /// </summary>
        public static int GetColorFromIndex(int index) {
            // The -1 result cannot be mistaken for a colour, since every entry lies between 0 and
            // 0xFFFFFF. Example: GetIndex("accent2") gives 6, and GetColorFromIndex(6) gives
            // 0xC0504D.
            if (index < 0 || index >= ST_SchemeColorVal_ColorTable.Length) {
                return -1;
            }
            return ST_SchemeColorVal_ColorTable[index];
        }
    }
    /// <summary>
    /// Cell font underline values. Index 0 is the empty string, for an unset value, so "single" (the value of a bare u element) is 1.
    /// </summary>
    internal sealed class ST_UnderlineValues {
        /// <summary>
        /// Six entries, 0 to 5; "none" at 5 is a stated value, separate from the unset 0.
        /// </summary>
        private static string[] ST_UnderlineValues_NameTable = {
            "",
            "single",
            "double",
            "singleAccounting",
            "doubleAccounting",
            "none",
        };
        /// <summary>
        /// Returns null for an index below 0 or above 5, and "" for 0.
        /// </summary>
        public static string GetName(int index) {
            if (index < 0 || index >= ST_UnderlineValues_NameTable.Length) {
                return null;
            }
            return ST_UnderlineValues_NameTable[index];
        }
        /// <summary>
        /// Exact, case-sensitive scan: "" gives 0, "single" 1, "doubleAccounting" 4, "Single" -1.
        /// </summary>
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_UnderlineValues_NameTable.Length; i++) {
                if (String.Compare(ST_UnderlineValues_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    /// <summary>
    /// Line end (arrow head) widths and lengths: 0 small, 1 medium, 2 large.
    /// </summary>
    internal sealed class ST_LineEndSizes {
        /// <summary>
        /// No empty entry, so code 0 is the real value "sm" and GetIndex("") returns -1.
        /// </summary>
        private static string[] ST_LineEndSizes_NameTable = {
            "sm",
            "med",
            "lg",
        };
        /// <summary>
        /// Only 0, 1 and 2 have names; any other index gives null.
        /// </summary>
        public static string GetName(int index) {
            if (index < 0 || index >= ST_LineEndSizes_NameTable.Length) {
                return null;
            }
            return ST_LineEndSizes_NameTable[index];
        }
        /// <summary>
        /// "sm" gives 0, "med" 1, "lg" 2; anything else, "" and differently cased strings included,
        /// gives -1.
        /// </summary>
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_LineEndSizes_NameTable.Length; i++) {
                if (String.Compare(ST_LineEndSizes_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    /// <summary>
    /// Line end (arrow head) types. Index 0 is "none", the value of a line without an arrow.
    /// </summary>
    internal sealed class ST_LineEndTypes {
        /// <summary>
        /// Six entries, 0 to 5, from "none" to "arrow"; adding a type at the end keeps the existing
        /// codes.
        /// </summary>
        private static string[] ST_LineEndTypes_NameTable = {
            "none",
            "triangle",
            "stealth",
            "diamond",
            "oval",
            "arrow",
        };
        /// <summary>
        /// An index outside 0 to 5 gives null, while 0 gives "none", a real value.
        /// </summary>
        public static string GetName(int index) {
            if (index < 0 || index >= ST_LineEndTypes_NameTable.Length) {
                return null;
            }
            return ST_LineEndTypes_NameTable[index];
        }
        /// <summary>
        /// "" gives -1 because the table has no empty entry; "oval" gives 4 and "arrow" 5.
        /// </summary>
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_LineEndTypes_NameTable.Length; i++) {
                if (String.Compare(ST_LineEndTypes_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    /// <summary>
    /// Preset dash styles. Index 0 is "solid"; there is no empty entry, so -1 (no dash given) has no name.
    /// </summary>
    internal sealed class ST_PresetLineDashValues {
        /// <summary>
        /// Eleven entries, 0 to 10; the sys-prefixed styles sit at 7 to 10.
        /// </summary>
        private static string[] ST_PresetLineDashValues_NameTable = {
            "solid",
            "dot",
            "dash",
            "lgDash",
            "dashDot",
            "lgDashDot",
            "lgDashDotDot",
            "sysDash",
            "sysDot",
            "sysDashDot",
            "sysDashDotDot",
        };
        /// <summary>
        /// Returns null for -1 and for any index from 11 up.
        /// </summary>
        public static string GetName(int index) {
            if (index < 0 || index >= ST_PresetLineDashValues_NameTable.Length) {
                return null;
            }
            return ST_PresetLineDashValues_NameTable[index];
        }
        /// <summary>
        /// "sysDashDotDot" gives 10, "solid" 0; "" gives -1 since the table has no empty entry.
        /// </summary>
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_PresetLineDashValues_NameTable.Length; i++) {
                if (String.Compare(ST_PresetLineDashValues_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    /// <summary>
    /// Compound line types. Index 0 is the empty string, for an unset value, so "sng" is 1. The text run underline reuses this table (1 "sng", 2 "dbl").
    /// </summary>
    internal sealed class ST_CompoundLine {
        /// <summary>
        /// Six entries, 0 to 5; "tri" is the last at 5.
        /// </summary>
        private static string[] ST_CompoundLine_NameTable = {
            "",
            "sng",
            "dbl",
            "thickThin",
            "thinThick",
            "tri",
        };
        /// <summary>
        /// Index 0 gives "", and an index below 0 or above 5 gives null.
        /// </summary>
        public static string GetName(int index) {
            if (index < 0 || index >= ST_CompoundLine_NameTable.Length) {
                return null;
            }
            return ST_CompoundLine_NameTable[index];
        }
        /// <summary>
        /// "" gives 0, "sng" 1, "dbl" 2, "thinThick" 4; names outside the table give -1.
        /// </summary>
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_CompoundLine_NameTable.Length; i++) {
                if (String.Compare(ST_CompoundLine_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    /// <summary>
    /// Paragraph alignment. Index 0 is the empty string, for an unset value; left is 1, centre 5 and right 6, the codes the text box calls use.
    /// </summary>
    internal sealed class ST_TextAlignType {
        /// <summary>
        /// Eight entries, 0 to 7; only the short forms are listed, so a long spelling has no code.
        /// </summary>
        private static string[] ST_TextAlignType_NameTable = {
            "",
            "l",
            "just",
            "dist",
            "thaiDist",
            "ctr",
            "r",
            "justLow",
        };
        /// <summary>
        /// An index outside 0 to 7 gives null; 7 gives "justLow".
        /// </summary>
        public static string GetName(int index) {
            if (index < 0 || index >= ST_TextAlignType_NameTable.Length) {
                return null;
            }
            return ST_TextAlignType_NameTable[index];
        }
        /// <summary>
        /// "ctr" gives 5 and "r" 6, while "center" or "Ctr" give -1 because the match is exact and
        /// case-sensitive.
        /// </summary>
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_TextAlignType_NameTable.Length; i++) {
                if (String.Compare(ST_TextAlignType_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    /// <summary>
    /// Preset shape geometries in schema order. Index 0 is the empty string, for an unset value, so "line" is 1 and "rect" is 5.
    /// </summary>
    internal sealed class ST_ShapeType {
        /// <summary>
        /// Positions are codes, so a new geometry must be appended after "chartPlus" to keep
        /// existing codes. An insertion shifts every later code, including those already stored for
        /// shapes.
        /// </summary>
        private static string[] ST_ShapeType_NameTable = {
            "",
            "line",
            "lineInv",
            "triangle",
            "rtTriangle",
            "rect",
            "diamond",
            "parallelogram",
            "trapezoid",
            "nonIsoscelesTrapezoid",
            "pentagon",
            "hexagon",
            "heptagon",
            "octagon",
            "decagon",
            "dodecagon",
            "star4",
            "star5",
            "star6",
            "star7",
            "star8",
            "star10",
            "star12",
            "star16",
            "star24",
            "star32",
            "roundRect",
            "round1Rect",
            "round2SameRect",
            "round2DiagRect",
            "snipRoundRect",
            "snip1Rect",
            "snip2SameRect",
            "snip2DiagRect",
            "plaque",
            "ellipse",
            "teardrop",
            "homePlate",
            "chevron",
            "pieWedge",
            "pie",
            "blockArc",
            "donut",
            "noSmoking",
            "rightArrow",
            "leftArrow",
            "upArrow",
            "downArrow",
            "stripedRightArrow",
            "notchedRightArrow",
            "bentUpArrow",
            "leftRightArrow",
            "upDownArrow",
            "leftUpArrow",
            "leftRightUpArrow",
            "quadArrow",
            "leftArrowCallout",
            "rightArrowCallout",
            "upArrowCallout",
            "downArrowCallout",
            "leftRightArrowCallout",
            "upDownArrowCallout",
            "quadArrowCallout",
            "bentArrow",
            "uturnArrow",
            "circularArrow",
            "leftCircularArrow",
            "leftRightCircularArrow",
            "curvedRightArrow",
            "curvedLeftArrow",
            "curvedUpArrow",
            "curvedDownArrow",
            "swooshArrow",
            "cube",
            "can",
            "lightningBolt",
            "heart",
            "sun",
            "moon",
            "smileyFace",
            "irregularSeal1",
            "irregularSeal2",
            "foldedCorner",
            "bevel",
            "frame",
            "halfFrame",
            "corner",
            "diagStripe",
            "chord",
            "arc",
            "leftBracket",
            "rightBracket",
            "leftBrace",
            "rightBrace",
            "bracketPair",
            "bracePair",
            "straightConnector1",
            "bentConnector2",
            "bentConnector3",
            "bentConnector4",
            "bentConnector5",
            "curvedConnector2",
            "curvedConnector3",
            "curvedConnector4",
            "curvedConnector5",
            "callout1",
            "callout2",
            "callout3",
            "accentCallout1",
            "accentCallout2",
            "accentCallout3",
            "borderCallout1",
            "borderCallout2",
            "borderCallout3",
            "accentBorderCallout1",
            "accentBorderCallout2",
            "accentBorderCallout3",
            "wedgeRectCallout",
            "wedgeRoundRectCallout",
            "wedgeEllipseCallout",
            "cloudCallout",
            "cloud",
            "ribbon",
            "ribbon2",
            "ellipseRibbon",
            "ellipseRibbon2",
            "leftRightRibbon",
            "verticalScroll",
            "horizontalScroll",
            "wave",
            "doubleWave",
            "plus",
            "flowChartProcess",
            "flowChartDecision",
            "flowChartInputOutput",
            "flowChartPredefinedProcess",
            "flowChartInternalStorage",
            "flowChartDocument",
            "flowChartMultidocument",
            "flowChartTerminator",
            "flowChartPreparation",
            "flowChartManualInput",
            "flowChartManualOperation",
            "flowChartConnector",
            "flowChartPunchedCard",
            "flowChartPunchedTape",
            "flowChartSummingJunction",
            "flowChartOr",
            "flowChartCollate",
            "flowChartSort",
            "flowChartExtract",
            "flowChartMerge",
            "flowChartOfflineStorage",
            "flowChartOnlineStorage",
            "flowChartMagneticTape",
            "flowChartMagneticDisk",
            "flowChartMagneticDrum",
            "flowChartDisplay",
            "flowChartDelay",
            "flowChartAlternateProcess",
            "flowChartOffpageConnector",
            "actionButtonBlank",
            "actionButtonHome",
            "actionButtonHelp",
            "actionButtonInformation",
            "actionButtonForwardNext",
            "actionButtonBackPrevious",
            "actionButtonEnd",
            "actionButtonBeginning",
            "actionButtonReturn",
            "actionButtonDocument",
            "actionButtonSound",
            "actionButtonMovie",
            "gear6",
            "gear9",
            "funnel",
            "mathPlus",
            "mathMinus",
            "mathMultiply",
            "mathDivide",
            "mathEqual",
            "mathNotEqual",
            "cornerTabs",
            "squareTabs",
            "plaqueTabs",
            "chartX",
            "chartStar",
            "chartPlus",
        };
        /// <summary>
        /// Returns null for an index below 0 or at or past the table's length, and "" for 0.
        /// </summary>
        public static string GetName(int index) {
            if (index < 0 || index >= ST_ShapeType_NameTable.Length) {
                return null;
            }
            return ST_ShapeType_NameTable[index];
        }
        /// <summary>
        /// The scan is linear, so its cost grows with the position of the name: "line" is found at
        /// the second comparison, while "chartPlus" and any unknown string compare against every
        /// entry; an unknown string returns -1.
        /// </summary>
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_ShapeType_NameTable.Length; i++) {
                if (String.Compare(ST_ShapeType_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    /// <summary>
    /// Text body orientation. Index 0 is the empty string, for an unset value; 2 is horizontal, 1 and 7 stacked, 4 and 5 rotated text.
    /// </summary>
    internal sealed class ST_TextVerticalType {
        /// <summary>
        /// Eight entries, 0 to 7; the codes, not the names, are what callers store.
        /// </summary>
        private static string[] ST_TextVerticalType_NameTable = {
            "",
            "eaVert",
            "horz",
            "mongolianVert",
            "vert270",
            "vert",
            "wordArtVertRtl",
            "wordArtVert",
        };
        /// <summary>
        /// An index outside 0 to 7 gives null; 2 gives "horz".
        /// </summary>
        public static string GetName(int index) {
            if (index < 0 || index >= ST_TextVerticalType_NameTable.Length) {
                return null;
            }
            return ST_TextVerticalType_NameTable[index];
        }
        /// <summary>
        /// "vert" gives 5 and "vert270" 4; the scan stops at the first exact match, so "vert" does
        /// not match the longer names that contain it.
        /// </summary>
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_TextVerticalType_NameTable.Length; i++) {
                if (String.Compare(ST_TextVerticalType_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    /// <summary>
    /// Text body anchoring. Index 0 is the empty string, for an unset value; 1 top, 2 centre, 3 bottom.
    /// </summary>
    internal sealed class ST_TextAnchoringType {
        /// <summary>
        /// Six entries, 0 to 5; "just" and "dist" at 4 and 5 follow the three positional anchors.
        /// </summary>
        private static string[] ST_TextAnchoringType_NameTable = {
            "",
            "t",
            "ctr",
            "b",
            "just",
            "dist",
        };
        /// <summary>
        /// An index outside 0 to 5 gives null, and 0 gives "".
        /// </summary>
        public static string GetName(int index) {
            if (index < 0 || index >= ST_TextAnchoringType_NameTable.Length) {
                return null;
            }
            return ST_TextAnchoringType_NameTable[index];
        }
        /// <summary>
        /// "t" gives 1, "ctr" 2, "b" 3; "" gives 0 through the empty entry, and null or an unknown
        /// string gives -1.
        /// </summary>
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_TextAnchoringType_NameTable.Length; i++) {
                if (String.Compare(ST_TextAnchoringType_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
}
