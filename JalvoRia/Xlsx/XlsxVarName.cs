using System;
using System.Collections.Generic;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// One place of a variable name: a cell (sx, sy, with its style xf) or, with txtBoxId set, a
    /// text box whose body is txBody (sx, sy and xf are -1 then). name is the whole marker text,
    /// keyword included (e.g. "**total").
    /// </summary>
    internal class XlsxVarNameDef
    {
        internal string name;
        internal int sx = -1;
        internal int sy = -1;
        internal int xf = -1;
        internal int txtBoxId = 0;
        internal CT_txBody txBody = null;

        internal XlsxVarNameDef Clone()
        {
            return (XlsxVarNameDef)MemberwiseClone();
        }
    }

    /// <summary>
    /// The variable names found in a sheet (cells and text boxes whose text starts with the
    /// keyword), sorted by name and, within one name, by text boxes first and then row and
    /// column, so that all places of one name lie together.
    /// </summary>
    internal class XlsxVarName
    {
        private const string DEFAULT_KEYWORD = "**";

        /// <summary>
        /// The marker that starts a variable name. Shared by every book.
        /// </summary>
        internal static string keyWord = DEFAULT_KEYWORD;
        /// <summary>
        /// Bits that turn matching off: 1 inline strings, 2 text boxes, 4 shared strings.
        /// </summary>
        internal static int insertMode = 0;

        internal List<XlsxVarNameDef> searchTable = new List<XlsxVarNameDef>();

        internal static void SetKeyWord(string keyword)
        {
            keyWord = string.IsNullOrEmpty(keyword) ? DEFAULT_KEYWORD : keyword;
        }

        /// <summary>
        /// True when s starts with the keyword.
        /// </summary>
        internal static bool IsKeyWord(string s)
        {
            if (string.IsNullOrEmpty(s) || string.IsNullOrEmpty(keyWord))
            {
                return false;
            }
            return s.StartsWith(keyWord, StringComparison.Ordinal);
        }

        private static int Compare(XlsxVarNameDef a, XlsxVarNameDef b)
        {
            int c = string.CompareOrdinal(a.name, b.name);
            if (c != 0) return c;
            c = a.sy.CompareTo(b.sy);
            if (c != 0) return c;
            return a.sx.CompareTo(b.sx);
        }

        /// <summary>
        /// Finds varNameDef (name and place) in the table; with createMode a missing one is
        /// added in its sorted place. Returns its index, or -1 when it is missing.
        /// </summary>
        internal int SearchVarNameNo(XlsxVarNameDef varNameDef, bool createMode)
        {
            int lo = 0;
            int hi = searchTable.Count - 1;
            while (lo <= hi)
            {
                int mid = (lo + hi) / 2;
                int c = Compare(searchTable[mid], varNameDef);
                if (c == 0)
                {
                    // a text box place has no position, so each one is kept
                    if (varNameDef.txtBoxId != 0 && createMode && !ReferenceEquals(searchTable[mid].txBody, varNameDef.txBody))
                    {
                        lo = mid + 1;
                        break;
                    }
                    return mid;
                }
                if (c < 0) lo = mid + 1; else hi = mid - 1;
            }
            if (!createMode)
            {
                return -1;
            }
            searchTable.Insert(lo, varNameDef);
            return lo;
        }

        /// <summary>
        /// The first index and the number of places of name.
        /// </summary>
        internal bool GetVarIndexPosition(string name, ref int startPos, ref int varCount)
        {
            startPos = -1;
            varCount = 0;
            if (string.IsNullOrEmpty(name))
            {
                return false;
            }
            for (int i = 0; i < searchTable.Count; i++)
            {
                if (string.CompareOrdinal(searchTable[i].name, name) == 0)
                {
                    if (startPos < 0) startPos = i;
                    varCount++;
                }
                else if (startPos >= 0)
                {
                    break;
                }
            }
            return startPos >= 0;
        }

        internal XlsxVarNameDef GetVarNameDef(int index)
        {
            if (index < 0 || index >= searchTable.Count)
            {
                return null;
            }
            return searchTable[index];
        }

        /// <summary>
        /// Moves the cell places after rows or columns were inserted or deleted (see
        /// FormulaCtrl.ChangeAddressXYW); a place in deleted cells is dropped.
        /// </summary>
        internal bool ChangeAddress(int baseX, int baseY, int deleteXCount, int deleteYCount, int moveXCount, int moveYCount)
        {
            bool changed = false;
            for (int i = searchTable.Count - 1; i >= 0; i--)
            {
                XlsxVarNameDef def = searchTable[i];
                if (def.txtBoxId != 0 || def.sx < 0 || def.sy < 0)
                {
                    continue;
                }
                int sx = def.sx, sy = def.sy, ex = def.sx, ey = def.sy;
                int status = FormulaCtrl.ChangeAddressXYW(baseX, baseY, deleteXCount, deleteYCount, moveXCount, moveYCount,
                    ref sx, ref sy, 3, ref ex, ref ey, 3, true);
                if (status == 2)
                {
                    searchTable.RemoveAt(i);
                    changed = true;
                }
                else if (status == 1)
                {
                    def.sx = sx;
                    def.sy = sy;
                    changed = true;
                }
            }
            if (changed)
            {
                searchTable.Sort(Compare);
            }
            return changed;
        }

        /// <summary>
        /// Copies every place into dst (a new table); the text bodies are still the source's and
        /// are replaced by the caller.
        /// </summary>
        internal void CopyTo(ref XlsxVarName dst)
        {
            if (dst == null)
            {
                dst = new XlsxVarName();
            }
            dst.searchTable = new List<XlsxVarNameDef>(searchTable.Count);
            foreach (XlsxVarNameDef def in searchTable)
            {
                dst.searchTable.Add(def.Clone());
            }
        }
    }
}
