using System;
using System.Collections.Generic;
using System.Text;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// Holds a formula (or a defined name's areas) split into plain text and cell references, so
    /// that the references can follow inserted, deleted and moved cells and renamed or copied
    /// sheets. The text is rebuilt from the parts by FlashString.
    ///
    /// Coordinates are 0-based (A1 is 0, 0). A reference without a sheet name belongs to the
    /// sheet of the formula (its sheetId, -1 for a defined name). Sheets are named by sheetId
    /// (the worksheet's ownSheetIndex).
    ///
    /// ChangeAddressXYW status: 0 no change, 1 address changed, 2 reference deleted.
    /// Its flags tell which coordinates are relative (bit 1 column, bit 2 row); a relative
    /// coordinate always follows, an absolute one only when absoluteChange is set.
    /// </summary>
    internal class FormulaCtrl
    {
        private const int STATUS_NO_CHANGE = 0;
        private const int STATUS_AREACHANGE = 1;
        private const int STATUS_DELETED = 2;

        private const int MAX_COL = 16384;
        private const int MAX_ROW = 1048576;

        /// <summary>
        /// Set when a reference was changed and the text must be rebuilt by FlashString.
        /// </summary>
        internal bool isModify = false;
        /// <summary>
        /// Set when the text could not be rebuilt.
        /// </summary>
        internal bool error = false;

        private List<object> tokens = new List<object>();
        private XlsxBookData bookData = null;
        private XlsxSheetData ownSheetData = null;
        private int ownSheetId = -1;
        private bool ownSheetSet = false;

        /// <summary>
        /// One reference of the formula.
        /// </summary>
        private class FormulaRef
        {
            internal string prefix = "";    // sheet part as written, with its '!' ("" for none)
            internal string sheetName;       // sheet name (unquoted), null for none
            internal int sheetId = -3;       // sheetId of the named sheet, -3 not looked up yet, -2 unknown
            internal bool external;          // other book or several sheets: never moved
            internal bool renamed;           // sheet renamed or changed: prefix is rebuilt
            internal int sx = -1, sy = -1, ex = -1, ey = -1;
            internal bool sxAbs, syAbs, exAbs, eyAbs;
            internal bool isRange;           // written with ':'
            internal bool deleted;
        }

        public FormulaCtrl()
        {
        }

        #region parse

        /// <summary>
        /// Splits formula into text and references. sheetData gives the sheet of the formula
        /// (null for a defined name) and, when bookData is null, the workbook.
        /// </summary>
        internal bool AnalysString(string formula, XlsxSheetData sheetData, XlsxBookData bookData)
        {
            tokens = new List<object>();
            isModify = false;
            error = false;
            // The sheet and the book are looked up when they are used: while a book is loaded,
            // the worksheet and the sheet list may not be complete yet.
            this.bookData = bookData;
            ownSheetData = sheetData;
            ownSheetId = -1;
            ownSheetSet = false;
            if (string.IsNullOrEmpty(formula))
            {
                return true;
            }

            StringBuilder text = new StringBuilder();
            int pos = 0;
            int len = formula.Length;
            while (pos < len)
            {
                char c = formula[pos];
                if (c == '"')
                {
                    // string literal, "" inside is an escaped quote
                    int end = pos + 1;
                    while (end < len)
                    {
                        if (formula[end] == '"')
                        {
                            if (end + 1 < len && formula[end + 1] == '"') { end += 2; continue; }
                            break;
                        }
                        end++;
                    }
                    end = Math.Min(end + 1, len);
                    text.Append(formula, pos, end - pos);
                    pos = end;
                    continue;
                }
                if (c == '#')
                {
                    // error literal such as #REF! or #N/A
                    int end = pos + 1;
                    while (end < len && (char.IsLetterOrDigit(formula[end]) || formula[end] == '/')) end++;
                    if (end < len && (formula[end] == '!' || formula[end] == '?')) end++;
                    text.Append(formula, pos, end - pos);
                    pos = end;
                    continue;
                }
                if (c == '\'')
                {
                    // quoted sheet name
                    int end = pos + 1;
                    StringBuilder name = new StringBuilder();
                    while (end < len)
                    {
                        if (formula[end] == '\'')
                        {
                            if (end + 1 < len && formula[end + 1] == '\'') { name.Append('\''); end += 2; continue; }
                            break;
                        }
                        name.Append(formula[end]);
                        end++;
                    }
                    if (end + 1 < len && formula[end + 1] == '!')
                    {
                        int refEnd;
                        FormulaRef r = ParseRef(formula, end + 2, out refEnd);
                        if (r != null)
                        {
                            FlushText(text);
                            SetSheet(r, formula.Substring(pos, end + 2 - pos), name.ToString());
                            tokens.Add(r);
                            pos = refEnd;
                            continue;
                        }
                    }
                    end = Math.Min(end + 1, len);
                    text.Append(formula, pos, end - pos);
                    pos = end;
                    continue;
                }
                if (c == '[')
                {
                    // external book index or structured reference: kept as text, and a sheet
                    // reference after it is never moved
                    int depth = 0;
                    int end = pos;
                    while (end < len)
                    {
                        if (formula[end] == '[') depth++;
                        else if (formula[end] == ']') { depth--; if (depth == 0) { end++; break; } }
                        end++;
                    }
                    int wordEnd = end;
                    while (wordEnd < len && IsWordChar(formula[wordEnd])) wordEnd++;
                    if (wordEnd > end && wordEnd < len && formula[wordEnd] == '!')
                    {
                        int refEnd;
                        FormulaRef r = ParseRef(formula, wordEnd + 1, out refEnd);
                        if (r != null)
                        {
                            FlushText(text);
                            r.prefix = formula.Substring(pos, wordEnd + 1 - pos);
                            r.sheetName = null;
                            r.sheetId = -2; r.external = true;
                            tokens.Add(r);
                            pos = refEnd;
                            continue;
                        }
                    }
                    text.Append(formula, pos, end - pos);
                    pos = end;
                    continue;
                }
                if (IsWordChar(c) || c == '$')
                {
                    // only at the start of a word: a preceding word character means this is the
                    // middle of a name
                    int wordEnd = pos;
                    while (wordEnd < len && (IsWordChar(formula[wordEnd]) || formula[wordEnd] == '$')) wordEnd++;
                    // sheet prefix: Name! or Name1:Name2! (3D, never moved)
                    if (wordEnd < len && formula[wordEnd] == '!' && formula[pos] != '$')
                    {
                        int refEnd;
                        FormulaRef r = ParseRef(formula, wordEnd + 1, out refEnd);
                        if (r != null)
                        {
                            FlushText(text);
                            SetSheet(r, formula.Substring(pos, wordEnd + 1 - pos), formula.Substring(pos, wordEnd - pos));
                            tokens.Add(r);
                            pos = refEnd;
                            continue;
                        }
                    }
                    if (wordEnd < len && formula[wordEnd] == ':')
                    {
                        int w2 = wordEnd + 1;
                        while (w2 < len && IsWordChar(formula[w2])) w2++;
                        if (w2 < len && formula[w2] == '!' && w2 > wordEnd + 1)
                        {
                            int refEnd;
                            FormulaRef r = ParseRef(formula, w2 + 1, out refEnd);
                            if (r != null)
                            {
                                FlushText(text);
                                r.prefix = formula.Substring(pos, w2 + 1 - pos);
                                r.sheetName = null;
                                r.sheetId = -2; r.external = true;
                                tokens.Add(r);
                                pos = refEnd;
                                continue;
                            }
                        }
                    }
                    {
                        int refEnd;
                        FormulaRef r = ParseRef(formula, pos, out refEnd);
                        if (r != null)
                        {
                            FlushText(text);
                            tokens.Add(r);
                            pos = refEnd;
                            continue;
                        }
                    }
                    // a number such as 1.5E+3 keeps its sign with it
                    text.Append(formula, pos, wordEnd - pos);
                    pos = wordEnd;
                    continue;
                }
                text.Append(c);
                pos++;
            }
            FlushText(text);
            return true;
        }

        private void FlushText(StringBuilder text)
        {
            if (text.Length > 0)
            {
                tokens.Add(text.ToString());
                text.Length = 0;
            }
        }

        private static bool IsWordChar(char c)
        {
            return char.IsLetterOrDigit(c) || c == '_' || c == '.' || c == '\\' || c > 0x7f;
        }

        private void SetSheet(FormulaRef r, string prefix, string name)
        {
            r.prefix = prefix;
            r.sheetName = name;
            r.sheetId = -3;
            r.external = name.IndexOf(':') >= 0;
        }

        private XlsxBookData Book()
        {
            if (bookData != null) return bookData;
            return ownSheetData != null ? ownSheetData.xlsxBookData : null;
        }

        private int OwnSheetId()
        {
            if (ownSheetSet) return ownSheetId;
            if (ownSheetData != null && ownSheetData.worksheet != null) return ownSheetData.worksheet.ownSheetIndex;
            return -1;
        }

        /// <summary>
        /// sheetId of the sheet a reference points into: the formula's own sheet when it names
        /// none, -2 when the named sheet is not in the book (or the reference is external).
        /// </summary>
        private int SheetIdOf(FormulaRef r)
        {
            if (r.external) return -2;
            if (r.sheetName == null) return OwnSheetId();
            if (r.sheetId == -3 || r.sheetId == -2)
            {
                XlsxBookData book = Book();
                XlsxSheetData sheet = book != null ? book.SelectSheet(r.sheetName) : null;
                if (sheet != null && sheet.worksheet != null && sheet.worksheet.ownSheetIndex >= 0)
                {
                    r.sheetId = sheet.worksheet.ownSheetIndex;
                }
                else
                {
                    return -2;
                }
            }
            return r.sheetId;
        }

        /// <summary>
        /// Reads a cell, range, column range or row range at pos. Returns null when the text there
        /// is no reference (a name, a function, a number).
        /// </summary>
        private static FormulaRef ParseRef(string s, int pos, out int end)
        {
            end = pos;
            FormulaRef r = new FormulaRef();
            int p = pos;
            int col1, row1;
            bool colAbs1, rowAbs1;
            int kind1 = ReadPart(s, ref p, out col1, out colAbs1, out row1, out rowAbs1);
            if (kind1 == 0)
            {
                return null;
            }
            if (p < s.Length && s[p] == ':')
            {
                int p2 = p + 1;
                int col2, row2;
                bool colAbs2, rowAbs2;
                int kind2 = ReadPart(s, ref p2, out col2, out colAbs2, out row2, out rowAbs2);
                if (kind2 == kind1 && !IsFollowChar(s, p2))
                {
                    r.isRange = true;
                    r.sx = col1; r.sxAbs = colAbs1; r.sy = row1; r.syAbs = rowAbs1;
                    r.ex = col2; r.exAbs = colAbs2; r.ey = row2; r.eyAbs = rowAbs2;
                    end = p2;
                    return r;
                }
            }
            // a lone column or row is no reference
            if (kind1 != 3 || IsFollowChar(s, p))
            {
                return null;
            }
            r.sx = r.ex = col1; r.sxAbs = r.exAbs = colAbs1;
            r.sy = r.ey = row1; r.syAbs = r.eyAbs = rowAbs1;
            end = p;
            return r;
        }

        private static bool IsFollowChar(string s, int p)
        {
            if (p >= s.Length) return false;
            char c = s[p];
            return IsWordChar(c) || c == '(' || c == '!' || c == '[' || c == '$';
        }

        /// <summary>
        /// Reads [$]letters[$]digits. Returns 1 column only, 2 row only, 3 cell, 0 nothing.
        /// </summary>
        private static int ReadPart(string s, ref int p, out int col, out bool colAbs, out int row, out bool rowAbs)
        {
            col = row = -1;
            colAbs = rowAbs = false;
            int q = p;
            bool abs = false;
            if (q < s.Length && s[q] == '$') { abs = true; q++; }
            int letters = 0;
            int c = 0;
            while (q < s.Length && letters < 4 && ((s[q] >= 'A' && s[q] <= 'Z') || (s[q] >= 'a' && s[q] <= 'z')))
            {
                c = c * 26 + (char.ToUpperInvariant(s[q]) - 'A' + 1);
                letters++;
                q++;
            }
            if (letters > 3 || c > MAX_COL)
            {
                return 0;
            }
            if (letters > 0)
            {
                col = c - 1;
                colAbs = abs;
                abs = false;
                if (q < s.Length && s[q] == '$') { abs = true; q++; }
            }
            int digits = 0;
            long rr = 0;
            while (q < s.Length && s[q] >= '0' && s[q] <= '9' && digits < 8)
            {
                rr = rr * 10 + (s[q] - '0');
                digits++;
                q++;
            }
            if (digits > 0)
            {
                if (rr < 1 || rr > MAX_ROW) return 0;
                row = (int)rr - 1;
                rowAbs = abs;
            }
            else if (abs && letters > 0)
            {
                return 0;       // "$A$" is no reference
            }
            if (letters == 0 && digits == 0) return 0;
            p = q;
            return (letters > 0 ? 1 : 0) | (digits > 0 ? 2 : 0);
        }

        #endregion

        #region rebuild

        /// <summary>
        /// Writes the formula text back from its parts when something was changed; s is left as it
        /// is otherwise.
        /// </summary>
        internal void FlashString(ref string s)
        {
            if (!isModify)
            {
                return;
            }
            error = false;
            StringBuilder sb = new StringBuilder();
            foreach (object token in tokens)
            {
                FormulaRef r = token as FormulaRef;
                if (r == null)
                {
                    sb.Append((string)token);
                    continue;
                }
                sb.Append(GetPrefix(r));
                if (r.deleted)
                {
                    sb.Append("#REF!");
                    continue;
                }
                sb.Append(RefText(r));
            }
            s = sb.ToString();
            isModify = false;
        }

        private string GetPrefix(FormulaRef r)
        {
            if (!r.renamed || r.sheetId < 0)
            {
                return r.prefix;
            }
            XlsxBookData book = Book();
            XlsxSheetData sheet = book != null ? book.SelectSheetBySheetId(r.sheetId) : null;
            if (sheet == null)
            {
                error = true;
                return r.prefix;
            }
            r.sheetName = sheet.name;
            r.prefix = QuoteSheetName(sheet.name) + "!";
            r.renamed = false;
            return r.prefix;
        }

        /// <summary>
        /// A sheet name as written in a formula: quoted (with ' doubled) unless it is a plain
        /// word that cannot be read as a cell or a number.
        /// </summary>
        internal static string QuoteSheetName(string name)
        {
            bool plain = name.Length > 0 && !char.IsDigit(name[0]);
            foreach (char c in name)
            {
                if (!(char.IsLetterOrDigit(c) || c == '_' || c == '.' || c > 0x7f))
                {
                    plain = false;
                    break;
                }
            }
            if (plain)
            {
                int p = 0;
                int col, row;
                bool ca, ra;
                int kind = ReadPart(name, ref p, out col, out ca, out row, out ra);
                if (kind != 0 && p == name.Length) plain = false;
                if (string.Compare(name, "TRUE", true) == 0 || string.Compare(name, "FALSE", true) == 0) plain = false;
            }
            return plain ? name : "'" + name.Replace("'", "''") + "'";
        }

        private static string RefText(FormulaRef r)
        {
            StringBuilder sb = new StringBuilder();
            AppendPart(sb, r.sx, r.sxAbs, r.sy, r.syAbs);
            if (r.isRange)
            {
                sb.Append(':');
                AppendPart(sb, r.ex, r.exAbs, r.ey, r.eyAbs);
            }
            return sb.ToString();
        }

        private static void AppendPart(StringBuilder sb, int col, bool colAbs, int row, bool rowAbs)
        {
            if (col >= 0)
            {
                if (colAbs) sb.Append('$');
                sb.Append(ColumnName(col));
            }
            if (row >= 0)
            {
                if (rowAbs) sb.Append('$');
                sb.Append(row + 1);
            }
        }

        internal static string ColumnName(int col)
        {
            string s = "";
            col++;
            while (col > 0)
            {
                int m = (col - 1) % 26;
                s = (char)('A' + m) + s;
                col = (col - 1) / 26;
            }
            return s;
        }

        #endregion

        #region address change

        /// <summary>
        /// Moves the references after cells of sheet targetSheetId were inserted (moveCount),
        /// deleted (deleteCount) at baseX/baseY, or, with absoluteChange false, after the formula
        /// itself was copied by (moveXCount, moveYCount). With absoluteChange only references into
        /// targetSheetId move, absolute ones too; without it every relative reference moves.
        /// Returns false when the formula had references and all of them were deleted.
        /// </summary>
        internal bool ChangeCtrlAddress(int targetSheetId, int baseX, int baseY, int deleteXCount, int deleteYCount, int moveXCount, int moveYCount, bool absoluteChange)
        {
            int refCount = 0;
            int deletedCount = 0;
            foreach (object token in tokens)
            {
                FormulaRef r = token as FormulaRef;
                if (r == null)
                {
                    continue;
                }
                refCount++;
                if (r.deleted)
                {
                    deletedCount++;
                    continue;
                }
                int refSheet = SheetIdOf(r);
                if (absoluteChange && (refSheet < 0 || refSheet != targetSheetId))
                {
                    continue;
                }
                int sx = r.sx, sy = r.sy, ex = r.ex, ey = r.ey;
                int sFlags = (r.sxAbs ? 0 : 1) | (r.syAbs ? 0 : 2);
                int eFlags = (r.exAbs ? 0 : 1) | (r.eyAbs ? 0 : 2);
                int status = ChangeAddressXYW(baseX, baseY, deleteXCount, deleteYCount, moveXCount, moveYCount,
                    ref sx, ref sy, sFlags, ref ex, ref ey, eFlags, absoluteChange);
                if (status == STATUS_DELETED)
                {
                    r.deleted = true;
                    deletedCount++;
                    isModify = true;
                }
                else if (status == STATUS_AREACHANGE)
                {
                    r.sx = sx; r.sy = sy; r.ex = ex; r.ey = ey;
                    isModify = true;
                }
            }
            return !(refCount > 0 && deletedCount == refCount);
        }

        /// <summary>
        /// Marks the references into sheet targetSheetId so that FlashString writes its current
        /// name. Returns true when there was one.
        /// </summary>
        internal bool ChangeSheetName(int targetSheetId)
        {
            bool found = false;
            foreach (object token in tokens)
            {
                FormulaRef r = token as FormulaRef;
                if (r != null && r.sheetName != null && !r.external && SheetIdOf(r) == targetSheetId && targetSheetId >= 0)
                {
                    r.renamed = true;
                    found = true;
                }
            }
            if (found)
            {
                isModify = true;
            }
            return found;
        }

        /// <summary>
        /// Gives the references that name a sheet the book no longer has (a renamed sheet's old
        /// name) the name sheetNameText, already written as in a formula.
        /// </summary>
        internal bool ChangeLostSheetName(string sheetNameText)
        {
            bool found = false;
            foreach (object token in tokens)
            {
                FormulaRef r = token as FormulaRef;
                if (r != null && r.sheetName != null && !r.external && SheetIdOf(r) == -2)
                {
                    r.prefix = sheetNameText + "!";
                    found = true;
                }
            }
            if (found)
            {
                isModify = true;
            }
            return found;
        }

        /// <summary>
        /// Points the references into sheet oldSheetId at sheet newSheetId (a copied sheet).
        /// </summary>
        internal bool ChangeSheetId(int oldSheetId, int newSheetId)
        {
            bool found = false;
            foreach (object token in tokens)
            {
                FormulaRef r = token as FormulaRef;
                if (r != null && r.sheetName != null && !r.external && SheetIdOf(r) == oldSheetId && oldSheetId >= 0)
                {
                    r.sheetId = newSheetId;
                    r.renamed = true;
                    found = true;
                }
            }
            if (OwnSheetId() == oldSheetId)
            {
                ownSheetId = newSheetId;
                ownSheetSet = true;
            }
            if (found)
            {
                isModify = true;
            }
            return found;
        }

        /// <summary>
        /// Moves the range text (such as a table's "A1:D10") like ChangeAddressXYW, every
        /// coordinate following. Returns the status and rewrites range when it changed.
        /// </summary>
        internal static int ChangeAddressRef(int baseX, int baseY, int deleteXCount, int deleteYCount, int moveXCount, int moveYCount, ref string range)
        {
            if (string.IsNullOrEmpty(range))
            {
                return STATUS_NO_CHANGE;
            }
            int end;
            FormulaRef r = ParseRef(range, 0, out end);
            if (r == null || end != range.Length)
            {
                return STATUS_NO_CHANGE;
            }
            int sx = r.sx, sy = r.sy, ex = r.ex, ey = r.ey;
            int status = ChangeAddressXYW(baseX, baseY, deleteXCount, deleteYCount, moveXCount, moveYCount,
                ref sx, ref sy, 3, ref ex, ref ey, 3, true);
            if (status == STATUS_AREACHANGE)
            {
                r.sx = sx; r.sy = sy; r.ex = ex; r.ey = ey;
                range = RefText(r);
            }
            return status;
        }

        /// <summary>
        /// Moves one area (sx, sy)-(ex, ey). Rows/columns deleteCount from base are removed and
        /// the ones after them move back; coordinates from base move by moveCount. A coordinate
        /// of -1 (whole row or column) stays. Returns 0 no change, 1 changed, 2 deleted.
        /// </summary>
        internal static int ChangeAddressXYW(int baseX, int baseY, int deleteXCount, int deleteYCount, int moveXCount, int moveYCount,
            ref int sx, ref int sy, int sFlags, ref int ex, ref int ey, int eFlags, bool absoluteChange)
        {
            bool msx = absoluteChange || (sFlags & 1) != 0;
            bool msy = absoluteChange || (sFlags & 2) != 0;
            bool mex = absoluteChange || (eFlags & 1) != 0;
            bool mey = absoluteChange || (eFlags & 2) != 0;
            int nsx = sx, nsy = sy, nex = ex, ney = ey;
            if (nex < 0 && nsx >= 0) nex = nsx;
            if (ney < 0 && nsy >= 0) ney = nsy;

            if (deleteXCount > 0 && nsx >= 0)
            {
                if (!DeleteAxis(ref nsx, ref nex, baseX, deleteXCount, msx, mex)) return STATUS_DELETED;
            }
            if (deleteYCount > 0 && nsy >= 0)
            {
                if (!DeleteAxis(ref nsy, ref ney, baseY, deleteYCount, msy, mey)) return STATUS_DELETED;
            }
            if (moveXCount != 0 && nsx >= 0)
            {
                if (!MoveAxis(ref nsx, ref nex, baseX, moveXCount, msx, mex, MAX_COL)) return STATUS_DELETED;
            }
            if (moveYCount != 0 && nsy >= 0)
            {
                if (!MoveAxis(ref nsy, ref ney, baseY, moveYCount, msy, mey, MAX_ROW)) return STATUS_DELETED;
            }
            if (ex < 0 && sx >= 0) nex = (nex == nsx) ? ex : nex;
            if (ey < 0 && sy >= 0) ney = (ney == nsy) ? ey : ney;
            if (nsx == sx && nsy == sy && nex == ex && ney == ey)
            {
                return STATUS_NO_CHANGE;
            }
            sx = nsx; sy = nsy; ex = nex; ey = ney;
            return STATUS_AREACHANGE;
        }

        private static bool DeleteAxis(ref int s, ref int e, int b, int count, bool ms, bool me)
        {
            int last = b + count - 1;
            int ns = s, ne = e;
            if (ms)
            {
                ns = s < b ? s : (s > last ? s - count : b);
            }
            if (me)
            {
                ne = e < b ? e : (e > last ? e - count : b - 1);
            }
            if (ms && me && s >= b && e <= last)
            {
                return false;
            }
            if (ne < ns)
            {
                return false;
            }
            s = ns;
            e = ne;
            return true;
        }

        private static bool MoveAxis(ref int s, ref int e, int b, int move, bool ms, bool me, int max)
        {
            int ns = (ms && s >= b) ? s + move : s;
            int ne = (me && e >= b) ? e + move : e;
            // a negative move deletes the cells it passes over: a coordinate from base that lands
            // before it was deleted, so the range shrinks, or is gone when both ends were
            bool sDeleted = move < 0 && ms && s >= b && ns < b;
            bool eDeleted = move < 0 && me && e >= b && ne < b;
            if (sDeleted && eDeleted) return false;
            if (sDeleted) ns = b;
            if (eDeleted) ne = b - 1;
            if (ns < 0 || ne < 0 || ns >= max || ne >= max)
            {
                return false;
            }
            if (ne < ns)
            {
                int t = ns; ns = ne; ne = t;
            }
            s = ns;
            e = ne;
            return true;
        }

        #endregion

        #region areas

        private FormulaRef GetRef(int areaNo, ref int count)
        {
            count = 0;
            FormulaRef found = null;
            foreach (object token in tokens)
            {
                FormulaRef r = token as FormulaRef;
                if (r == null) continue;
                if (count == areaNo) found = r;
                count++;
            }
            return found;
        }

        private int SheetOf(FormulaRef r)
        {
            return SheetIdOf(r);
        }

        /// <summary>
        /// The area areaNo (0-based) of the formula: count is the number of areas, sheetNo the
        /// sheetId, (sx, sy)-(ex, ey) its corners. A single cell gives -1 for its end, a whole
        /// column -1 for the rows and a whole row -1 for the columns.
        /// </summary>
        internal bool GetAreaAddress(int areaNo, ref int count, ref int sheetNo, ref int sx, ref int sy, ref int ex, ref int ey)
        {
            FormulaRef r = GetRef(areaNo, ref count);
            if (r == null || r.deleted)
            {
                return false;
            }
            sheetNo = SheetOf(r);
            sx = r.sx;
            sy = r.sy;
            ex = r.isRange ? r.ex : -1;
            ey = r.isRange ? r.ey : -1;
            return true;
        }

        /// <summary>
        /// The first area, as GetAreaAddress(0).
        /// </summary>
        internal bool GetFirstAddress(ref int sheetNo, ref int sx, ref int sy, ref int ex, ref int ey)
        {
            int count = 0;
            return GetAreaAddress(0, ref count, ref sheetNo, ref sx, ref sy, ref ex, ref ey);
        }

        /// <summary>
        /// Replaces area areaNo by (x, y)-(ex, ey) on sheet sheetNo, or with areaNo -1 adds it as
        /// a new area (absolute, after a ','). -1 for x/ex gives whole rows, for y/ey whole
        /// columns; an end of -1 or equal to the start gives a single cell.
        /// </summary>
        internal bool SetAreaAddress(int areaNo, int sheetNo, int x, int y, int ex, int ey)
        {
            FormulaRef r;
            if (areaNo < 0)
            {
                r = new FormulaRef();
                r.sxAbs = r.syAbs = r.exAbs = r.eyAbs = true;
                if (tokens.Count > 0)
                {
                    tokens.Add(",");
                }
                tokens.Add(r);
            }
            else
            {
                int count = 0;
                r = GetRef(areaNo, ref count);
                if (r == null)
                {
                    return false;
                }
                r.deleted = false;
            }
            if (sheetNo != SheetOf(r) || areaNo < 0)
            {
                r.sheetId = sheetNo;
                r.sheetName = "";
                r.external = false;
                r.renamed = true;
                if (sheetNo == OwnSheetId() && sheetNo >= 0 && areaNo >= 0 && r.prefix.Length == 0)
                {
                    r.sheetName = null;
                    r.renamed = false;
                }
            }
            if (x < 0 && ex < 0 && y < 0 && ey < 0)
            {
                return false;
            }
            bool single = (ex < 0 && ey < 0) || (ex == x && ey == y && x >= 0 && y >= 0);
            if (x < 0)
            {
                // whole rows
                r.sx = r.ex = -1;
                r.sy = y; r.ey = ey < 0 ? y : ey;
                r.isRange = true;
            }
            else if (y < 0)
            {
                // whole columns
                r.sy = r.ey = -1;
                r.sx = x; r.ex = ex < 0 ? x : ex;
                r.isRange = true;
            }
            else if (single)
            {
                r.sx = r.ex = x;
                r.sy = r.ey = y;
                r.isRange = false;
            }
            else
            {
                r.sx = x; r.sy = y;
                r.ex = ex < 0 ? x : ex;
                r.ey = ey < 0 ? y : ey;
                r.isRange = true;
            }
            isModify = true;
            return true;
        }

        /// <summary>
        /// Removes area areaNo together with the ',' that separates it from its neighbour.
        /// </summary>
        internal bool DelAreaAddress(int areaNo)
        {
            int count = 0;
            FormulaRef r = GetRef(areaNo, ref count);
            if (r == null)
            {
                return false;
            }
            int k = tokens.IndexOf(r);
            tokens.RemoveAt(k);
            if (k < tokens.Count && tokens[k] is string && ((string)tokens[k]).StartsWith(","))
            {
                string t = ((string)tokens[k]).Substring(1);
                if (t.Length == 0) tokens.RemoveAt(k); else tokens[k] = t;
            }
            else if (k > 0 && tokens[k - 1] is string && ((string)tokens[k - 1]).EndsWith(","))
            {
                string t = (string)tokens[k - 1];
                t = t.Substring(0, t.Length - 1);
                if (t.Length == 0) tokens.RemoveAt(k - 1); else tokens[k - 1] = t;
            }
            isModify = true;
            return true;
        }

        #endregion
    }
}
