/*
 * Turns a numeric or text value into display text by reading a spreadsheet-style number format,
 * and expands header and footer codes into styled text runs. FormatString first picks a format
 * section, by a bracketed condition, by sign and zero, or as the text section. It splits that
 * section into a '\0'-separated token buffer whose token starts are kept in a list. It then prints
 * the value as a fraction, as a date or time taken from a FormatDateTime instance, or as a plain
 * number built from a truncated 12- or 15-digit exponential string. The integer part is written
 * right to left into the tail of a buffer, moved to the front, and the decimal, exponent or
 * denominator part is appended left to right; results other than the empty string start with a
 * marker character telling numbers from text. FormatHeaderFooterString walks one &L, &C or &R
 * part, toggling style flags and filling in page, date and sheet fields, and returns a list of
 * TextInfo runs.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Text;

namespace JalvoRia.ExcelCreator
{
    /// <summary>
    /// All members are static; FormatString and FormatHeaderFooterString are the public entry
    /// points, and the other methods are helpers that they call.
    /// </summary>
    public class Format
    {
        /// <summary>
        /// Japanese place units indexed by decimal place: index 0 is the units place, 1 tens, and
        /// 4, 8 and 12 start the next four-digit groups. SetDBNum writes the first character of the
        /// entry for a digit's place, and an empty entry writes nothing.
        /// </summary>
        static string[] ssPlace1 = { "", "十", "百", "千", "万", "十", "百", "千", "億", "十", "百", "千", "兆", "十", "百", "千" };
        /// <summary>
        /// Same places as ssPlace1 in the formal character set; SetDBNum chooses it when dbNum is
        /// 2.
        /// </summary>
        static string[] ssPlace2 = { "", "拾", "百", "阡", "萬", "拾", "百", "阡", "億", "拾", "百", "阡", "兆", "拾", "百", "阡" };
        /// <summary>
        /// Digit characters indexed by digit value for dbNum 1. SetDBNum and SetDBNum3 index these
        /// tables with a digit minus '0', so only indices 0 to 9 are reached.
        /// </summary>
        static string[] ssNum1 = { "〇", "一", "二", "三", "四", "五", "六", "七", "八", "九", "十" };
        static string[] ssNum2 = { "〇", "壱", "弐", "参", "四", "伍", "六", "七", "八", "九", "拾" };
        /// <summary>
        /// Full-width digits 0 to 9. SetDBNum3 uses them when dbNum is 0, and SetDBNum uses them as
        /// its default table.
        /// </summary>
        static string[] ssNum3 = { "０", "１", "２", "３", "４", "５", "６", "７", "８", "９" };

        /// <summary>
        /// Maps bracketed color tokens to the number stored in the color argument. Names are
        /// compared case-insensitively with the whole token including its brackets, so "[red]"
        /// matches "[Red]". The eight named colors give the same numbers, 8 to 15, as [Color1] to
        /// [Color8].
        /// </summary>
        static ColorTable[] colorTable =
        {
            new ColorTable("[Black]", 8),      new ColorTable("[White]", 9),     new ColorTable("[Red]", 10),      new ColorTable("[Green]", 11),
            new ColorTable("[Blue]", 12),      new ColorTable("[Yellow]", 13),   new ColorTable("[Magenta]", 14),  new ColorTable("[Cyan]", 15),
            new ColorTable("[Color1]", 8),     new ColorTable("[Color2]", 9),    new ColorTable("[Color3]", 10),   new ColorTable("[Color4]", 11),

            new ColorTable("[Color5]", 12),    new ColorTable("[Color6]", 13),   new ColorTable("[Color7]", 14),   new ColorTable("[Color8]", 15),   new ColorTable("[Color9]", 16),
            new ColorTable("[Color10]", 17),   new ColorTable("[Color11]", 18),  new ColorTable("[Color12]", 19),  new ColorTable("[Color13]", 20),  new ColorTable("[Color14]", 21),

            new ColorTable("[Color15]", 22),   new ColorTable("[Color16]", 23),  new ColorTable("[Color17]", 24),  new ColorTable("[Color18]", 25),  new ColorTable("[Color19]", 26),
            new ColorTable("[Color20]", 27),   new ColorTable("[Color21]", 28),  new ColorTable("[Color22]", 29),  new ColorTable("[Color23]", 30),  new ColorTable("[Color24]", 31),

            new ColorTable("[Color25]", 32),   new ColorTable("[Color26]", 33),  new ColorTable("[Color27]", 34),  new ColorTable("[Color28]", 35),  new ColorTable("[Color29]", 36),
            new ColorTable("[Color30]", 37),   new ColorTable("[Color31]", 38),  new ColorTable("[Color32]", 39),  new ColorTable("[Color33]", 40),  new ColorTable("[Color34]", 41),

            new ColorTable("[Color35]", 42),   new ColorTable("[Color36]", 43),  new ColorTable("[Color37]", 44),  new ColorTable("[Color38]", 45),  new ColorTable("[Color39]", 46),
            new ColorTable("[Color40]", 47),   new ColorTable("[Color41]", 48),  new ColorTable("[Color42]", 49),  new ColorTable("[Color43]", 50),  new ColorTable("[Color44]", 51),

            new ColorTable("[Color45]", 52),   new ColorTable("[Color46]", 53),  new ColorTable("[Color47]", 54),  new ColorTable("[Color48]", 55),  new ColorTable("[Color49]", 56),
            new ColorTable("[Color50]", 57),   new ColorTable("[Color51]", 58),  new ColorTable("[Color52]", 59),  new ColorTable("[Color53]", 60),  new ColorTable("[Color54]", 61),

            new ColorTable("[Color55]", 62),  new ColorTable("[Color56]", 63),
        };

        /// <summary>
        /// The marker written as the first character of a numeric result; TYPE_STR marks a text
        /// result.
        /// </summary>
        const byte TYPE_NUM = 1;
        const byte TYPE_STR = 2;
        const byte TYPE_SPC = 3;
        /// <summary>
        /// Written just before the character that follows '*' in the format, so the output carries
        /// the fill character behind this mark.
        /// </summary>
        const byte TYPE_REP = 4;
        const byte TYPE_COLOR = 5;
        const byte TYPE_FONTSTYLE = 6;
        const byte TYPE_XSNORMAL = 0;
        /// <summary>
        /// Bit flags combined in a header or footer run's fontStyle; each style code toggles its
        /// own bit by subtracting it when it is set and adding it when it is clear.
        /// </summary>
        const byte TYPE_XSBOLD = 1;
        const byte TYPE_XSITALIC = 2;
        const byte TYPE_XSSTRIKE = 4;
        const byte TYPE_XSUP = 8;
        const byte TYPE_XSDOWN = 16;
        const byte TYPE_FONTULINE = 7;
        /// <summary>
        /// Underline kinds stored in fontULine; &amp;U and &amp;E each switch between their own
        /// kind and none.
        /// </summary>
        const byte TYPE_FUNONE = 0;
        const byte TYPE_FUNORMAL = 1;
        const byte TYPE_FUDOUBLE = 2;
        const byte TYPE_FONTNAME = 8;
        const byte TYPE_FONTPOINT = 9;

        const byte TYPE_CR = 13;
        const byte TYPE_LF = 10;
        /// <summary>
        /// Written before the color number in the output for a color plus General format.
        /// </summary>
        const byte TYPE_PAL = 11;
        /// <summary>
        /// Size of the token buffer ach and of the output buffer ach3; output is built backwards
        /// from the last slot of ach3.
        /// </summary>
        const int _MAX_STRING = 32768;

        /// <summary>
        /// The first character of sourceString sets the mode: 0x01 (TYPE_NUM) formats dblValue as a
        /// number, and any other character formats sourceString as text. color receives the number
        /// of a matched color token, and doubleMode keeps 15 significant digits instead of 12. The
        /// steps depend on each other's results and run in this order: choose a section, tokenize
        /// it, pick the fraction, date or number path, scale and round, build the digit string,
        /// write the integer part right to left, then append the tail left to right.
        /// </summary>
        public static string FormatString(string sourceString, double dblValue, string sourceFormat, int formatNo, ref int color, bool doubleMode)
        {
            // A null value returns an empty result before any format parsing.
            if (sourceString == null)
            {
                return "";

            }


            // Holds the date parts set by SetDate on the date path; the date and time tokens,
            // AM/PM, weekday and elapsed-time cases read its internal fields.
            FormatDateTime fnDate = new FormatDateTime();

            // Keeps the unscaled and unrounded input. Later tests on sign, zero and magnitude use
            // it because dblValue is changed by thousands scaling, percent, rounding and negation.
            var orgValue = dblValue;

            int i, j, k, hosei, p;
            string str, tmp;
            bool bFraction = false;
            bool bLCode = false;
            bool bHalfSpc = false;
            bool bSlash = false;
            bool bp = false;
            bool bInvalid = false;
            // [$-F800]、[$-F400]がついている場合の特殊対応
            if (String.Compare(sourceFormat, "[$-F800]dddd\\,\\ mmmm\\ dd\\,\\ yyyy") == 0)
            {
                // Only these two exact format strings are replaced by simpler ones before parsing;
                // other formats that contain the same tags are left unchanged.
                sourceFormat = "yyyy\"年\"m\"月\"d\"日\";@";
            }
            if (String.Compare(sourceFormat, "[$-F400]h:mm:ss\\ AM/PM") == 0)
            {
                sourceFormat = "h:mm:ss;@";
            }
            char ch, chd;
            int dbNum = 0;

            // DBNum applies only to numbers: dbNum 1 and 2 select the DBNum1 and DBNum2 numeral
            // sets, and 3 stands for any other DBNum tag.
            if ((sourceString[0] == 0x01) && sourceFormat.IndexOf("DBNum") >= 0)
            {
                dbNum = 3;
                if (sourceFormat.Contains("DBNum1"))
                {
                    dbNum = 1;
                }
                else if (sourceFormat.Contains("DBNum2"))
                {
                    dbNum = 2;
                }
            }


            string sf;
            List<string> astrSection = new List<string>();
            if (dbNum == 0)
            {
                sf = sourceFormat;
            }
            else
            {
                // The prefix is cut at a fixed length, so the DBNum tag must come first. Cutting
                // 16 characters drops an 8-character tag plus "[$-FFFF]" and also turns DBNum off.
                // Cutting 15 drops the tag plus a 7-character locale tag, and cutting 8 drops the
                // tag alone, so "[DBNum1]0" leaves "0".
                if (sourceFormat.Contains("[$-FFFF]"))
                {
                    sf = sourceFormat.Substring(16);
                    dbNum = 0;
                }
                else
                {
                    if (sourceFormat.Contains("[$-"))
                    {
                        sf = sourceFormat.Substring(15);
                    }
                    else
                    {
                        sf = sourceFormat.Substring(8);
                    }
                }
            }

            // Set only when a numeric format is a color token plus General; it makes the no-token
            // output carry TYPE_PAL followed by this number.
            short halfHeightColor = 0;

            bool GeneralFlg = false;
            int fd = sf.IndexOf("General");
            if (fd >= 0)
            {

                GeneralFlg = true;
                // Removing "General" keeps whatever surrounds it. "[Red]General" becomes "[Red]",
                // which matches the color table, so the format is emptied and the value is printed
                // through the no-token path with that color.
                sf = sf.Remove(fd, 7);
                // 一個目のセションであり、色があれば
                if (sourceString[0] == 0x01)
                {
                    for (j = 0; j < colorTable.Length; j++)
                    {
                        if (String.Compare(colorTable[j].colorName, sf, true) == 0)
                        {
                            // 色を設定
                            halfHeightColor = colorTable[j].color;
                            break;
                        }
                    }
                    if (halfHeightColor != 0)
                    {
                        sf = "";
                    }

                }
                else
                {
                    // For text, '@' is appended so that the section prints the text itself.
                    if (dbNum == 0)
                        sf = sf + "@";
                }
            }


            // bStr tracks whether the scan is inside quotes, so ';' and '@' inside literals
            // neither split sections nor mark them. dp becomes the 1-based number of the last
            // section that holds an '@'.
            bool bStr = false;
            bool bSect = false;
            int dp = 0;
            // astrSection starts with the whole format. Each ';' replaces the last entry with the
            // text before it and appends the rest, so "0;-0;\"z\";@" gives four sections with dp
            // 4.
            astrSection.Add(sf);

            str = sf;
            i = 0;
            j = 0;
            for (p = 0; p < str.Length; p++)
            {
                if (str[p] == '\"')
                    bStr = !bStr;
                if (!bStr)
                {
                    if (str[p] == '@')
                        dp = astrSection.Count;
                    if (str[p] == ';')
                    {
                        astrSection[astrSection.Count - 1] = (str.Substring(i, p - i));
                        astrSection.Add(str.Substring(p + 1));
                        i = p + 1;
                    }
                }
            }
            // -1 means no section has been chosen yet; a matching condition sets it, and otherwise
            // the sign, zero and text rules below set it.
            int sec = -1;

            // 条件付きセクションの選択
            if (sf.Length != 0 && astrSection[0].Length != 0 && astrSection[0][0] == '[' && sourceString[0] == 0x01)
            {
                int p1;
                // Sections are tried in order. A section without any condition is passed over, and
                // when no condition holds the last section is used, so 50 with
                // "[<0]..;[>100]..;0.0" falls through to the third section. "[<=" and "[>=" must
                // be tested before "[<" and "[>" because the shorter tags also match inside the
                // longer ones.
                for (p1 = 0; p1 < (int)astrSection.Count; p1++)
                {
                    fd = astrSection[p1].IndexOf("[<=");
                    if (fd >= 0)
                    {
                        bSect = true;
                        // GetDoubleString keeps the digits and points up to ']', so "[<=100]0"
                        // compares the value against 100.
                        str = GetDoubleString(astrSection[p1].Substring(fd + 3));
                        if (dblValue <= Double.Parse(str))
                            break;
                        continue;
                    }
                    fd = astrSection[p1].IndexOf("[>=");
                    if (fd >= 0)
                    {
                        bSect = true;
                        str = GetDoubleString(astrSection[p1].Substring(fd + 3));
                        if (dblValue >= Double.Parse(str))
                            break;
                        continue;
                    }
                    fd = astrSection[p1].IndexOf("[<");
                    if (fd >= 0)
                    {
                        bSect = true;
                        str = GetDoubleString(astrSection[p1].Substring(fd + 2));
                        if (dblValue < Double.Parse(str))
                            break;
                        continue;
                    }
                    fd = astrSection[p1].IndexOf("[>");
                    if (fd >= 0)
                    {
                        bSect = true;
                        str = GetDoubleString(astrSection[p1].Substring(fd + 2));
                        if (dblValue > Double.Parse(str))
                            break;
                        continue;
                    }
                    fd = astrSection[p1].IndexOf("[=");
                    if (fd >= 0)
                    {
                        bSect = true;
                        str = GetDoubleString(astrSection[p1].Substring(fd + 2));
                        if (dblValue == Double.Parse(str))
                            break;
                        continue;
                    }
                }
                if (bSect)
                {
                    sec = (p1 < (int)astrSection.Count) ? p1 : (int)astrSection.Count - 1;
                }
            }

            // 条件なしの場合
            if (sec == -1)
            {

                // Without a matching condition, numbers use section 1 when negative and section 2
                // when zero, if those sections exist, and section 0 otherwise; text uses the
                // section that holds '@', or section 3.
                sec = 0;
                if (sourceString[0] == 0x01)
                {
                    if (dblValue < 0)
                    {
                        // With a single section a negative value stays in section 0 and keeps its
                        // minus sign. With two or more it moves to section 1, where it is negated
                        // further down so that the format supplies any sign.
                        sec = (astrSection.Count <= 1) ? 0 : 1;
                    }
                    if (dblValue == 0)
                    {
                        sec = (astrSection.Count <= 2) ? 0 : 2;
                    }
                }
                else    //文字列
                {
                    sec = (dp != 0) ? dp - 1 : 3;
                    // With fewer than four sections the list is padded and section 3 becomes "@",
                    // so text given a numbers-only format still prints the text. If an earlier
                    // section held '@', sec already points there instead.
                    if (astrSection.Count <= 3)
                    {
                        for (int p1 = (int)astrSection.Count; p1 <= 3; p1++)
                        {
                            astrSection.Add("");
                        }
                        astrSection[3] = "@";
                    }
                }
            }


            // k1 counts integer placeholders, k2 the exponent digits, k3 the write position in
            // ach3, and delim the nesting of quotes and brackets during tokenizing.
            int k1 = 0, k2 = 0, k3 = 0, delim = 0;

            // ik, ikd and ii are token indices, not character indices, of '/', '.' and 'E'.
            // iDenoChk is 0 before any code is classified, -1 once a digit placeholder comes
            // first, and 1 once a date, time or elapsed-time code is found.
            int ik = -1, ikd = -1, ii = -1, iDenoChk = 0;
            bool fDec = false, fPer = false;
            bool fYCode = false;
            bool bH = false;
            bool bElapsed = false;

            // ach holds the section's characters with a '\0' after each token. aList holds the
            // start of each token, so the length of token i is aList[i+1] - aList[i] - 1.
            char[] ach = new char[_MAX_STRING];
            List<int> aList = new List<int>();
            // aList starts with 0 for the first token. After tokenizing, its last two entries are
            // the start of an empty trailing token and str.Length, so the tokens are 0 to
            // aList.Count - 3 and a count of 2 means the section has no tokens.
            aList.Add(0);

            // dp is reused here: from now on it is 1 only when the chosen section contains '@'
            // outside quotes and brackets.
            dp = 0;
            str = astrSection[sec];
            k = 0;
            j = 0;
            // Each character is copied first, and a terminator follows it unless it belongs with
            // the next character. This way repeated date letters, quoted text, bracket tags,
            // escapes and multi-digit numbers each become a single token.
            for (i = 0; i < str.Length; i++)
            {
                ach[k++] = str[i];
                // A quoted literal stays one token with its quotes, so "\"kg\"" is a token of
                // length 4.
                if (str[i] == '\"')
                    delim = (delim != 0) ? 0 : 1;
                if (str[i] == '[')
                    delim++;
                if (str[i] == ']')
                {
                    if ((i + 1 <= str.Length) || str[i + 1] != '\"')
                        delim--;
                    // A bracket tag that ends the section closes the last token here, and if an
                    // elapsed-time code was seen the format is marked as a date or time format.
                    if (delim == 0 && i + 1 == str.Length)
                    {
                        if (bElapsed)
                            iDenoChk = 1;
                        ach[k] = '\0';
                        k++;
                        aList.Add(k);
                        break;
                    }
                }

                // Inside brackets the loop looks ahead for elapsed-time tags such as [h], [mm] or
                // [ss], which set bElapsed. An H also sets bH, so that a following m is read as
                // minutes.
                if (delim != 0 && i + 1 < str.Length)
                {

                    chd = str[i + 1];
                    if (char.IsLetter(str[i + 1]))
                    {
                        chd = (char)(char.ToUpper(str[i + 1]));
                    }
                    if (chd == 'H')
                    {
                        bH = true;
                        bElapsed = true;
                    }
                    if ((chd == 'M' || chd == 'S') && (i + 2) < str.Length)
                    {
                        var fastid = str[i + 2];
                        if (char.IsLetter(str[i + 2]))
                            fastid = char.ToUpper(str[i + 2]);
                        if (chd == 'M' && fastid == 'M' || chd == 'M' && fastid == ']' || chd == 'S' && fastid == 'S' || chd == 'S' && fastid == ']')
                            bElapsed = true;
                    }
                }
                else
                {
                    ch = str[i];
                    if (char.IsLetter(str[i]))
                    {
                        ch = (char)(char.ToUpper(str[i]));
                    }
                    // '@' marks the section for text output, which later selects TYPE_STR as the
                    // marker.
                    if (ch == '@')
                    {
                        dp = 1;
                    }
                    if (ch == ',')
                    {
                        bLCode = true;
                    }
                    if (ch == '%')
                    {
                        fPer = true;
                    }
                    if (ch == '.')
                    {
                        // aList.Count - 1 is the index of the token now being built, so these
                        // three record token positions.
                        ikd = aList.Count - 1;
                    }
                    if (ch == '/')
                    {
                        ik = aList.Count - 1;
                    }

                    if (ch == 'E')
                    {
                        ii = aList.Count - 1;
                    }


                    // Only the first kind of code seen counts: a digit placeholder before any date
                    // letter sets -1, which keeps later letters such as E out of date handling.
                    if (ch == '0' || ch == '?' || ch == '#')
                        iDenoChk = (iDenoChk == 0) ? -1 : iDenoChk;
                    // A digit from 1 to 9 pulls the digits after it into the same token, such as
                    // the fixed denominator "16" in "?/16".
                    if (ch >= '1' && ch <= '9')
                    {
                        ++i;
                        for (; i < str.Length; i++)
                        {
                            if (str[i] < '0' || str[i] > '9')
                                break;
                            ach[k] = str[i];
                            ++k;

                        }
                        --i;
                    }
                    //hh - A/Pが二重記述される場合の対応
                    if (ch == 'A' && ((i + 1) < str.Length))
                    {

                        // AM/PM and A/P are absorbed whole into one token and switch the hours to
                        // 12-hour form. An 'a' followed by another 'a', as in "aaa", continues the
                        // token so the repeated letters merge.
                        chd = str[i + 1];

                        if (char.IsLetter(str[i + 1]))
                        {
                            chd = (char)(char.ToUpper(str[i + 1]));
                        }
                        if (chd == 'M' && ((i + 4) < str.Length))
                        {
                            if (str[i + 2] == '/' && (char.ToUpper(str[i + 3]) == 'P') && (char.ToUpper(str[i + 4]) == 'M'))
                            {
                                ach[k++] = str[++i];
                                ach[k++] = str[++i];
                                ach[k++] = str[++i];
                                ach[k++] = str[++i];
                                bp = true;
                            }
                        }
                        else if (chd == '/' && ((i + 2) < str.Length))
                        {
                            var fastid = str[i + 2];
                            if (char.IsLetter(str[i + 2]))
                            {
                                fastid = (char)(char.ToUpper(str[i + 2]));
                            }
                            if (fastid == 'P')
                            {
                                ach[k++] = str[++i];
                                ach[k++] = str[++i];
                                bp = true;
                            }

                        }

                        if (ch == chd)
                        {
                            continue;
                        }
                    }

                    // Date letters are only interpreted when no digit placeholder came before
                    // them.
                    if (iDenoChk >= 0)
                    {
                        if (ch == 'H')
                            bH = true;
                        if (ch == 'M')
                        {
                            // An M means minutes when an H came before it, or when an S follows
                            // before any Y, D or H. So the m in "yy/mm/dd" stays a month and the m
                            // in "mm:ss" becomes minutes.
                            var rest = str.Substring(i + 1);
                            for (int n = 0; n < rest.Length; n++)
                            {

                                var chnext = rest[n];
                                if (char.IsLetter(rest[n]))
                                {
                                    chnext = (char)(char.ToUpper(rest[n]));
                                }
                                if (chnext == 'Y' || chnext == 'D' || chnext == 'H')
                                    break;
                                if (chnext == 'S')
                                {
                                    bH = true;
                                    break;
                                }
                            }
                            // Minutes are stored as 'N'. k steps back over the M already copied,
                            // each M in the run is written as N, and i backs up so the loop's
                            // increment lands after the run. bH is cleared so that the next M is
                            // judged again.
                            if (bH)
                            {
                                ch = 'N';
                                k--;
                                for (; i < str.Length; i++)
                                {
                                    var chnext = str[i];

                                    if (char.IsLetter(str[i]))
                                    {
                                        chnext = (char)(char.ToUpper(str[i]));
                                    }
                                    if (chnext != 'M')
                                        break;
                                    ach[k] = ch;
                                    k++;
                                }
                                bH = false;
                                i--;
                            }
                        }
                        // A date letter switches the whole section to date and time output. A
                        // repeat of the same letter continues the token, so "yyyy" becomes one
                        // token of length 4.
                        if (ch == 'G' || ch == 'E' || ch == 'N' || ch == 'Y' || ch == 'M' || ch == 'D' || ch == 'H' || ch == 'S')
                        {
                            iDenoChk = 1;
                            if (i + 1 < str.Length)
                            {

                                var chnext = str[i + 1];
                                if (char.IsLetter(str[i + 1]))
                                {
                                    chnext = (char)(char.ToUpper(str[i + 1]));
                                }
                                if (ch == chnext)
                                {
                                    continue;
                                }
                            }
                        }
                    }
                    else if (ch == 'E')
                    {
                        // After a digit placeholder, E is joined with the next character into one
                        // token, such as "E+" in "0.00E+00".
                        continue;
                    }
                    // Escape, fill and space codes keep the character after them in the same
                    // token.
                    if (str[i] != '\\' && str[i] != '*' && str[i] != '_')
                    {
                        ach[k++] = '\0';
                        aList.Add(k);
                    }

                }
            }
            aList.Add(str.Length);


            // hosu is the number of denominator digits, idx the denominator and ep the numerator;
            // decDigit counts decimal placeholders.
            int hosu = 0, decDigit = 0, idx = 0, ep = 0;
            // 分数のフォーマット
            if (iDenoChk != 1 && ik != -1)
            {

                // Walking left from '/', the placeholders next to it form the numerator, and ikd
                // is moved to the first of them. Placeholders further left are counted in k1 as
                // the integer part.
                for (k = ik - 1; k >= 0; k--)
                {
                    if (ach[aList[k]] != '0' && ach[aList[k]] != '#' && ach[aList[k]] != '?')
                        break;
                }

                ikd = k + 1;
                for (; k >= 0; k--)
                {
                    if (ach[aList[k]] == '0' || ach[aList[k]] == '#' || ach[aList[k]] == '?')
                        ++k1;
                }

                // A token of digits 1 to 9 after '/' is a fixed denominator, and its length
                // becomes hosu; otherwise each placeholder adds one to hosu.
                for (k = ik + 1; k < aList.Count - 1; k++)
                {
                    if (ach[aList[k]] >= '1' && ach[aList[k]] <= '9')
                    {
                        str = new string(ach, aList[k], aList[k + 1] - aList[k]);
                        idx = int.Parse(str);
                        hosu = aList[k + 1] - aList[k];
                        break;
                    }
                    if (ach[aList[k]] != '0' && ach[aList[k]] != '#' && ach[aList[k]] != '?')
                        break;
                    ++hosu;
                }
                // Only the magnitude of the fractional part is converted: both 2.25 and -2.25 give
                // 0.25.
                var fixed_dblvalue = 0.0;
                if (dblValue >= 0)
                {
                    fixed_dblvalue = (double)dblValue - Math.Floor(dblValue);
                }
                else
                {
                    fixed_dblvalue = -(dblValue - Math.Ceiling(dblValue));
                }
                // A fixed denominator rounds the numerator: 0.3 with "/16" gives 4.8 + 0.5,
                // truncated to 5, so 5/16.
                if (idx != 0)
                {
                    ep = (int)(idx * fixed_dblvalue + 0.5);
                }
                else
                {
                    // One to three placeholder digits search through GetFraction for the closest
                    // denominator with that many digits.
                    if (hosu >= 1 && hosu <= 3)
                    {
                        GetFraction(fixed_dblvalue, hosu, ref idx, ref ep);
                    }
                    else
                    {
                        // With no placeholder digits or more than three, the fraction is scaled to
                        // 10^hosu * 100 and reduced by its greatest common divisor, and it is
                        // adjusted once more when the reduced denominator equals 10^hosu.
                        var i2 = (int)Math.Pow(10, hosu) * 100;
                        fixed_dblvalue = fixed_dblvalue + Math.Pow(10, -hosu) * 0.5;
                        if (fixed_dblvalue > Math.Pow(10, -hosu))
                        {
                            idx = (int)(fixed_dblvalue * i2);
                            int gcd = GetGCD(idx, i2);
                            if (gcd != 0)
                            {
                                ep = idx / gcd;
                                idx = i2 / gcd;
                            }
                            if (i2 == idx * 100)
                            {
                                ep--;
                                idx--;
                                gcd = GetGCD(idx, ep);
                                if (gcd != 0)
                                {
                                    ep /= gcd;
                                    idx /= gcd;
                                }
                            }
                        }
                    }
                }
            }
            else if (iDenoChk == 1)
            {
                // On the date path, a value that SetDate rejects stops all integer-part output.
                // Fraction, decimal, exponent and percent handling are switched off here, so '/'
                // and '.' print as literal separators.
                if (!fnDate.SetDate(dblValue))
                {
                    bInvalid = true;
                }
                ikd = ik = ii = -1;
                fPer = false;
            }
            else
            {
                // Tokens are scanned right to left. Commas count toward thousands only while no
                // placeholder has been passed, so only trailing commas scale: "#,##0," divides by
                // 1000. An E token moves the digits counted so far into k2 as exponent digits and
                // restarts the count. Placeholders right of the '.' token count as decimals, and
                // the others count in k1.
                int thousands = 0;
                for (k = (int)aList.Count - 3; k >= 0; k--)
                {
                    if (ach[aList[k]] == ',' && decDigit == 0 && k1 == 0)
                        thousands++;
                    if (ach[aList[k]] == 'E' || ach[aList[k]] == 'e')
                    {
                        k2 = decDigit;
                        decDigit = k1 = 0;
                    }
                    if (ach[aList[k]] == '0' || ach[aList[k]] == '#' || ach[aList[k]] == '?')
                    {
                        if (ikd != -1 && k > ikd)
                            ++decDigit;
                        else
                            ++k1;
                    }
                }
                if (thousands != 0)
                {
                    dblValue /= Math.Pow(1000.0, thousands);
                }
            }

            // Percent is applied after thousands scaling, so 0.125 with "0.0%" becomes 12.5 before
            // rounding.
            if (fPer)
                dblValue *= 100.0;


            // Adds half a unit of the last shown decimal, away from zero, because the digit string
            // is later truncated rather than rounded: 1.25 with "0.0" becomes 1.3. Fractions,
            // exponents, General, non-numbers and empty sections skip this step.
            if (dblValue != 0 && sec != dp - 1 && ik == -1 && ii == -1 && sourceString[0] == 1 && aList.Count > 2 && !GeneralFlg)
                dblValue = dblValue + Math.Pow(0.1, decDigit) * ((dblValue < 0 ? -0.5 : 0.5));

            // A negative value that reached section 1 by its sign alone is printed as its
            // magnitude; a section chosen by a condition keeps the sign.
            if (!bSect && sec == 1)
                dblValue = -dblValue;


            // The value is written in .NET exponential form and the last mantissa digit is
            // removed, leaving 12 significant digits, or 15 in doubleMode: 1234.5 gives
            // "1.234500000000e+003" and then "1.23450000000e+003". A minus sign shifts the removed
            // index by one.
            if (!doubleMode)
            {
                tmp = string.Format("{0:e12}", dblValue);

                if (dblValue < 0)
                {
                    tmp = tmp.Remove(14, 1);
                }
                else
                {
                    tmp = tmp.Remove(13, 1);
                }
            }
            else
            {
                tmp = string.Format("{0:e15}", dblValue);

                if (dblValue < 0)
                {
                    tmp = tmp.Remove(17, 1);
                }
                else
                {
                    tmp = tmp.Remove(16, 1);
                }
            }

            // sou is the decimal exponent, 3 for 1234.5; an exponent outside -99 to 99 is treated
            // as 0.
            hosei = tmp.IndexOf("e") + 1;
            int sou;
            int.TryParse(tmp.Substring(hosei), out sou);
            if (sou > 99 || sou < -99)
            {
                sou = 0;
            }

            // 指数関数
            int w = 0;
            if (ii != -1)
            {
                // w is the exponent rounded down to a multiple of the integer placeholder count,
                // and sou keeps the shift left over for the mantissa. With k1 = 3, an exponent of
                // 4 gives w 3 and sou 1, and -4 gives w -6 and sou 2. Half a unit of the last
                // shown mantissa digit is then added and the value is reformatted.
                w = ((sou < 0) ? sou - (k1 - 1) : sou) / k1 * k1;
                sou -= w;
                if (dblValue != 0)
                    dblValue += Math.Pow(10, w - decDigit) * ((dblValue < 0 ? -0.5 : 0.5));
                tmp = string.Format("{0:e12}", dblValue);
            }


            // A section with no tokens, not General, shows nothing for text, or for zero in a
            // section other than the first. The ii range check then picks a short E form.
            if (aList.Count == 2 && dbNum == 0 && !GeneralFlg)
            {
                if (sourceString[0] != 0x01 || orgValue == 0 && sec != 0)
                {
                    return "";
                }
                if (ii > 10 || ii < -6)
                {
                    if (ii > 10)
                    {
                        tmp = string.Format("{0:E5}", dblValue);
                    }
                    if (ii < -6)
                    {
                        tmp = string.Format("{0:E3}", dblValue);
                    }
                    hosei = tmp.IndexOf("E");
                    if (hosei >= 0)
                    {
                        tmp = tmp.Remove(hosei + 2);
                    }
                    tmp = tmp.Insert(0, new string((char)TYPE_NUM, 1));
                    sourceString = tmp;
                    return sourceString;
                }
            }

            // Trailing mantissa zeros and the exponent are cut, keeping one digit after the point,
            // and then the point is removed. "1.23450000000e+003" becomes "12345", and 1000
            // becomes "1" when decDigit is 0.
            hosei = tmp.IndexOf("e");
            for (k = hosei - 1; tmp[k] == '0'; k--)
                ;
            if (tmp[k] == '.')
                ++k;
            hosei = tmp.IndexOf(".");
            tmp = tmp.Remove(k + 1);
            if (decDigit == 0)
            {
                if (tmp[tmp.Length - 1] == '0')
                    tmp = tmp.Substring(0, tmp.Length - 1);
            }
            tmp = tmp.Remove(hosei, 1);

            // The point is put back at the place given by sou, padding with zeros when the digits
            // run out. "1" with sou 3 becomes "10000" and then "1000.0", and "12345" becomes
            // "1234.5".
            if (sou >= 0)
            {
                var n = tmp.Length;
                var fm = tmp[0] == '-' ? (1) : 0;
                if (n - fm <= sou + 1)
                {
                    var tmp2 = new char[n + (sou - n + 2) + fm];

                    tmp.CopyTo(0, tmp2, 0, tmp.Length);
                    for (int q = 0; q < sou - n + 2 + fm; q++)
                    {
                        tmp2[n + q] = '0';
                    }
                    tmp = new string(tmp2, 0, (sou + 2 + fm));
                }
                tmp = tmp.Insert((tmp[0] == '-') ? sou + 2 : sou + 1, ".");
            }
            else
            {
                // For a negative exponent, zeros are inserted in front and the point goes after
                // the first of them: "50" with sou -2 becomes "0.050".
                var fm = (dblValue < 0) ? 1 : 0;
                tmp = tmp.Insert(fm, new string('0', -sou + 1));
                tmp = tmp.Remove(fm + 1, 1);
                tmp = tmp.Insert(fm + 1, ".");
            }

            // The digits are cut to decDigit decimals and trailing zeros are removed while the
            // point is kept, so "1.50" becomes "1.5"; the '0' placeholders write the missing zeros
            // back later.
            if (decDigit != 0)
            {
                hosei = tmp.IndexOf(".");
                if (hosei >= 0)
                {
                    if (tmp.Length > hosei + decDigit + 1)
                    {
                        tmp = tmp.Remove(hosei + decDigit + 1);
                    }
                    for (k = tmp.Length - 1; (tmp[k] != '.' || k > hosei); tmp = tmp.Remove(k), k--)
                    {
                        if (tmp[k] != '0')
                            break;
                    }
                }
            }

            // 数値フォーマット

            if (sourceString[0] == 0x01 && aList.Count == 2)
            {
                // A numeric section with no tokens, as with plain General or a color plus General,
                // prints the digit string itself without a trailing ".0".
                var s = tmp.LastIndexOf(".0");
                if (s == tmp.Length - 2)
                {
                    tmp = tmp.Remove(s);
                }
                int ij = 0;
                char[] ach1 = new char[128];
                ach1[ij++] = (char)TYPE_NUM;
                // When the format has two or more sections, a negative value whose chosen section
                // is empty gets only the marker.
                if (astrSection.Count >= 2)
                {
                    if (orgValue < 0)
                    {
                        return (new String(ach1, 0, ij));
                    }
                }

                if (halfHeightColor != 0)
                {
                    ach1[ij++] = (char)TYPE_PAL;
                    ach1[ij++] = (char)halfHeightColor;
                }

                // DBNum 1 and 2 convert digit by digit unless General was given, in which case
                // SetDBNum also writes the place units.
                switch (dbNum)
                {
                    case 1:
                    case 2:

                        if (!GeneralFlg)
                        {
                            str = SetDBNum3(tmp, dbNum);
                        }
                        else
                        {
                            str = SetDBNum(tmp, dblValue, dbNum);
                        }
                        break;
                    case 3:
                        if (ij < tmp.Length && tmp[ij] == TYPE_NUM)
                        {
                            str = SetDBNum3(tmp.Substring(ij), dbNum);
                        }
                        else
                        {
                            str = SetDBNum(tmp, dblValue, dbNum);
                        }
                        break;
                    default:
                        str = tmp;
                        break;
                }

                return (new String(ach1, 0, ij) + str);
            }

            // hosei2 counts the characters written for the integer part and places the thousands
            // commas; bNotHash tells the current placeholder to consume digits.
            int hosei2 = 0;
            bool bNotHash = false;
            str = tmp;
            // hosei points at the last integer digit of str and moves left as placeholders consume
            // digits; -1 means none are left.
            hosei = tmp.IndexOf(".") - 1;

            // ach3 is filled from its end toward the front, so the integer part is written right
            // to left and k3 is always the next free slot.
            char[] ach3 = new char[_MAX_STRING];
            k3 = _MAX_STRING - 1;

            // 整数部分
            j = (int)aList.Count - 3;

            // 指数関数
            if (ii != -1)
                j = ii - 1;

            // Integer output starts at the last token, or before the exponent, or before the
            // decimal point or numerator when there is one.
            if (ikd != -1)
                j = ikd - 1;

            // Dates print no value digits, so digit placeholders in a date section can only pad.
            if (iDenoChk == 1)
                hosei = -1;

            string strYear, strDate, strTime, strPart, strBuffer;

            // Each case writes the token's text so that it ends at k3, and the shared decrement
            // after the switch moves on. A case that writes nothing first increments k3 to cancel
            // that decrement, and a longer text first moves k3 left by its length minus one.
            for (i = j; i >= 0; i--)
            {
                bNotHash = false;

                if (bInvalid)
                    break;

                var chki = ach[aList[i]];
                if (char.IsLetter(ach[aList[i]]))
                {
                    chki = (char)(char.ToUpper(ach[aList[i]]));
                }
                ch = chki;


                switch (ch)
                {
                    case '"':
                        // A quoted token is copied without its quotes: "\"kg\"" has length 4 and
                        // writes 2 characters.
                        var quoteLen = aList[i + 1] - aList[i] - 1;
                        k3 -= (quoteLen - 3);
                        Array.Copy(ach, aList[i] + 1, ach3, k3, quoteLen - 2);
                        break;

                    case '#':
                        // In a zero section that was chosen by the value, '#' writes nothing.
                        if (!bSect && sec == 2)
                        {
                            k3++;
                            break;
                        }
                        // A value below 0.5 in magnitude shows no integer digit for '#', so "#.00"
                        // prints 0.25 as ".25".
                        if (str[hosei + 1] == '.' && (int)(Math.Abs(orgValue) + 0.5) == 0)
                        {
                            k3++;
                            break;
                        }
                        // Without a fraction, '#' takes digits. With a fraction it takes the
                        // integer part only when the value is at least 1 in magnitude, so a proper
                        // fraction has no leading 0.
                        if (hosei >= 0 && ep == 0 && idx == 0)
                        {
                            bNotHash = true;
                        }
                        if (hosei >= 0 && ep >= 0 && idx > 0)
                        {
                            if (orgValue >= 1 || orgValue <= -1)
                                bNotHash = true;
                        }
                        if (!bNotHash)
                        {
                            k3++;
                        }
                        break;

                    // Read left to right, the output holds TYPE_REP and then the fill character.
                    case '*':
                        ach3[k3] = ach[aList[i] + 1];
                        k3--;
                        ach3[k3] = (char)TYPE_REP;
                        break;

                    // Commas in the integer part print nothing here; grouping is done while digits
                    // are emitted, whenever bLCode is set.
                    case ',':
                        k3++;
                        break;

                    case '-':
                        ach3[k3] = '-';
                        break;

                    // '0' takes digits while any are left and pads with a zero after that, so
                    // "000" prints 5 as "005".
                    case '0':
                        if (hosei >= 0 && hosei != str.Length)
                        {
                            bNotHash = true;
                        }
                        else
                        {
                            ach3[k3] = '0';
                        }
                        break;

                    case 'A':
                        {
                            if (char.IsLetter(ach[aList[i] + 1]))
                            {
                                chd = (char)(char.ToUpper(ach[aList[i] + 1]));
                            }
                            else
                            {
                                chd = ach[aList[i] + 1];
                            }

                            // Three or four a's print the weekday from FormatDateTime's short or
                            // long table; two a's are copied as written.
                            if (chd == 'A')
                            {
                                string strBuf = null;
                                if (char.IsLetter(ach[aList[i] + 2]))
                                {
                                    ch = (char)(char.ToUpper(ach[aList[i] + 2]));
                                }
                                else
                                {
                                    ch = ach[aList[i] + 2];
                                }
                                if (ch == 'A')
                                {
                                    if (char.IsLetter(ach[aList[i] + 3]))
                                    {
                                        chd = (char)(char.ToUpper(ach[aList[i] + 3]));
                                    }
                                    else
                                    {
                                        chd = ach[aList[i] + 3];
                                    }
                                    // The serial number moves back one day when its fractional
                                    // part is below 0.5 (moving toward zero for negatives). bSlash
                                    // makes this happen only once per call. The weekday index is
                                    // the whole part modulo 7, kept non-negative: 45000.3 uses
                                    // 44999, which gives index 3.
                                    if (dblValue != 0 && !bSlash)
                                    {
                                        var cdnFix = dblValue - (long)dblValue;
                                        if (dblValue > 0)
                                        {
                                            if (cdnFix < 0.5)
                                                dblValue -= 1.0;
                                        }
                                        else
                                        {
                                            if (cdnFix > -0.5)
                                                dblValue += 1.0;
                                        }

                                        bSlash = true;
                                    }
                                    var wk3 = (int)dblValue % 7;
                                    if (wk3 < 0)
                                    {
                                        wk3 += 7;
                                    }
                                    if (chd == 'A')
                                    {
                                        strBuf = FormatDateTime.longWeek[wk3];
                                    }
                                    else
                                    {
                                        strBuf = FormatDateTime.shortWeek[wk3];
                                    }
                                }


                                if (strBuf != null)
                                {
                                    k3 -= (strBuf.Length - 1);
                                    Array.Copy(strBuf.ToCharArray(), 0, ach3, k3, strBuf.Length);
                                    break;
                                }
                                var endLenAD = aList[i + 1] - aList[i] - 1;
                                k3 -= endLenAD;
                                Array.Copy(ach, aList[i], ach3, k3, endLenAD);
                                break;
                            }

                            // AM/PM、A/P
                            var ampmStart = aList[i];
                            // The token is "AM/PM" or "A/P". Before noon its first half is copied,
                            // one letter for A/P and two for AM/PM; otherwise the copy starts past
                            // the slash, so hour 15 with "AM/PM" prints "PM". The letters keep the
                            // case they have in the format.
                            var ampmLen = 1;
                            if (fnDate.internalHour < 12)
                            {
                                if (ach[aList[i] + 1] != '/')
                                    ampmLen = 2;
                            }
                            else
                            {
                                if (ach[aList[i] + 1] != '/')
                                    ampmLen = 2;
                                ampmStart += ampmLen + 1;
                            }
                            k3 -= (ampmLen - 1);
                            Array.Copy(ach, ampmStart, ach3, k3, ampmLen);
                        }
                        break;

                    case 'G':
                        // The token length selects which form GetNengo returns.
                        strPart = fnDate.GetNengo(aList[i + 1] - aList[i] - 1);
                        k3 -= (strPart.Length - 1);
                        Array.Copy(strPart.ToCharArray(), 0, ach3, k3, strPart.Length);
                        break;

                    case 'E':
                        if (iDenoChk != 1)
                        {
                            k3 = aList[i];
                            break;
                        }
                        // A single e writes the year from GetWareki as it is; longer tokens pad it
                        // to two digits.
                        if ((aList[i + 1] - aList[i] - 1) == 1)
                        {
                            strYear = fnDate.GetWareki().ToString();
                        }
                        else
                        {
                            strYear = string.Format("{0:D2}", fnDate.GetWareki());
                        }
                        switch (dbNum)
                        {
                            case 1:
                            case 2:
                                strPart = SetDBNum(strYear, fnDate.GetWareki(), dbNum);
                                break;
                            case 3:
                                strPart = SetDBNum3(strYear, 0);
                                break;
                            default:
                                strPart = strYear;
                                break;
                        }
                        k3 -= (strPart.Length - 1);
                        Array.Copy(strPart.ToCharArray(), 0, ach3, k3, strPart.Length);
                        break;

                    case 'Y':
                        // y and yy print the last two digits of the year, and longer tokens print
                        // the full year.
                        if ((aList[i + 1] - aList[i] - 1) <= 2)
                        {
                            strYear = string.Format("{0:D2}", fnDate.internalYear % 100);
                        }
                        else
                        {
                            strYear = string.Format("{0:D2}", fnDate.internalYear);
                        }
                        switch (dbNum)
                        {
                            case 1:
                            case 2:
                                strPart = SetDBNum3(strYear, dbNum);
                                break;
                            case 3:
                                strPart = SetDBNum3(strYear, 0);
                                break;
                            default:
                                strPart = strYear;
                                break;
                        }
                        k3 -= (strPart.Length - 1);
                        Array.Copy(strPart.ToCharArray(), 0, ach3, k3, strPart.Length);
                        break;


                    case 'M':
                        // 月
                        var i9 = aList[i + 1] - aList[i] - 1;
                        // m and mm print the month number, mmm and mmmmm FormatDateTime's short
                        // and very short names, and other lengths the full name. Only the numeric
                        // forms are converted for DBNum.
                        switch (i9)
                        {
                            case 1:
                                strDate = fnDate.internalMonth.ToString();
                                break;
                            case 2:
                                strDate = string.Format("{0:D2}", fnDate.internalMonth);
                                break;
                            case 3:
                                strDate = FormatDateTime.shortMonth[fnDate.internalMonth - 1];
                                break;
                            case 5:
                                strDate = FormatDateTime.veryShortMonth[fnDate.internalMonth - 1];
                                break;
                            default:
                                strDate = FormatDateTime.normalMonth[fnDate.internalMonth - 1];
                                break;
                        }

                        if (i9 < 3)
                        {
                            switch (dbNum)
                            {
                                case 1:
                                case 2:
                                    strPart = SetDBNum(strDate, fnDate.internalMonth, dbNum);
                                    break;
                                case 3:
                                    strPart = SetDBNum3(strDate, 0);
                                    break;
                                default:
                                    strPart = strDate;
                                    break;
                            }
                        }
                        else
                        {
                            strPart = strDate;
                        }
                        k3 -= (strPart.Length - 1);
                        Array.Copy(strPart.ToCharArray(), 0, ach3, k3, strPart.Length);
                        break;

                    case 'D':
                        // 日
                        if (dblValue != 0 && !bSlash)
                        {
                            var cdnFix = dblValue - (long)(dblValue);
                            if (dblValue > 0)
                            {
                                if (cdnFix < 0.5)
                                    dblValue -= 1.0;
                            }
                            else
                            {
                                if (cdnFix > -0.5)
                                    dblValue += 1.0;
                            }
                            bSlash = true;
                        }
                        // d and dd print the day number, and ddd or longer print the short or long
                        // weekday name, using the same index as the aaa case.
                        var len = aList[i + 1] - aList[i] - 1;
                        var wk2 = (int)(dblValue) % 7;
                        if (wk2 < 0)
                        {
                            wk2 += 7;
                        }
                        switch (len)
                        {
                            case 1:
                                strDate = fnDate.internalDay.ToString();
                                break;
                            case 2:
                                strDate = string.Format("{0:D2}", fnDate.internalDay);
                                break;
                            case 3:
                                strDate = FormatDateTime.shortWeekAlpha[wk2];
                                break;
                            default:
                                strDate = FormatDateTime.longWeekAlpha[wk2];
                                break;
                        }
                        if (len < 3)
                        {
                            switch (dbNum)
                            {
                                case 1:
                                case 2:
                                    strPart = SetDBNum(strDate, fnDate.internalDay, dbNum);
                                    break;
                                case 3:
                                    strPart = SetDBNum3(strDate, 0);
                                    break;
                                default:
                                    strPart = strDate;
                                    break;
                            }
                        }
                        else
                        {
                            strPart = strDate;
                        }
                        k3 -= (strPart.Length - 1);
                        Array.Copy(strPart.ToCharArray(), 0, ach3, k3, strPart.Length);
                        break;

                    case 'H':
                        var hour = fnDate.internalHour;
                        // With AM/PM in the format, hours run from 1 to 12: 0 shows as 12, 12
                        // stays 12, and 13 shows as 1.
                        if (bp == true)
                        {

                            if (fnDate.internalHour < 12)
                            {
                                hour = (fnDate.internalHour == 0) ? 12 : fnDate.internalHour;
                            }
                            else
                            {
                                hour = (fnDate.internalHour == 12) ? 12 : fnDate.internalHour - 12;
                            }
                        }
                        // A single letter prints without padding and longer tokens pad to two
                        // digits; N and S follow the same rule.
                        if ((aList[i + 1] - aList[i] - 1) == 1)
                        {
                            strTime = hour.ToString();
                        }
                        else
                        {
                            strTime = string.Format("{0:D2}", hour);
                        }
                        switch (dbNum)
                        {
                            case 1:
                            case 2:
                                strPart = SetDBNum(strTime, hour, dbNum);
                                break;
                            case 3:
                                strPart = SetDBNum3(strTime, 0);
                                break;
                            default:
                                strPart = strTime;
                                break;
                        }
                        k3 -= (strPart.Length - 1);
                        Array.Copy(strPart.ToCharArray(), 0, ach3, k3, strPart.Length);
                        break;

                    case 'N':
                        if ((aList[i + 1] - aList[i] - 1) == 1)
                        {
                            strTime = fnDate.internalMinute.ToString();
                        }
                        else
                        {
                            strTime = string.Format("{0:D2}", fnDate.internalMinute);
                        }
                        switch (dbNum)
                        {
                            case 1:
                            case 2:
                                strPart = SetDBNum(strTime, fnDate.internalMinute, dbNum);
                                break;
                            case 3:
                                strPart = SetDBNum3(strTime, 0);
                                break;
                            default:
                                strPart = strTime;
                                break;
                        }
                        k3 -= (strPart.Length - 1);
                        Array.Copy(strPart.ToCharArray(), 0, ach3, k3, strPart.Length);
                        break;

                    case 'S':
                        if ((aList[i + 1] - aList[i] - 1) == 1)
                        {
                            strTime = fnDate.internalSecond.ToString();
                        }
                        else
                        {
                            strTime = string.Format("{0:D2}", fnDate.internalSecond);
                        }
                        switch (dbNum)
                        {
                            case 1:
                            case 2:
                                strPart = SetDBNum(strTime, fnDate.internalSecond, dbNum);
                                break;
                            case 3:
                                strPart = SetDBNum3(strTime, 0);
                                break;
                            default:
                                strPart = strTime;
                                break;
                        }
                        k3 -= (strPart.Length - 1);
                        Array.Copy(strPart.ToCharArray(), 0, ach3, k3, strPart.Length);
                        break;

                    // '_' leaves one space in place of the character after it and records this for
                    // the "-0" replacement at the end.
                    case '_':
                        ach3[k3] = ' ';
                        bHalfSpc = true;
                        break;

                    case '@':
                        // For a number, '@' prints the digit string without a trailing ".0"; for
                        // text it copies the whole of sourceString.
                        if (sourceString[0] == 0x01)
                        {
                            var s = tmp.LastIndexOf(".0");
                            if (s == tmp.Length - 2)
                            {
                                tmp = tmp.Remove(s);
                            }
                            k3 -= (tmp.Length - 1);
                            Array.Copy(tmp.ToCharArray(), 0, ach3, k3, tmp.Length);

                        }
                        else
                        {
                            k3 -= (sourceString.Length - 1);
                            Array.Copy(sourceString.ToCharArray(), 0, ach3, k3, sourceString.Length);
                        }
                        break;

                    // '?' pads with a space once the digits run out, and that space counts toward
                    // comma grouping.
                    case '?':
                        if (hosei >= 0 && hosei != str.Length)
                        {
                            bNotHash = true;
                        }
                        else
                        {
                            ach3[k3] = ' ';
                            hosei2++;
                        }
                        break;

                    // An escape prints the character that follows the backslash in its token.
                    case '\\':
                        ach3[k3] = ach[aList[i] + 1];
                        break;

                    case '[':
                        // A color tag only sets color and prints nothing; other bracket tags are
                        // read as elapsed times or a currency symbol.
                        var colorMatched = false;
                        var lenColor = aList[i + 1] - aList[i] - 1;
                        strBuffer = new String(ach, aList[i], lenColor);
                        for (int t = 0; t < colorTable.Length; t++)
                        {
                            if (String.Compare(colorTable[t].colorName, strBuffer, true) == 0)
                            {
                                color = colorTable[t].color;
                                colorMatched = true;
                                break;
                            }
                        }
                        if (colorMatched)
                        {
                            k3++;
                            break;
                        }

                        char chTime;
                        if (char.IsLetter(ach[aList[i] + 1]))
                        {
                            chTime = (char)(char.ToUpper(ach[aList[i] + 1]));
                        }
                        else
                        {
                            chTime = ach[aList[i] + 1];
                        }

                        // An elapsed field is zero-padded to the tag's inner length: "[hh]" has
                        // length 4, so its format is D2.
                        string fmt = "{0:" + string.Format("D{0:D}", (aList[i + 1] - aList[i] - 2)) + "}";
                        switch (chTime)
                        {
                            case 'H':
                                // Elapsed hours add 24 for each whole day: 1.5 days with
                                // internalHour 12 prints 36.
                                var sur = (int)Math.Floor(orgValue);
                                strPart = string.Format(fmt, Math.Abs((sur * 24 + fnDate.internalHour)));
                                k3 -= (strPart.Length - 1);
                                Array.Copy(strPart.ToCharArray(), 0, ach3, k3, strPart.Length);
                                break;
                            case 'M':
                                sur = (int)Math.Floor(orgValue);
                                strPart = string.Format(fmt, Math.Abs((sur * 24 + fnDate.internalHour) * 60 + fnDate.internalMinute));
                                k3 -= (strPart.Length - 1);
                                Array.Copy(strPart.ToCharArray(), 0, ach3, k3, strPart.Length);
                                break;
                            case 'S':
                                sur = (int)Math.Floor(orgValue);
                                strPart = string.Format(fmt, ((sur * 24 + fnDate.internalHour) * 3600 + fnDate.internalMinute * 60 + fnDate.internalSecond));
                                k3 -= (strPart.Length - 1);
                                Array.Copy(strPart.ToCharArray(), 0, ach3, k3, strPart.Length);
                                break;
                            // A currency tag prints its text between "[$" and '-', so "[$€-1]"
                            // prints "€".
                            case '$':
                                lenColor = aList[i + 1] - aList[i] - 1;
                                strBuffer = new string(ach, aList[i], lenColor);
                                var ij = strBuffer.IndexOf("-");
                                if (ij >= 0)
                                    strBuffer = strBuffer.Remove(ij);

                                k3 -= (strBuffer.Length - 3);
                                Array.Copy(strBuffer.ToCharArray(), 2, ach3, k3, strBuffer.Length - 2);
                                break;
                            default:
                                k3++;
                                break;
                        }
                        break;

                    // Any other token, such as ':' or a fixed digit string, is copied as written.
                    default:
                        var thirdLen = aList[i + 1] - aList[i] - 1;
                        k3 -= (thirdLen - 1);
                        Array.Copy(ach, aList[i], ach3, k3, thirdLen);
                        break;
                }
                // ?フォーマットの出力
                if (bNotHash)
                {
                    // Each integer placeholder takes one digit, except the leftmost one (k1
                    // reaching 0), which takes all the digits left. "#,##0" with 1234567 prints 7,
                    // 6 and 5 for the three right placeholders and 1234 for the first, giving
                    // "1,234,567".
                    k1--;
                    while (hosei >= 0)
                    {
                        ach3[k3] = str[hosei];
                        hosei--;
                        hosei2++;
                        // A '?' shows a space instead of a digit when the value is zero.
                        if (ach[aList[i]] == '?' && orgValue == 0)
                        {
                            ach3[k3] = ' ';
                        }
                        // A comma goes in after every third character written, but not after the
                        // last digit and not in front of a minus sign.
                        if (bLCode && (hosei2 % 3) == 0 && hosei >= 0 && str[hosei] != '-')
                        {
                            k3--;
                            ach3[k3] = ',';
                        }
                        k3--;
                        if (k1 != 0)
                            break;
                    }
                    // Cancels the loop's last decrement, because the shared decrement follows.
                    k3++;
                }
                k3--;
            }

            // 数値フォーマット
            if (GeneralFlg && sourceString[0] == 0x01 && dbNum == 0)
            {
                // When General was combined with other tokens, its digits are written in front of
                // what the section printed, so "General\" kg\"" with 12 gives "12 kg".
                var s = tmp.LastIndexOf(".0");
                if (s == tmp.Length - 2)
                {
                    tmp = tmp.Remove(s);
                }
                i = tmp.Length - 1;
                for (; i >= 0; i--)
                    ach3[k3--] = tmp[i];
            }


            // The marker goes in the slot to the left of the output: TYPE_NUM for a number without
            // '@', and TYPE_STR otherwise.
            if (dp == 0 && sourceString[0] == 0x01)
            {
                ach3[k3] = (char)TYPE_NUM;
            }
            else
            {
                ach3[k3] = (char)TYPE_STR;
            }

            // The right-aligned output is moved to the start of ach3, and j becomes its length, so
            // the tail can be appended from j.
            i = 0;
            k = k3;
            for (; k < _MAX_STRING; k++)
            {
                ach3[i] = ach3[k];
                ach3[k] = '\0';
                i++;
            }
            j = i;
            fYCode = true;

            // 分母有り
            if (ik != -1)
            {
                // The numerator tokens from ikd up to '/' are gathered into tmp as a format, and
                // fYCode records whether they contain '0' or '?'.
                bFraction = true;
                fYCode = false;

                sourceString = new string(ach3, 0, j);
                var builder = new StringBuilder();
                for (i = ikd; i < ik; i++)
                {
                    if (ach[aList[i]] == '?' || ach[aList[i]] == '0')
                        fYCode = true;
                    var strLen = aList[i + 1] - aList[i] - 1;
                    var strBuf = new string(ach, aList[i], strLen);
                    builder.Append(strBuf);
                }
                tmp = builder.ToString();
                // 整数省略表示
                if (Math.Abs(orgValue * Math.Pow(10, hosu)) <= 1 || (Math.Abs(orgValue) < 1 && iDenoChk != 1 && ep == 0))
                {
                    // A value too small to show with this denominator, or a value below 1 with a
                    // zero numerator, prints "0" after any '-', followed by hosu * 2 + 2 spaces:
                    // 0.04 with "# ?/?" gives "0" and four spaces.
                    j = 0;
                    char[] ach1 = new char[128];
                    ach1[j++] = (char)TYPE_NUM;
                    if (orgValue < 0)
                        ach1[j++] = '-';
                    ach1[j++] = '0';
                    for (i = 0; i < hosu * 2 + 2; i++)
                        ach1[j++] = ' ';
                    sourceString = new string(ach1, 0, j);
                    return sourceString;
                }
                // 真分数
                if (fYCode || ep != 0)
                {
                    fYCode = true;

                    // Below 1 in magnitude the integer part printed nothing, so the minus sign of
                    // a negative fraction is written here: -0.75 with "# ?/?" starts with "- ".
                    if (orgValue < 0 && orgValue > -1 && ep != 0 && idx != 0)
                    {
                        ach3[j++] = '-';
                        ach3[j++] = ' ';
                    }
                    // The numerator is printed by a recursive call that takes ep as the value and
                    // the numerator tokens as the format; the marker of that result is removed
                    // before it is appended.
                    string strTmp = new string((char)TYPE_NUM, 1);
                    strTmp = FormatString(strTmp, ep, tmp, -1, ref color, doubleMode);
                    strTmp = strTmp.Remove(0, 1);
                    strTmp.CopyTo(0, ach3, j, strTmp.Length);
                    j += strTmp.Length;
                }
            }

            // 小数部、指数部、分母のフォーマット
            if (ii != -1 || ikd != -1 || ik != -1)
            {
                // hosei now indexes the first decimal digit of tmp. For a fraction, tmp is
                // replaced by the denominator and read from its start, or hosei is -1 when there
                // is no denominator.
                hosei = tmp.IndexOf(".") + 1;
                // 分数
                if (ik != -1)
                {
                    if (idx != 0)
                    {
                        // A '?' denominator prints the plain number, while '0' or '#' pad it with
                        // zeros to hosu digits.
                        if (ach[aList[ik + 1]] == '?')
                        {
                            tmp = idx.ToString();
                        }
                        else
                        {

                            var fixtmp = "{0:" + string.Format("D{0:D}", hosu) + "}";
                            tmp = string.Format(fixtmp, idx);
                        }
                    }
                    else
                    {
                        hosei = -1;
                    }
                }

                {
                    // The tail starts at '/' if there is one, otherwise at '.', and otherwise at
                    // the E token.
                    k = ii;
                    if (ikd != -1)
                        k = ikd;
                    if (ik != -1)
                        k = ik;

                    // Each token writes at j and the loop's j++ moves on. Cases that write nothing
                    // step j back first, and longer texts advance j by their length minus one.
                    for (i = k; i < aList.Count - 2; i++, j++)
                    {
                        ch = ach[aList[i]];
                        switch (ch)
                        {
                            case '"':
                                var quoteLen = aList[i + 1] - aList[i] - 1;
                                Array.Copy(ach, aList[i] + 1, ach3, j, quoteLen - 2);
                                j += quoteLen - 3;
                                break;

                            // With no '0' or '?' in the numerator and a zero numerator the whole
                            // fraction is hidden; a space in tmp is skipped rather than printed.
                            case '#':
                                if (!fYCode)
                                {
                                    j--;
                                    break;
                                }
                                if (hosei != -1 && hosei < tmp.Length)
                                {
                                    if (tmp[hosei] == ' ')
                                    {
                                        j--;
                                    }
                                    else
                                    {
                                        ach3[j] = tmp[hosei];
                                    }
                                    hosei++;
                                }
                                else
                                {
                                    j--;
                                }
                                break;

                            // '0' writes the next digit, or a zero once the digits run out, so
                            // "0.00" prints 1.5 as "1.50".
                            case '0':
                                if (hosei != -1 && hosei < tmp.Length)
                                {
                                    if (tmp[hosei] == ' ')
                                    {
                                        ach3[j] = '0';
                                    }
                                    else
                                    {
                                        ach3[j] = (tmp[hosei]);
                                    }
                                    hosei++;
                                }
                                else
                                {
                                    ach3[j] = '0';
                                }
                                break;

                            // '?' writes the next digit, or a space once the digits run out, so
                            // the columns stay aligned.
                            case '?':
                                if (hosei != -1 && hosei < tmp.Length)
                                {
                                    ach3[j] = tmp[hosei];
                                    hosei++;
                                }
                                else
                                {
                                    ach3[j] = ' ';
                                }
                                break;

                            case '/':
                                if (!fYCode)
                                {
                                    j--;
                                    break;
                                }
                                else
                                {
                                    // The slash becomes a space when no denominator was found for
                                    // a '?' denominator, or when the numerator is 0 with a fixed
                                    // denominator.
                                    if ((idx == 0) && ach[aList[i + 1]] == '?')
                                    {
                                        ach3[j] = ' ';
                                    }
                                    else if ((ep == 0) && ach[aList[i + 1]] >= '1' && ach[aList[i + 1]] <= '9')
                                    {
                                        ach3[j] = ' ';
                                    }
                                    else
                                    {
                                        ach3[j] = ach[aList[i]];
                                    }
                                }
                                break;

                            case '.':
                                ach3[j] = '.'; fDec = true; break;

                            case ',':
                                j--; break;

                            case '_':
                                ach3[j] = ' ';
                                bHalfSpc = true;
                                break;

                            case '\\':
                                ach3[j] = (ach[aList[i] + 1]);
                                break;

                            case '*':
                                ach3[j] = (char)TYPE_REP;
                                j++;
                                ach3[j] = (ach[aList[i] + 1]);
                                break;

                            // The exponent's sign always comes from w, whatever sign follows E in
                            // the format, and the following tokens print |w| zero-padded to k2
                            // digits. 12345 with "0.00E+00" gives "1.23E+04".
                            case 'E':
                            case 'e':
                                ach3[j++] = ach[aList[i]];
                                hosei = 0;
                                if (w < 0)
                                {
                                    ach3[j] = '-';
                                }
                                else
                                {
                                    ach3[j] = '+';
                                }
                                var expFmt = "{0:" + string.Format("D{0:D}", k2) + "}";
                                tmp = string.Format(expFmt, Math.Abs(w));
                                break;

                            // Only a currency tag prints in the tail; other bracket tags print
                            // nothing here.
                            case '[':
                                str = new string(ach, aList[i] + 1, 1);

                                switch (str)
                                {
                                    case "$":
                                        var len = aList[i + 1] - aList[i] - 1;
                                        strBuffer = new string(ach, aList[i], len);
                                        var indx = strBuffer.IndexOf("-");
                                        if (indx >= 0)
                                            strBuffer = strBuffer.Remove(indx);

                                        Array.Copy(strBuffer.ToCharArray(), 2, ach3, j, strBuffer.Length - 2);
                                        j += strBuffer.Length - 3;
                                        break;
                                    default:
                                        j--;
                                        break;
                                }
                                break;

                            // A fixed denominator with a zero numerator is blanked with one space
                            // per digit; other tokens are copied as written.
                            default:
                                if (ep == 0 && ch >= '1' && ch <= '9')
                                {
                                    var len = aList[i + 1] - aList[i] - 1;
                                    for (var lcv = 0; lcv < len; lcv++)
                                    {
                                        ach3[j++] = ' ';
                                    }
                                    j--;
                                }
                                else
                                {
                                    var len = aList[i + 1] - aList[i] - 1;
                                    Array.Copy(ach, aList[i], ach3, j, len);
                                    j += len - 1;
                                }
                                break;
                        }
                    }
                }

            }
            // Output that starts with the marker, '-' and '0', with no fraction and no decimal
            // point, is replaced by "0", plus a space if '_' was used. So -0.3 with "0" prints
            // "0".
            if (ach3[0] == 1 && ach3[1] == '-' && ach3[2] == '0' && !bFraction && !fDec)
            {
                j = 0;
                var ach1 = new char[16];
                ach1[j++] = (char)TYPE_NUM;
                ach1[j++] = '0';
                if (bHalfSpc)
                {
                    ach1[j++] = ' ';
                }
                str = new string(ach1, 0, j);
            }
            else
            {
                str = new string(ach3, 0, j);
                // Numerals are converted for DBNum only outside date formats, whose fields were
                // converted one at a time above; the marker and other non-digits pass through
                // unchanged.
                if (iDenoChk <= 0)
                {
                    switch (dbNum)
                    {
                        case 1:
                        case 2:
                            if (!GeneralFlg)
                            {
                                str = SetDBNum3(str, dbNum);

                            }
                            else
                            {
                                str = SetDBNum(str, dblValue, dbNum);
                            }
                            break;
                        case 3:
                            str = SetDBNum3(str, 0);
                            break;
                    }

                }
            }


            return str;
        }

        #region DR3
        /// <summary>
        /// Returns the styled runs of one header or footer part: pos 0, 1 and 2 select the text
        /// after "&amp;L", "&amp;C" and "&amp;R". It returns null when that part is missing or has
        /// nothing after its code. The text runs until the next section code or the end.
        /// </summary>
        public static TextInfo[] FormatHeaderFooterString(string sourceString, int pos, int pageNumber, int totalPage, string sheetName)
        {
            if (string.IsNullOrEmpty(sourceString))
            {
                return null;
            }

            // Only the first 255 characters are used. When the character at index 255 belongs to a
            // surrogate pair the cut moves to 254, so no lone half of a pair remains.
            if (sourceString.Length > 255)
            {
                if (Char.IsSurrogate(sourceString, 255))
                {
                    // サロゲートペアだったら
                    sourceString = sourceString.Remove(254);
                }
                else
                {
                    sourceString = sourceString.Remove(255);
                }
            }

            var idx = 0;

            // Any other pos leaves idx at 0, so the text after the first two characters is used.
            switch (pos)
            {
                case 0:
                    idx = IndexOf(sourceString, "&L");
                    if (idx < 0)
                    {
                        return null;
                    }
                    break;

                case 1:
                    idx = IndexOf(sourceString, "&C");
                    if (idx < 0)
                    {
                        return null;
                    }
                    break;

                case 2:
                    idx = IndexOf(sourceString, "&R");
                    if (idx < 0)
                    {
                        return null;
                    }
                    break;
            }

            // 位置の初期化
            string str = sourceString.Substring(idx + 2);
            if (String.IsNullOrEmpty(str))
            {
                return null;
            }

            // stype and utype hold the running style bits and underline kind, and iFsize and
            // strFname the font size and name; bFlag records that one of them changed since the
            // current run began.
            int len = str.Length;
            bool bFlag = false;
            byte stype = 0;
            byte utype = 0;
            double iFsize = 0;
            string strFname = null;

            StringBuilder builder = new StringBuilder();

            List<TextInfo> ret = new List<TextInfo>();
            // Runs start with fontColor 8 and an empty textColor, and this method never changes
            // them.
            TextInfo info = new TextInfo();
            info.fontColor = ((int)0x08);
            info.textColor = Color.Empty;
            for (int i = 0; i < len; i++)
            {
                if (str[i] == '&')
                {
                    // A section code, or an '&' with nothing after it, ends the part.
                    if (str.Length <= i + 1 || str[i + 1] == 'L' || str[i + 1] == 'C' || str[i + 1] == 'R')
                        break;
                    bool isFmt = true;
                    switch (str[i + 1])
                    {
                        // フォントの下線属性
                        case 'U':
                            // 単線と二重線

                            bFlag = true;
                            // &U toggles single underline and &E toggles double underline; turning
                            // either one on replaces the other.
                            utype = (utype == (TYPE_FUNORMAL)) ? (byte)TYPE_FUNONE : TYPE_FUNORMAL;
                            i += 1;
                            break;

                        case 'E':
                            bFlag = true;
                            utype = (utype == (TYPE_FUDOUBLE)) ? (byte)TYPE_FUNONE : TYPE_FUDOUBLE;
                            i += 1;
                            break;

                        case 'X':
                            bFlag = true;
                            // &X and &Y exclude each other: each clears the other's bit and then
                            // toggles its own.
                            stype = ((stype & (int)TYPE_XSDOWN) != 0) ? (byte)(stype - TYPE_XSDOWN) : stype;
                            stype = ((stype & (int)TYPE_XSUP) != 0) ? (byte)(stype - TYPE_XSUP) : (byte)(stype + (int)TYPE_XSUP);
                            i += 1;
                            break;

                        case 'Y':
                            bFlag = true;
                            stype = ((stype & (int)TYPE_XSUP) != 0) ? (byte)(stype - TYPE_XSUP) : stype;
                            stype = ((stype & (int)TYPE_XSDOWN) != 0) ? (byte)(stype - TYPE_XSDOWN) : (byte)(stype + (int)TYPE_XSDOWN);
                            i += 1;
                            break;

                        case 'B':
                            // 太字
                            bFlag = true;
                            stype = ((stype & (int)TYPE_XSBOLD) != 0) ? (byte)(stype - TYPE_XSBOLD) : (byte)(stype + (int)TYPE_XSBOLD);
                            i += 1;
                            break;

                        case 'I':
                            // イタリック
                            bFlag = true;
                            stype = ((stype & (int)TYPE_XSITALIC) != 0) ? (byte)(stype - TYPE_XSITALIC) : (byte)(stype + (int)TYPE_XSITALIC);
                            i += 1;
                            break;

                        case 'S':
                            // 打消線
                            bFlag = true;
                            stype = ((stype & (int)TYPE_XSSTRIKE) != 0) ? (byte)(stype - TYPE_XSSTRIKE) : (byte)(stype + (int)TYPE_XSSTRIKE);
                            i += 1;
                            break;

                        case '"':
                            // フォント名
                            bFlag = true;
                            // A font code reads up to the next quote. &"Name,太字" sets the font
                            // name "Name", and the words 太字 and 斜体 after the name switch bold and
                            // italic on; they never switch them off.
                            var y = str.IndexOf("\"", i + 2);
                            var str2 = str.Substring(i + 1, y - i - 1);
                            i = y;
                            var x = str2.IndexOf(",");
                            if (x != -1)
                                strFname = str2.Substring(1, x - 1);
                            else
                                strFname = str2.Substring(1);

                            if (str2.IndexOf("太字") > 0)
                                stype = (byte)((int)stype | (int)TYPE_XSBOLD);
                            if (str2.IndexOf("斜体") > 0)
                                stype = (byte)((int)stype | (int)TYPE_XSITALIC);
                            break;

                        default:
                            // フォントサイズ
                            if (str[i + 1] >= '0' && str[i + 1] <= '9')
                            {
                                // One or two digits set the font size: "&12" gives 12, and in
                                // "&123" the 3 is printed as text.
                                bFlag = true;
                                iFsize = (str[i = i + 1] - '0');
                                if (str.Length > i + 1 && str[i + 1] >= '0' && str[i + 1] <= '9')
                                {
                                    iFsize = iFsize * 10.0 + (str[i + 1] - '0');
                                    i++;
                                }
                            }
                            else
                            {
                                // This is not a style code, so the '&' falls through to the field
                                // codes below.
                                isFmt = false;
                            }
                            break;
                    }
                    // Style codes skip the text handling below; the new style is applied when the
                    // next text character arrives.
                    if (isFmt)
                    {
                        continue;
                    }
                }

                // The first text character after a style change closes the previous run, if it has
                // any text, and the new run takes the new style.
                if (bFlag)
                {
                    // 前後で色、属性が変わったら
                    bFlag = false;
                    if (builder != null && builder.Length != 0)
                    {
                        info.text = builder.ToString();
                        builder.Length = 0;
                        ret.Add(info);
                    }
                    // 情報を入れる
                    info.fontStyle = stype;
                    info.fontULine = utype;
                    info.fontName = strFname;
                    info.fontPoint = iFsize;
                }

                if (str[i] == '&')
                {
                    // 日付系
                    DateTime dt = DateTime.Now;
                    // Field codes are expanded into the current run, and DateTime.Now is read at
                    // each one. An unknown letter after '&' adds nothing here and is printed as
                    // ordinary text on the next pass.
                    switch (str[i + 1])
                    {
                        // The time is hour:minute without padding, so 9:05 appears as "9:5".
                        case 'T':
                        case 't':
                            // 時刻
                            builder.Append("" + string.Format("{0}:{1}", dt.Hour, dt.Minute));
                            ++i;
                            break;

                        // The date is year/month/day without padding.
                        case 'D':
                        case 'd':

                            // 日付
                            builder.Append("" + string.Format("{0}/{1}/{2}", dt.Year, dt.Month, dt.Day));
                            ++i;
                            break;

                        // A fixed text stands in for the file name.
                        case 'f':
                        case 'F':
                            // ファイル名
                            builder.Append("(FileName)");
                            ++i;
                            break;

                        case 'a':
                        case 'A':
                            // シート名
                            builder.Append(sheetName);
                            ++i;
                            break;

                        // &P may carry a signed offset, so "&P+2" prints pageNumber + 2. After the
                        // digits, i is stepped back so that the ++i and the loop's increment land
                        // on the first character after them.
                        case 'p':
                        case 'P':
                            // ページ番号
                            int iOfs = 0;
                            if (str.Length > i + 2)
                            {
                                if (str[i + 2] == '+' || str[i + 2] == '-')
                                {
                                    char ch = str[i + 2];
                                    i += 3;
                                    for (; i < len; i++)
                                    {
                                        if (str[i] < '0' || str[i] > '9')
                                            break;
                                        iOfs = iOfs * 10 + str[i] - '0';
                                    }
                                    i -= 2;
                                    if (ch == '-')
                                        iOfs *= -1;
                                }
                            }

                            builder.Append("" + (pageNumber + iOfs));
                            ++i;
                            break;

                        case 'n':
                        case 'N':
                            // ページ総数
                            builder.Append("" + totalPage);
                            ++i;
                            break;

                        // && prints a single '&'.
                        case '&':
                            // & をそのまま
                            builder.Append("&");
                            ++i;
                            break;

                    }
                }
                else
                {
                    builder.Append(str[i]);
                }
            }

            // 色、属性セットして文字列を結合する
            info.fontStyle = stype;
            info.fontULine = utype;
            info.fontName = strFname;
            info.fontPoint = iFsize;
            // The text after the last style change becomes the final run, even when it is empty.
            info.text = builder.ToString();
            ret.Add(info);

            return ret.ToArray();
        }
        #endregion

        #region ユーティリティ

        /// <summary>
        /// Finds a two-character code and treats a matched first character as the start of a pair:
        /// when the second does not match, the next character is skipped as well. In "&amp;&amp;L"
        /// the "&amp;L" that starts at index 1 is therefore not found.
        /// </summary>
        static int IndexOf(string searchString, string keyWord)
        {
            var strLen = searchString.Length;
            // 一応チェック
            searchString += '\0';
            // The appended '\0' lets the last real character be compared against keyWord[1]
            // without going past the end.
            for (int i = 0; i < strLen; i++)
            {
                if (searchString[i] == keyWord[0])
                {
                    if (searchString[i + 1] == keyWord[1])
                        return i;
                    i++;
                }
            }
            return -1;
        }

        /// <summary>
        /// Returns 0 when either argument is 0, and callers test for this before dividing.
        /// Otherwise it subtracts the smaller value from the larger until one divides the other: 12
        /// and 18 give 6.
        /// </summary>
        static int GetGCD(int a, int b)
        {
            if (a == 0 || b == 0)
                return 0;

            while (true)
            {
                if (a > b)
                {
                    if ((a % b) == 0) return b;
                    else a -= b;
                }
                else if (b > a)
                {
                    if ((b % a) == 0) return a;
                    else b -= a;
                }
                else if (a == b) break;
            }

            // Equal values are their own divisor.
            return a;
        }

        // 真分数を得る
        static int GetFraction(double dbl, int digit, ref int den, ref int num)
        {
            // Finds a numerator over a denominator from 2 up to 10^digit - 1 for the fraction dbl,
            // working in integers on dbl scaled by 100 * i2. A denominator that divides exactly
            // stops the search; otherwise the one with the smallest remainder so far is kept, with
            // later ones winning ties. The result is then reduced by GetGCD.
            int i;

            int i1 = (int)Math.Pow(10, digit);
            int i2;
            if (digit == 1)
                i2 = i1;
            else
                i2 = (int)Math.Pow(i1, digit);

            int iEps = 100 * i2;
            int idx = 0;
            int i3 = 2;

            // For 0.25 with digit 1, iEx is 250; denominators 2 and 3 give numerator 0, and 4
            // divides exactly, so the result is 1/4.
            int iEx = (int)(100 * i2 * dbl);

            if (iEx > 0)
            {
                for (; i3 < i1; i3++)
                {
                    // idx is 1/i3 on the same scale and i is the matching numerator; a numerator
                    // of 0 is never taken.
                    idx = (int)(1.0 / i3 * (100 * i2));
                    i = iEx / idx;

                    // 分子が単体の桁として表せれば
                    if ((iEx % idx) == 0 && i != 0)
                    {
                        num = i;
                        den = i3;
                        break;
                    }

                    // たまたま一単体桁になれば
                    int iTemp = iEx % idx;
                    if (iTemp <= iEps && i != 0)
                    {
                        num = i;
                        den = i3;
                        iEps = iTemp;
                    }
                }
            }

            // When nothing matched, num and den keep the values the caller passed in.
            int gc = GetGCD(num, den);
            den = (gc != 0) ? den / gc : den;
            num = (gc != 0) ? num / gc : num;

            return 0;
        }

        //大字に変換
        static string SetDBNum(string sourceString, double dbl, int dbNum)
        {
            // Writes a number in Japanese numerals with place units, so 1234 becomes 千二百三十四 in the
            // dbNum 1 set. Zero, strings with a thousands comma, and magnitudes below 1 are
            // converted digit by digit through SetDBNum3 instead.
            if (string.IsNullOrEmpty(sourceString))
            {
                return "";
            }
            var abs_dbl = dbl < 0 ? -dbl : dbl;
            if (dbl == 0 || sourceString.IndexOf(",") >= 0 || (abs_dbl > 0 && abs_dbl < 1))
            {
                if (dbNum == 3)
                {
                    return SetDBNum3(sourceString, 0);
                }
                else
                {
                    return SetDBNum3(sourceString, dbNum);
                }
            }

            string[] ssPlace;
            string[] ssNum;

            switch (dbNum)
            {
                case 1: ssPlace = ssPlace1; ssNum = ssNum1; break;
                case 2: ssPlace = ssPlace2; ssNum = ssNum2; break;
                default: ssPlace = ssPlace1; ssNum = ssNum3; break;
            }
            // x is the number of integer digits, taken from dbl's own string form; a minus sign is
            // not counted.
            var dgt = dbl.ToString();
            var len = dgt.Length;
            char[] ch = new char[len * 2];

            int x;
            for (x = 0; x < len; x++)
            {
                if (dgt[x] == '.') break;
            }
            if (dbl < 0) x--;

            bool b0 = true;
            int i = 0;
            int j = 0;
            // Digits are read from sourceString while x counts down to each digit's place, so the
            // first digit of 1234 gets place 3. Characters that are not digits, such as a marker
            // or a sign, are copied without using a place.
            while (x > 0)
            {
                int n;
                if (sourceString[i] < '0' || sourceString[i] > '9')
                {
                    ch[j++] = sourceString[i];
                }
                else
                {
                    // For 20000000 the 2 writes 二千, the zeros at places 6 and 5 write nothing, and
                    // the zero at place 4 writes 万, giving 二千万.
                    x--;
                    n = ((int)sourceString[i] - '0');
                    // b0: the current group of four digits has a digit whose group unit (万, 億,
                    // 兆) is not written yet. A zero at the group's end writes the unit then; a
                    // leading 1 left out (十 for 10) always writes its place.
                    if (n == 0 && (x % 4) == 0 || (n == 1 && dbNum != 2 && (x % 4) != 0))
                    {
                        if ((b0 || n == 1) && !string.IsNullOrEmpty(ssPlace[x]))
                        {
                            ch[j++] = ssPlace[x][0];
                        }
                        b0 = n == 1;
                    }
                    else if (n != 0)
                    {
                        // A nonzero digit is written with its place unit, except in the units
                        // place. In the dbNum 1 set 10 becomes 十 because the 1 is left out, while
                        // dbNum 2 writes 壱拾.
                        ch[j++] = ssNum[n][0];
                        if (x != 0)
                            ch[j++] = ssPlace[x][0];
                        b0 = ((x % 4) == 0) ? (false) : (true);
                    }
                }
                i++;
            }
            // Characters after the integer digits, such as a decimal point and its digits, are
            // converted one at a time.
            if (i < len)
            {
                for (; i < len; i++)
                {
                    if (sourceString[i] < '0' || sourceString[i] > '9')
                    {
                        ch[j++] = sourceString[i];
                    }
                    else
                    {
                        ch[j++] = ssNum[(int)sourceString[i] - '0'][0];
                    }
                }
            }

            return new string(ch, 0, j);
        }

        //証書大字に変換
        static string SetDBNum3(string sourceString, int dbNum)
        {
            // Replaces each ASCII digit with the first character of the chosen table and keeps
            // every other character, so the length is unchanged. dbNum 0 gives full-width digits,
            // 1 the ssNum1 set, and any other value the ssNum2 set.
            string[] ssNum = ssNum3;
            switch (dbNum)
            {
                case 0:
                    break;
                case 1:
                    ssNum = ssNum1;
                    break;
                default:
                    ssNum = ssNum2;
                    break;
            }

            var len = sourceString.Length;
            char[] ch = new char[len * 2];
            int i = 0;
            for (; i < len; i++)
            {
                if (sourceString[i] < '0' || sourceString[i] > '9')
                {
                    ch[i] = sourceString[i];
                }
                else
                {
                    ch[i] = ssNum[(int)sourceString[i] - '0'][0];
                }
            }

            return new string(ch, 0, i);
        }

        static string GetDoubleString(string sourceString)
        {
            // Extracts the number of a condition tag. ASCII or full-width digits and points are
            // kept up to the first ']' or full-width bracket, and any other character is skipped,
            // so "=1.5]0.0" gives "1.5". Full-width characters are kept as they are, and an empty
            // input gives null.
            if (string.IsNullOrEmpty(sourceString))
            {
                return null;
            }

            var len = sourceString.Length;
            char[] ch = new char[len];
            int j = 0;

            for (int i = 0; i < len; i++)
            {
                if (sourceString[i] == ']' || sourceString[i] == '］')
                    break;

                if ('9' >= sourceString[i] && sourceString[i] >= '0' || sourceString[i] == '.')
                {
                    ch[j++] = sourceString[i];
                }
                else if ('９' >= sourceString[i] && sourceString[i] >= '０' || sourceString[i] == '．')
                {
                    ch[j++] = sourceString[i];
                }
            }
            return new string(ch, 0, j);

        }
        #endregion


    }
}
