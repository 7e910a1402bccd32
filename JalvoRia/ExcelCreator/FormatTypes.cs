using System;
using System.Drawing;

namespace JalvoRia.ExcelCreator
{
    /// <summary>
    /// A colour name of a number format ("[Red]", "[Color10]") and its palette index.
    /// </summary>
    public class ColorTable
    {
        public string colorName;
        public short color;

        public ColorTable(string colorName, short color)
        {
            this.colorName = colorName;
            this.color = color;
        }
    }

    /// <summary>
    /// One run of text with its font (a part of a header/footer string or of a cell text).
    /// </summary>
    public struct TextInfo
    {
        /// <summary>0 plain text, 1 a field (page number and the like).</summary>
        public int type;
        public string text;
        public string fontName;
        public double fontPoint;
        public int fontStyle;
        public int fontULine;
        /// <summary>Palette index or 0xBBGGRR value.</summary>
        public int fontColor;
        public Color textColor;
        public bool isEmpty;
    }

    /// <summary>
    /// Splits a date serial (1900 date system, with its 29 February 1900) into its parts and
    /// gives the names used by date formats: weekdays (index = serial mod 7, 0 Saturday), months
    /// and the Japanese era.
    /// </summary>
    public class FormatDateTime
    {
        public static readonly string[] longWeek = { "土曜日", "日曜日", "月曜日", "火曜日", "水曜日", "木曜日", "金曜日" };
        public static readonly string[] shortWeek = { "土", "日", "月", "火", "水", "木", "金" };
        public static readonly string[] longWeekAlpha = { "Saturday", "Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday" };
        public static readonly string[] shortWeekAlpha = { "Sat", "Sun", "Mon", "Tue", "Wed", "Thu", "Fri" };
        public static readonly string[] normalMonth = { "January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December" };
        public static readonly string[] shortMonth = { "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };
        public static readonly string[] veryShortMonth = { "J", "F", "M", "A", "M", "J", "J", "A", "S", "O", "N", "D" };

        // Eras: first day, full name, initial.
        private static readonly DateTime[] eraStart = { new DateTime(1868, 9, 8), new DateTime(1912, 7, 30), new DateTime(1926, 12, 25), new DateTime(1989, 1, 8), new DateTime(2019, 5, 1) };
        private static readonly string[] eraName = { "明治", "大正", "昭和", "平成", "令和" };
        private static readonly string[] eraInitial = { "M", "T", "S", "H", "R" };

        public int internalYear;
        public int internalMonth;
        public int internalDay;
        public int internalHour;
        public int internalMinute;
        public int internalSecond;

        /// <summary>
        /// Takes a date serial. Returns false for values outside 0 .. 31 December 9999.
        /// Serial 0 is shown as 0 January 1900 and serial 60 as 29 February 1900.
        /// </summary>
        public bool SetDate(double serial)
        {
            if (double.IsNaN(serial) || serial < 0 || serial >= 2958466.0) return false;

            long days = (long)Math.Floor(serial);
            long seconds = (long)Math.Round((serial - days) * 86400.0);
            if (seconds >= 86400) { days++; seconds -= 86400; }
            if (days >= 2958466) return false;

            internalHour = (int)(seconds / 3600);
            internalMinute = (int)(seconds / 60 % 60);
            internalSecond = (int)(seconds % 60);

            if (days == 0)
            {
                internalYear = 1900; internalMonth = 1; internalDay = 0;
            }
            else if (days == 60)
            {
                internalYear = 1900; internalMonth = 2; internalDay = 29;
            }
            else
            {
                // Serials after 60 count the day that did not exist.
                DateTime date = new DateTime(1899, 12, 31).AddDays(days < 60 ? days : days - 1);
                internalYear = date.Year; internalMonth = date.Month; internalDay = date.Day;
            }
            return true;
        }

        private int EraIndex()
        {
            if (internalYear < 1868) return -1;
            DateTime date = new DateTime(internalYear, internalMonth, Math.Max(1, Math.Min(internalDay, DateTime.DaysInMonth(internalYear, internalMonth))));
            for (int i = eraStart.Length - 1; i >= 0; i--)
            {
                if (date >= eraStart[i]) return i;
            }
            return 0;
        }

        /// <summary>The year in the Japanese era (the western year before the first era).</summary>
        public int GetWareki()
        {
            int era = EraIndex();
            if (era < 0) return internalYear;
            return internalYear - eraStart[era].Year + 1;
        }

        /// <summary>The era's name: its initial for g, its first character for gg, all of it for ggg.</summary>
        public string GetNengo(int length)
        {
            int era = EraIndex();
            if (era < 0) return "";
            if (length <= 1) return eraInitial[era];
            if (length == 2) return eraName[era].Substring(0, 1);
            return eraName[era];
        }
    }
}
