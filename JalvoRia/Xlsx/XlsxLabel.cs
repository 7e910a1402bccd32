/*
 * Maps integer indexes to the attribute strings for border style, run vertical alignment, font
 * scheme, fill pattern and gradient type, and back again. Every class follows one pattern: a
 * static name table whose positions are the indexes, GetName returning the string at an index or
 * null when out of range, and GetIndex doing a linear search that returns -1 for null or unknown
 * text. Index 0 of each table here is the empty string, so GetName(0) gives "" and GetIndex("")
 * gives 0.
 */
using System;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx {
    internal sealed class ST_BorderStyle {
        /// <summary>
        /// Fifteen entries, indexes 0 to 14. The position of each name is its index, so reordering
        /// the table changes what every index means.
        /// </summary>
        private static string[] ST_BorderStyle_NameTable = {
            "",
            "none",
            "thin",
            "medium",
            "dashed",
            "dotted",
            "thick",
            "double",
            "hair",
            "mediumDashed",
            "dashDot",
            "mediumDashDot",
            "dashDotDot",
            "mediumDashDotDot",
            "slantDashDot",
        };
        /// <summary>
        /// For example, GetName(2) returns "thin", while GetName(15) or any negative index returns
        /// null.
        /// </summary>
        public static string GetName(int index) {
            if (index < 0 || index >= ST_BorderStyle_NameTable.Length) {
                return null;
            }
            return ST_BorderStyle_NameTable[index];
        }
        /// <summary>
        /// String.Compare here is case-sensitive: "thin" gives 2 but "Thin" gives -1. The first
        /// match wins.
        /// </summary>
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_BorderStyle_NameTable.Length; i++) {
                if (String.Compare(ST_BorderStyle_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    internal sealed class ST_VerticalAlignRun {
        /// <summary>
        /// Four entries, 0 to 3; "superscript" is 2.
        /// </summary>
        private static string[] ST_VerticalAlignRun_NameTable = {
            "",
            "baseline",
            "superscript",
            "subscript",
        };
        public static string GetName(int index) {
            if (index < 0 || index >= ST_VerticalAlignRun_NameTable.Length) {
                return null;
            }
            return ST_VerticalAlignRun_NameTable[index];
        }
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_VerticalAlignRun_NameTable.Length; i++) {
                if (String.Compare(ST_VerticalAlignRun_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    internal sealed class ST_FontScheme {
        /// <summary>
        /// Four entries; "major" is 2 and "minor" is 3.
        /// </summary>
        private static string[] ST_FontScheme_NameTable = {
            "",
            "none",
            "major",
            "minor",
        };
        public static string GetName(int index) {
            if (index < 0 || index >= ST_FontScheme_NameTable.Length) {
                return null;
            }
            return ST_FontScheme_NameTable[index];
        }
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_FontScheme_NameTable.Length; i++) {
                if (String.Compare(ST_FontScheme_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    internal sealed class ST_PatternType {
        /// <summary>
        /// Twenty entries, 0 to 19; "solid" is 2 and "gray0625" is 19, so GetName(20) returns null.
        /// </summary>
        private static string[] ST_PatternType_NameTable = {
            "",
            "none",
            "solid",
            "mediumGray",
            "darkGray",
            "lightGray",
            "darkHorizontal",
            "darkVertical",
            "darkDown",
            "darkUp",
            "darkGrid",
            "darkTrellis",
            "lightHorizontal",
            "lightVertical",
            "lightDown",
            "lightUp",
            "lightGrid",
            "lightTrellis",
            "gray125",
            "gray0625",
        };
        public static string GetName(int index) {
            if (index < 0 || index >= ST_PatternType_NameTable.Length) {
                return null;
            }
            return ST_PatternType_NameTable[index];
        }
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_PatternType_NameTable.Length; i++) {
                if (String.Compare(ST_PatternType_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    internal sealed class ST_GradientType {
        /// <summary>
        /// Three entries; "linear" is 1 and "path" is 2.
        /// </summary>
        private static string[] ST_GradientType_NameTable = {
            "",
            "linear",
            "path",
        };
        public static string GetName(int index) {
            if (index < 0 || index >= ST_GradientType_NameTable.Length) {
                return null;
            }
            return ST_GradientType_NameTable[index];
        }
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_GradientType_NameTable.Length; i++) {
                if (String.Compare(ST_GradientType_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
}
