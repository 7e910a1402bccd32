using System;
using System.Globalization;
using System.Text;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// Address, name and path helpers shared by the parts: A1 addresses to zero-based column and
    /// row (A1toXY, A1toXYW) and back (Cells, SetRefAddress, GetColumnStr), sheet names, part
    /// paths and hex colour values.
    /// </summary>
    internal static class XlsxShared
    {
        internal const int MAX_COLUMN = 16383;
        internal const int MAX_ROW = 1048575;

        /// <summary>
        /// A cell position: zero-based column and row, and the absolute flags
        /// (1 = column "$", 2 = row "$").
        /// </summary>
        internal class Cells
        {
            internal int x;
            internal int y;
            internal int flag;

            public Cells()
            {
            }

            public Cells(int x, int y)
            {
                SetXY(x, y);
            }

            public Cells(int x, int y, int flag)
            {
                SetXY(x, y);
                this.flag = flag;
            }

            internal void SetXY(int x, int y)
            {
                this.x = x;
                this.y = y;
            }

            /// <summary>The A1 name, e.g. (1, 1) gives "B2".</summary>
            internal string GetName()
            {
                return GetColumnStr(x, (flag & 1) != 0) + ((flag & 2) != 0 ? "$" : "") + (y + 1).ToString(CultureInfo.InvariantCulture);
            }
        }

        /// <summary>Column letters of a zero-based column (0 "A", 26 "AA"), with "$" when absolute.</summary>
        internal static string GetColumnStr(int x, bool absolute)
        {
            if (x < 0) return "";
            var sb = new StringBuilder();
            int n = x + 1;
            while (n > 0)
            {
                int m = (n - 1) % 26;
                sb.Insert(0, (char)('A' + m));
                n = (n - 1) / 26;
            }
            if (absolute) sb.Insert(0, '$');
            return sb.ToString();
        }

        /// <summary>
        /// Reads one A1 address ("B2", "$B$2", "Sheet1!B2") into zero-based x and y; flag gets
        /// 1 for an absolute column and 2 for an absolute row. A lone column ("B") gives y -1 and
        /// a lone row ("2") gives x -1. Returns false when nothing can be read.
        /// </summary>
        internal static bool A1toXY(string a1, ref int x, ref int y, ref int flag)
        {
            if (string.IsNullOrEmpty(a1)) return false;
            int pos = a1.LastIndexOf('!');
            string s = (pos >= 0 ? a1.Substring(pos + 1) : a1).Trim();
            int i = 0;
            int f = 0;
            int col = 0;
            int row = 0;
            bool hasCol = false;
            bool hasRow = false;

            if (i < s.Length && s[i] == '$') { f |= 1; i++; }
            while (i < s.Length && char.IsLetter(s[i]) && s[i] < 128)
            {
                col = col * 26 + (char.ToUpperInvariant(s[i]) - 'A' + 1);
                if (col > MAX_COLUMN + 1) return false;
                hasCol = true;
                i++;
            }
            if (!hasCol) f &= ~1;
            if (i < s.Length && s[i] == '$') { f |= 2; i++; }
            while (i < s.Length && s[i] >= '0' && s[i] <= '9')
            {
                row = row * 10 + (s[i] - '0');
                if (row > MAX_ROW + 1) return false;
                hasRow = true;
                i++;
            }
            if (!hasRow) f &= ~2;
            if (i != s.Length) return false;
            if (!hasCol && !hasRow) return false;
            if (hasRow && row == 0) return false;
            // "$1" alone: the "$" belongs to the row
            if (!hasCol && (f & 1) != 0) { f = (f & ~1) | 2; }

            x = hasCol ? col - 1 : -1;
            y = hasRow ? row - 1 : -1;
            flag = f;
            return true;
        }

        /// <summary>
        /// Reads a range ("A1:C3", "A1", "A:C", "1:3", with an optional sheet name) into its
        /// zero-based corners; a one-cell range ends where it starts, whole columns run over all
        /// rows and whole rows over all columns. sflg and eflg get the absolute flags of the
        /// start and the end. Returns false when the text is not a range.
        /// </summary>
        internal static bool A1toXYW(string range, ref int sx, ref int sy, ref int ex, ref int ey, ref int sflg, ref int eflg)
        {
            if (string.IsNullOrEmpty(range)) return false;
            int pos = range.LastIndexOf('!');
            string s = pos >= 0 ? range.Substring(pos + 1) : range;
            string[] parts = s.Split(':');
            if (parts.Length > 2) return false;

            int x1 = -1, y1 = -1, f1 = 0;
            if (!A1toXY(parts[0], ref x1, ref y1, ref f1)) return false;
            int x2 = x1, y2 = y1, f2 = f1;
            if (parts.Length == 2)
            {
                if (!A1toXY(parts[1], ref x2, ref y2, ref f2)) return false;
            }
            // whole columns / whole rows
            if (y1 < 0 || y2 < 0)
            {
                if (y1 >= 0 || y2 >= 0) return false;
                y1 = 0; y2 = MAX_ROW;
            }
            if (x1 < 0 || x2 < 0)
            {
                if (x1 >= 0 || x2 >= 0) return false;
                x1 = 0; x2 = MAX_COLUMN;
            }
            sx = Math.Min(x1, x2); ex = Math.Max(x1, x2);
            sy = Math.Min(y1, y2); ey = Math.Max(y1, y2);
            sflg = f1;
            eflg = f2;
            return true;
        }

        /// <summary>"A1:B2" for a range, "A1" for one cell.</summary>
        internal static string SetRefAddress(int sx, int sy, int ex, int ey)
        {
            string start = new Cells(sx, sy).GetName();
            if (sx == ex && sy == ey) return start;
            return start + ":" + new Cells(ex, ey).GetName();
        }

        /// <summary>True when the two ranges (corners inclusive) overlap.</summary>
        internal static bool IntersectRect(int sx1, int sy1, int ex1, int ey1, int sx2, int sy2, int ex2, int ey2)
        {
            if (sx1 < 0 || sy1 < 0 || sx2 < 0 || sy2 < 0) return false;
            return sx1 <= ex2 && sx2 <= ex1 && sy1 <= ey2 && sy2 <= ey1;
        }

        /// <summary>A hexadecimal text ("FF00FF00") as a number; 0 when it is not one.</summary>
        internal static uint hexToUint(string hex)
        {
            uint value;
            if (hex == null) return 0;
            if (!uint.TryParse(hex.Trim(), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out value)) return 0;
            return value;
        }

        /// <summary>
        /// 0 when name cannot be a sheet name (empty, longer than 31 characters, holding one of
        /// : \ / ? * [ ] or starting or ending with an apostrophe), otherwise 1.
        /// </summary>
        internal static int CheckSheetName(string name)
        {
            if (string.IsNullOrEmpty(name) || name.Length > 31) return 0;
            if (name.IndexOfAny(new char[] { ':', '\\', '/', '?', '*', '[', ']' }) >= 0) return 0;
            if (name[0] == '\'' || name[name.Length - 1] == '\'') return 0;
            return 1;
        }

        /// <summary>
        /// A sheet name as formulas and references write it: in apostrophes (inner ones doubled)
        /// when it holds anything but letters, digits, "_" and "." or starts with a digit.
        /// </summary>
        internal static string GetSheetNameString(string name)
        {
            if (string.IsNullOrEmpty(name)) return name;
            bool quote = char.IsDigit(name[0]);
            foreach (char c in name)
            {
                if (!(char.IsLetterOrDigit(c) || c == '_' || c == '.')) { quote = true; break; }
            }
            if (!quote) return name;
            return "'" + name.Replace("'", "''") + "'";
        }

        /// <summary>
        /// Gives target the number serial in place of the number in its file name
        /// ("../drawings/drawing1.xml", 3 gives "../drawings/drawing3.xml"); a negative serial
        /// drops the number and the extension ("../drawings/drawing").
        /// </summary>
        internal static string ChangeTargetFileName(string target, int serial)
        {
            if (target == null) return null;
            int slash = target.LastIndexOf('/');
            int dot = target.LastIndexOf('.');
            if (dot <= slash) dot = target.Length;
            int digits = dot;
            while (digits > slash + 1 && char.IsDigit(target[digits - 1])) digits--;
            string head = target.Substring(0, digits);
            if (serial < 0) return head;
            return head + serial.ToString(CultureInfo.InvariantCulture) + target.Substring(dot);
        }

        /// <summary>
        /// A relationship target ("../charts/chart1.xml", "worksheets/sheet1.xml",
        /// "/xl/styles.xml") as the name of its part from the package root: "xl/charts/chart1.xml",
        /// or "/xl/charts/chart1.xml" with withRootSlash (the form of [Content_Types].xml).
        /// </summary>
        internal static string RootPathConvert(string target, bool withRootSlash)
        {
            if (target == null) return null;
            string path = target.Replace('\\', '/');
            if (path.StartsWith("/"))
            {
                path = path.Substring(1);
            }
            else
            {
                while (path.StartsWith("../")) path = path.Substring(3);
                while (path.StartsWith("./")) path = path.Substring(2);
                if (!path.StartsWith("xl/") && !path.StartsWith("docProps/") && !path.StartsWith("customXml/") && !path.StartsWith("_rels/"))
                    path = "xl/" + path;
            }
            return withRootSlash ? "/" + path : path;
        }
    }
}

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// The name of a part inside the package ("xl/worksheets/sheet1.xml") and the names that
    /// hang on it: its relationships part and the parts its relationships point to.
    /// </summary>
    internal class InternalFileName
    {
        internal string fileName;

        public InternalFileName(string fileName)
        {
            this.fileName = fileName;
        }

        /// <summary>"xl/worksheets/sheet1.xml" gives "xl/worksheets/_rels/sheet1.xml.rels".</summary>
        internal string GetRelationsipsFileName()
        {
            if (fileName == null) return null;
            int slash = fileName.LastIndexOf('/');
            return fileName.Substring(0, slash + 1) + "_rels/" + fileName.Substring(slash + 1) + ".rels";
        }

        /// <summary>
        /// Moves to a relationship target of the current part: a relative target is taken from
        /// the current part's folder ("../charts/chart1.xml" from "xl/drawings/drawing1.xml"
        /// gives "xl/charts/chart1.xml"), "/..." from the package root.
        /// </summary>
        internal void ReNewFileName(string target)
        {
            if (target == null) return;
            target = target.Replace('\\', '/');
            if (target.StartsWith("/"))
            {
                fileName = target.Substring(1);
                return;
            }
            var folder = new System.Collections.Generic.List<string>();
            int slash = fileName != null ? fileName.LastIndexOf('/') : -1;
            if (slash > 0) folder.AddRange(fileName.Substring(0, slash).Split('/'));
            foreach (string part in target.Split('/'))
            {
                if (part == "..") { if (folder.Count > 0) folder.RemoveAt(folder.Count - 1); }
                else if (part != "." && part.Length > 0) folder.Add(part);
            }
            fileName = string.Join("/", folder.ToArray());
        }
    }
}
