/*
 * Index-to-name tables for page orientation and for horizontal and vertical cell alignment, with
 * the same GetName and GetIndex pattern. An out-of-range index gives null, and null or unknown
 * text gives -1. Matching is case-sensitive and returns the first equal entry.
 */
using System;
using Compress = JalvoRia.Compression.Libs.zlib;
using JalvoRia.Xlsx;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx {
    internal sealed class ST_Orientation {
        /// <summary>
        /// Unlike the other tables, this one has no empty entry at 0: "landscape" is 0, "default"
        /// is 1 and "portrait" is 2. So GetIndex("") returns -1 here.
        /// </summary>
        private static string[] ST_Orientation_NameTable = {
            "landscape",
            "default",
            "portrait",
        };
        public static string GetName(int index) {
            if (index < 0 || index >= ST_Orientation_NameTable.Length) {
                return null;
            }
            return ST_Orientation_NameTable[index];
        }
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_Orientation_NameTable.Length; i++) {
                if (String.Compare(ST_Orientation_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    internal sealed class ST_HorizontalAlignment {
        /// <summary>
        /// Nine entries, 0 to 8; "center" is 3 and "distributed" is 8, and GetIndex("") returns 0.
        /// </summary>
        private static string[] ST_HorizontalAlignment_NameTable = {
            "",
            "general",
            "left",
            "center",
            "right",
            "fill",
            "justify",
            "centerContinuous",
            "distributed",
        };
        public static string GetName(int index) {
            if (index < 0 || index >= ST_HorizontalAlignment_NameTable.Length) {
                return null;
            }
            return ST_HorizontalAlignment_NameTable[index];
        }
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_HorizontalAlignment_NameTable.Length; i++) {
                if (String.Compare(ST_HorizontalAlignment_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
    internal sealed class ST_VerticalAlignment {
        /// <summary>
        /// Six entries, 0 to 5. Here "center" is 2, not 3 as in horizontal alignment, so the two
        /// index sets do not line up.
        /// </summary>
        private static string[] ST_VerticalAlignment_NameTable = {
            "",
            "top",
            "center",
            "bottom",
            "justify",
            "distributed",
        };
        public static string GetName(int index) {
            if (index < 0 || index >= ST_VerticalAlignment_NameTable.Length) {
                return null;
            }
            return ST_VerticalAlignment_NameTable[index];
        }
        public static int GetIndex(string s) {
            if (s == null) {
                return -1;
            }
            for (int i = 0; i < ST_VerticalAlignment_NameTable.Length; i++) {
                if (String.Compare(ST_VerticalAlignment_NameTable[i], s) == 0)
                    return i;
            }
            return -1;
        }
    }
}
