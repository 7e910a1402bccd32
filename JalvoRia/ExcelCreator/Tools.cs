using System;
using System.Drawing;

namespace JalvoRia.ExcelCreator
{
    /// <summary>
    /// Small numeric and colour helpers. Colours as numbers are Windows COLORREF values
    /// (0x00BBGGRR) unless said otherwise.
    /// </summary>
    internal static class Tools
    {
        /// <summary>The highest paper kind number of the printer settings (DMPAPER_LAST).</summary>
        internal const int MaxPaper = 118;

        // The default 56-colour palette (0xRRGGBB) at indexes 8..63; 0..7 repeat 8..15.
        private static readonly int[] defaultPalette = {
            0x000000, 0xFFFFFF, 0xFF0000, 0x00FF00, 0x0000FF, 0xFFFF00, 0xFF00FF, 0x00FFFF,
            0x000000, 0xFFFFFF, 0xFF0000, 0x00FF00, 0x0000FF, 0xFFFF00, 0xFF00FF, 0x00FFFF,
            0x800000, 0x008000, 0x000080, 0x808000, 0x800080, 0x008080, 0xC0C0C0, 0x808080,
            0x9999FF, 0x993366, 0xFFFFCC, 0xCCFFFF, 0x660066, 0xFF8080, 0x0066CC, 0xCCCCFF,
            0x000080, 0xFF00FF, 0xFFFF00, 0x00FFFF, 0x800080, 0x800000, 0x008080, 0x0000FF,
            0x00CCFF, 0xCCFFFF, 0xCCFFCC, 0xFFFF99, 0x99CCFF, 0xFF99CC, 0xCC99FF, 0xFFCC99,
            0x3366FF, 0x33CCCC, 0x99CC00, 0xFFCC00, 0xFF9900, 0xFF6600, 0x666699, 0x969696,
            0x003366, 0x339966, 0x003300, 0x333300, 0x993300, 0x993366, 0x333399, 0x333333,
        };

        /// <summary>Windows RGB(): red in the low byte, blue in bits 16-23.</summary>
        internal static uint RGB(int r, int g, int b)
        {
            return (uint)((r & 0xff) | ((g & 0xff) << 8) | ((b & 0xff) << 16));
        }

        /// <summary>Turns 0xRRGGBB (the order of the XML) into 0xBBGGRR and back.</summary>
        internal static int GetColorRGB(int color)
        {
            return ((color >> 16) & 0xff) | (color & 0xff00) | ((color & 0xff) << 16);
        }

        /// <summary>The default palette colour of index (black outside 0..63).</summary>
        internal static Color GetDefaultPalette(int index)
        {
            if (index < 0 || index >= defaultPalette.Length) return Color.Black;
            return Color.FromArgb(255, Color.FromArgb(defaultPalette[index]));
        }

        /// <summary>The default palette colour of index as COLORREF (black outside 0..63).</summary>
        internal static uint GetDefaultPaletteRGB(int index)
        {
            if (index < 0 || index >= defaultPalette.Length) return 0;
            return (uint)GetColorRGB(defaultPalette[index]);
        }

        /// <summary>low in the low 16 bits, high in the high 16 bits.</summary>
        internal static int MakeLong(int low, int high)
        {
            return (int)(((uint)low & 0xffff) | ((uint)high << 16));
        }

        /// <summary>value / divisor rounded half away from zero.</summary>
        internal static int Round5(double value, double divisor)
        {
            return (int)Math.Round(value / divisor, MidpointRounding.AwayFromZero);
        }

        /// <summary>value / divisor in whole numbers, rounded half away from zero.</summary>
        internal static int Round9(int value, int divisor)
        {
            if (divisor == 0) return 0;
            return (int)Math.Round((double)value / divisor, MidpointRounding.AwayFromZero);
        }

        /// <summary>The number at the start of s (after blanks and a sign), 0 when there is none (_wtoi).</summary>
        internal static int wtoi(string s)
        {
            if (s == null) return 0;
            int i = 0;
            while (i < s.Length && char.IsWhiteSpace(s[i])) i++;
            bool negative = false;
            if (i < s.Length && (s[i] == '-' || s[i] == '+')) { negative = s[i] == '-'; i++; }
            long value = 0;
            while (i < s.Length && s[i] >= '0' && s[i] <= '9')
            {
                value = value * 10 + (s[i] - '0');
                if (value > int.MaxValue) { value = int.MaxValue; }
                i++;
            }
            return (int)(negative ? -value : value);
        }
    }
}
