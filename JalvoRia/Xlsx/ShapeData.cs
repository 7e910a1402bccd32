using System;
using System.Drawing;

namespace JalvoRia.ExcelCreator
{
    /// <summary>
    /// Line, fill and text settings handed to AddImage, AddLine, AddShape and AddTextBox.
    /// Colours are 0xRRGGBB (only the low 24 bits are used). lineStyle holds the one-based dash
    /// style in its low nibble and the compound line type above it; arrowTypeS/E hold the end
    /// type in bits 0-3, the width in bits 4-5 and the length in bits 6-7. fontPoint is in
    /// hundredths of a point (1100 = 11 pt), fontStyle bit 0 is bold and bit 1 italic.
    /// </summary>
    public class DrawValue
    {
        public int lineColor;
        public int lineWeight;
        public int lineStyle;
        public bool islnNoFill;
        public int arrowTypeS;
        public int arrowTypeE;
        public int fillColor;
        public bool isNoFill;
        public string fontName;
        public int fontPoint;
        public int fontColor;
        public int fontStyle;
        public int fontULine;
        public int textAlign;
        public int textAnchor;
        public int textVertical;
    }

    /// <summary>
    /// Text margins of a shape: X left, Y top, Width right, Height bottom. Read as a single int
    /// it gives the left margin.
    /// </summary>
    public struct ShapeMargin
    {
        public int X;
        public int Y;
        public int Width;
        public int Height;

        public static explicit operator int(ShapeMargin margin)
        {
            return margin.X;
        }
    }

    /// <summary>
    /// What GetShapeData reports about one drawing object. Colours are packed with red in the
    /// low byte (-1 lineColor = no line).
    /// </summary>
    public class ShapeData
    {
        public int shapeType;
        public int angle;
        public int yellowPoint1;
        public int yellowPoint2;
        public bool flipH;
        public bool flipV;
        public int drawType;
        public int lineColor;
        public int lineWidth;
        public int lineDash;
        public int lineStyle;
        public int arrowStyleS;
        public int arrowStyleE;
        public int arrowSizeS;
        public int arrowSizeE;
        public bool isNoFill;
        public bool isHalfCls;
        public int fillEffect;
        public int fillColor;
        public ShapeMargin textMargin;
        public bool isImage;
        public Image image;
        public bool isTextBox;
    }

    /// <summary>
    /// Anchor of a drawing object: start and end cells (sx, sy, ex, ey), their offsets in pixels
    /// (sxh, syv, exh, eyv) and each cell/offset pair packed into one value (sxt, syt, ext, eyt).
    /// </summary>
    public class ShapePosition
    {
        public ushort sx;
        public ushort sxh;
        public ushort sy;
        public ushort syv;
        public ushort ex;
        public ushort exh;
        public ushort ey;
        public ushort eyv;
        public int sxt;
        public int syt;
        public int ext;
        public int eyt;
    }

    /// <summary>
    /// Layout of a text box: alignment (alcH 1 left, 5 centre, 6 right; alcV 1 top, 2 centre,
    /// 3 bottom), text orientation, the number of paragraphs (row) and the run count of each
    /// paragraph (col).
    /// </summary>
    public class TextBoxInfo
    {
        public short alcH;
        public short alcV;
        public short rot;
        public int row;
        public int[] col;
    }

    /// <summary>
    /// One run of a text box: its text, font, size in points, style bits (1 bold, 2 italic),
    /// underline and colour (red in the low byte).
    /// </summary>
    public class TextBoxData
    {
        public string text;
        public string fontName;
        public double fontPoint;
        public int fontStyle;
        public int fontULine;
        public int fontColor;
    }
}
