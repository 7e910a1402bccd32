using System;
using System.Collections.Generic;
using System.Drawing;

namespace JalvoRia.ExcelCreator {
	/// <summary>
	/// What Document reads from one sheet for the page renderer. The "Org" fields are the values as
	/// stored in the workbook (paper in 1/10 mm, margins in mm, header/footer in 1/10 mm, column
	/// widths in 1/256 character, row heights in 1/100 point); the others are in dots at the
	/// output dpi and are filled by PDFCreator. The lists are created up front.
	/// </summary>
	public class ViewData : IDisposable {
		public string sheetName;
		/// <summary>Pages to output, for FromTo ("1-99999").</summary>
		public string area;
		public bool isVisible;

		// default font (font 0)
		public string defFontName;
		public double defFontPoint;
		public int defFontColor;
		public int defFontStyle;
		public int defFontULine;

		// header / footer ("&L", "&C", "&R" sections)
		public string headerString;
		public string footerString;

		// cell styles, number formats and fonts; attrCount and fontCount are the highest index
		public int attrCount;
		public List<CellAttrInfo> attrInfo = new List<CellAttrInfo>();
		public string[] formatArray = new string[0];
		public int fontCount;
		public List<FontInfo> fontInfo = new List<FontInfo>();

		// cells: where each record lies in the work stream
		public int dataCount;
		public List<CellData> cellData = new List<CellData>();

		// drawing objects
		public int shapeCount;
		public List<ShapeInfo> shapeInfo = new List<ShapeInfo>();

		// page setup as stored
		public int paperKind;
		public int scale;
		public int orientation;
		public int resolution;
		public int paperWidthOrg;
		public int paperHeightOrg;
		public string paperName;
		public bool userPaper;
		public Rectangle marginOrg;
		public int headerOrg;
		public int footerOrg;
		public int order;
		public int center;

		// column widths and row heights as stored
		public int[] widthOrg = new int[0];
		public int[] heightOrg = new int[0];

		// manual page breaks (column / row numbers)
		public List<int> breakV = new List<int>();
		public List<int> breakH = new List<int>();

		// in dots at the output dpi
		public int paperWidth;
		public int paperHeight;
		public int headerMargin;
		public int footerMargin;
		/// <summary>X left, Y top, Width right, Height bottom margin.</summary>
		public Rectangle marginArea;
		public int[] cellWidth = new int[0];
		public int[] cellHeight = new int[0];

		/// <summary>One per output page: X first column, Y first row, Width last column, Height last row.</summary>
		public int pageRectCount;
		public List<Rectangle> pageRect = new List<Rectangle>();

		/// <summary>Frees the shapes' images.</summary>
		public void Dispose() {
			foreach ( ShapeInfo si in shapeInfo ) {
				if ( si.image != null ) {
					si.image.Dispose();
					si.image = null;
				}
			}
			shapeInfo.Clear();
			cellData.Clear();
		}
	}

	/// <summary>
	/// One cell: start is X first column, Y first row, Width last column, Height last row (the same
	/// as X, Y for a cell that is not merged); pos is where its record starts in the work stream
	/// (attribute index, text length, then the text runs when the length is not 0).
	/// </summary>
	public class CellData {
		public long pos;
		public Rectangle start;
	}

	/// <summary>
	/// One drawing object. rect holds the packed anchor values (start x, start y, end x, end y).
	/// </summary>
	public class ShapeInfo {
		public int shapeType;
		public int angle;
		public int yellowPoint1;
		public int yellowPoint2;
		public bool flipH;
		public bool flipV;
		public int drawType;
		public Rectangle rect;
		/// <summary>Null when the shape has no line.</summary>
		public ShapeLine shapeLine;
		public ShapeFill shapeFill = new ShapeFill();
		public ShapeText shapeText = new ShapeText();
		public Image image;
	}

	/// <summary>
	/// Text of a drawing object: alignment (TextH / TextV), orientation (alcO97: 0, 90, 180 or 255
	/// stacked), margin, line space and pos, where its TextInfo runs start in the work stream
	/// (-1 none).
	/// </summary>
	public class ShapeText {
		public int margin;
		public byte alcH;
		public byte alcV;
		public byte alcO97;
		public int space;
		public long pos = -1;
	}

	/// <summary>
	/// A report written to a work file (fileName); isReload is set once its values are read again.
	/// </summary>
	public class ReportInfo {
		public string fileName = "";
		public bool isReload;
	}
}
