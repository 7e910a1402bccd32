// Stand-in for View (JalvoRia.ExcelCreator.Xlsx.View), the page renderer of the PDF part, whose
// source is not in the project. It serves PDFCreator: SetDpi, Document, GetDefaultRowHeight,
// SetDefaultFont, SavePDF and the PDFPageSaved event. SavePDF draws, for each page rectangle
// PDFCreator computed (ViewData.pageRect, sheets in order, hidden sheets left out), the cells'
// formatted text and their borders at their places through ViewGraphics onto a JalvoRia.PDF
// document, raises PDFPageSaved after each page and ends when a handler sets Stop (the pages
// drawn so far are written). Plain on purpose: a solid fill is drawn but not the other
// patterns, diagonal lines, headers/footers, drawing objects and images; text does not wrap;
// left-aligned text runs on into empty cells to its right, as in a sheet.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using PDF = JalvoRia.PDF;

namespace JalvoRia.ExcelCreator.Xlsx {
	using FontStyle = System.Drawing.FontStyle;

	public class View {
		public delegate void PDFPageSavedEventHandler( object sender, PDFPageSavedEventArgs e );
		/// <summary>Raised after each page; setting Stop ends the job.</summary>
		public event PDFPageSavedEventHandler PDFPageSaved;

		int dpiX = 96;
		int dpiY = 96;
		Document document;
		string defFontName = "ＭＳ Ｐゴシック";
		double defFontPoint = 11;

		public void SetDpi( int x, int y ) {
			dpiX = x;
			dpiY = y;
		}

		public Document Document {
			get { return document; }
			set { document = value; }
		}

		/// <summary>The height in points of a row in the default font (the font's line height and descent, 3/4 of it).</summary>
		public static double GetDefaultRowHeight( string fontName, double fontPoint ) {
			using ( Font font = new Font( fontName, ( float )( fontPoint + 0.5 ) ) ) {
				int lineHeight = font.Height;
				int emHeight = font.FontFamily.GetEmHeight( FontStyle.Regular );
				int cellDescent = font.FontFamily.GetCellDescent( FontStyle.Regular );
				int lineDescent = Tools.Round5( cellDescent * lineHeight, ( double )emHeight );
				return ( lineHeight + lineDescent ) * 15.0 / 20.0;
			}
		}

		/// <summary>The font for cells whose text names none.</summary>
		public void SetDefaultFont( string fontName, double fontPoint, int fontStyle, int fontULine, int charWidth ) {
			if ( !String.IsNullOrEmpty( fontName ) ) { defFontName = fontName; }
			if ( fontPoint > 0 ) { defFontPoint = fontPoint; }
		}

		/// <summary>
		/// Writes the pages of the first sheetCount sheets to s, which is flushed and left open.
		/// </summary>
		public void SavePDF( Stream s, int sheetCount ) {
			document.IsProcessing = true;
			try {
				using ( PDF.Document pdf = new PDF.Document() ) {
					pdf.Title = document.PDFTitle;
					pdf.Author = document.PDFAuthor;
					pdf.Subject = document.PDFSubject;
					pdf.Application = document.PDFApplication;

					int total = 0;
					for ( int i = 0; i < sheetCount; i++ ) {
						ViewData vd = document.ViewData[ i ];
						if ( vd.isVisible ) { total += vd.pageRect.Count; }
					}

					int pageNumber = 0;
					bool stop = false;
					for ( int i = 0; i < sheetCount && !stop; i++ ) {
						ViewData vd = document.ViewData[ i ];
						if ( !vd.isVisible ) { continue; }
						foreach ( Rectangle pageRect in vd.pageRect ) {
							PDF.Drawing.Graphics pg = pdf.AddPage( vd.paperWidth, vd.paperHeight, dpiX, dpiY );
							ViewGraphics vg = new ViewGraphics( null, pg, pdf, 1 );
							vg.ImageType = document.PDFImageType == ImageType.Jpeg ? PDF.Objects.ImageObject.ImageType.ImageTypeJpeg :
										document.PDFImageType == ImageType.Png ? PDF.Objects.ImageObject.ImageType.ImageTypePng :
										PDF.Objects.ImageObject.ImageType.ImageTypeNone;
							DrawPage( vg, vd, pageRect );
							pageNumber++;

							PDFPageSavedEventArgs e = new PDFPageSavedEventArgs( pageNumber, total );
							if ( PDFPageSaved != null ) { PDFPageSaved( this, e ); }
							if ( e.Stop ) {
								stop = true;
								break;
							}
						}
					}

					// PDFsharp writes no document without pages: an empty one gets one blank page
					if ( pdf.PageCount == 0 ) {
						ViewData vd = document.ViewData[ 0 ];
						pdf.AddPage( vd.paperWidth, vd.paperHeight, dpiX, dpiY );
					}
					pdf.Save( s );
				}
			} finally {
				s.Flush();
				document.IsProcessing = false;
			}
		}

		// one cell of a page: its place (columns, rows), its style and its text
		class PageCell {
			public int col, row, endCol, endRow;
			public CellAttrInfo attr;
			public TextInfo[] text;
		}

		void DrawPage( ViewGraphics g, ViewData vd, Rectangle pageRect ) {
			int firstCol = pageRect.X, lastCol = pageRect.Width;
			int firstRow = pageRect.Y, lastRow = pageRect.Height;
			if ( lastCol < firstCol || lastRow < firstRow ) { return; }

			// left edges of the page's columns and top edges of its rows (one more for the end)
			int[] colX = new int[ lastCol - firstCol + 2 ];
			int[] rowY = new int[ lastRow - firstRow + 2 ];
			colX[ 0 ] = vd.marginArea.X;
			for ( int c = firstCol; c <= lastCol; c++ ) { colX[ c - firstCol + 1 ] = colX[ c - firstCol ] + vd.cellWidth[ c ]; }
			rowY[ 0 ] = vd.marginArea.Y;
			for ( int r = firstRow; r <= lastRow; r++ ) { rowY[ r - firstRow + 1 ] = rowY[ r - firstRow ] + vd.cellHeight[ r ]; }

			// the cells whose top-left corner is on this page, read back from the work stream
			List<PageCell> cells = new List<PageCell>();
			HashSet<long> filled = new HashSet<long>();
			foreach ( CellData cd in vd.cellData ) {
				if ( cd.start.X < firstCol || cd.start.X > lastCol || cd.start.Y < firstRow || cd.start.Y > lastRow ) { continue; }
				PageCell pc = new PageCell();
				pc.col = cd.start.X;
				pc.row = cd.start.Y;
				pc.endCol = Math.Min( Math.Max( cd.start.Width, pc.col ), lastCol );
				pc.endRow = Math.Min( Math.Max( cd.start.Height, pc.row ), lastRow );

				int attr = 0, length = 0;
				document.Seek( cd.pos, SeekOrigin.Begin );
				document.Read( ref attr );
				document.Read( ref length );
				if ( length != 0 ) {
					pc.text = new TextInfo[ document.GetTextInfoCount() ];
					document.ReadTextInfo( pc.text );
					for ( int c = pc.col; c <= pc.endCol; c++ ) {
						for ( int r = pc.row; r <= pc.endRow; r++ ) { filled.Add( ( ( long )r << 32 ) | ( uint )c ); }
					}
				}
				pc.attr = ( attr >= 0 && attr < vd.attrInfo.Count ) ? vd.attrInfo[ attr ] : new CellAttrInfo();
				cells.Add( pc );
			}

			foreach ( PageCell pc in cells ) {
				Rectangle rc = Rectangle.FromLTRB( colX[ pc.col - firstCol ], rowY[ pc.row - firstRow ], colX[ pc.endCol - firstCol + 1 ], rowY[ pc.endRow - firstRow + 1 ] );
				if ( pc.attr.pattern == 1 ) {
					using ( SolidBrush b = new SolidBrush( FromColorRef( pc.attr.backPal ) ) ) { g.FillRectangle( b, rc ); }
				}
			}
			foreach ( PageCell pc in cells ) {
				if ( pc.text != null ) { DrawText( g, vd, pc, colX, rowY, firstCol, firstRow, lastCol, filled ); }
			}
			foreach ( PageCell pc in cells ) {
				Rectangle rc = Rectangle.FromLTRB( colX[ pc.col - firstCol ], rowY[ pc.row - firstRow ], colX[ pc.endCol - firstCol + 1 ], rowY[ pc.endRow - firstRow + 1 ] );
				DrawBorder( g, pc.attr.left, pc.attr.leftPal, rc.Left, rc.Top, rc.Left, rc.Bottom );
				DrawBorder( g, pc.attr.top, pc.attr.topPal, rc.Left, rc.Top, rc.Right, rc.Top );
				DrawBorder( g, pc.attr.right, pc.attr.rightPal, rc.Right, rc.Top, rc.Right, rc.Bottom );
				DrawBorder( g, pc.attr.bottom, pc.attr.bottomPal, rc.Left, rc.Bottom, rc.Right, rc.Bottom );
			}
		}

		void DrawText( ViewGraphics g, ViewData vd, PageCell pc, int[] colX, int[] rowY, int firstCol, int firstRow, int lastCol, HashSet<long> filled ) {
			string text = "";
			foreach ( TextInfo t in pc.text ) { text += t.text; }
			text = text.TrimEnd( '\n' );
			if ( text.Length == 0 ) { return; }
			TextInfo ti = pc.text[ 0 ];

			// alcH: 0 general (numbers right, text left), 1 left, 2 center, 3 right, 6 center across
			StringFormat sf = new StringFormat();
			switch ( pc.attr.alcH ) {
			case 0: sf.Alignment = ti.type == 1 ? StringAlignment.Far : StringAlignment.Near; break;
			case 2: case 6: sf.Alignment = StringAlignment.Center; break;
			case 3: sf.Alignment = StringAlignment.Far; break;
			default: sf.Alignment = StringAlignment.Near; break;
			}
			// alcV: 0 top, 1 center, 2 bottom
			sf.LineAlignment = pc.attr.alcV == 0 ? StringAlignment.Near : pc.attr.alcV == 1 ? StringAlignment.Center : StringAlignment.Far;

			int endCol = pc.endCol;
			if ( sf.Alignment == StringAlignment.Near && pc.endCol == pc.col && pc.endRow == pc.row ) {
				// runs on into the empty cells to its right
				while ( endCol < lastCol && !filled.Contains( ( ( long )pc.row << 32 ) | ( uint )( endCol + 1 ) ) ) { endCol++; }
			}
			int pad = Math.Max( 1, dpiX * 2 / 72 );
			RectangleF rc = RectangleF.FromLTRB( colX[ pc.col - firstCol ] + pad, rowY[ pc.row - firstRow ], colX[ endCol - firstCol + 1 ] - pad, rowY[ pc.endRow - firstRow + 1 ] );

			FontStyle style = FontStyle.Regular;
			if ( ( ti.fontStyle & 1 ) != 0 ) { style |= FontStyle.Bold; }
			if ( ( ti.fontStyle & 2 ) != 0 ) { style |= FontStyle.Italic; }
			if ( ( ti.fontStyle & 4 ) != 0 ) { style |= FontStyle.Strikeout; }
			if ( ti.fontULine != 0 ) { style |= FontStyle.Underline; }
			double point = ( ti.fontPoint > 0 ? ti.fontPoint : defFontPoint ) * ( vd.scale > 0 ? vd.scale : 100 ) / 100.0;
			using ( Font font = new Font( String.IsNullOrEmpty( ti.fontName ) ? defFontName : ti.fontName, ( float )point, style, GraphicsUnit.Point ) )
			using ( SolidBrush brush = new SolidBrush( ti.textColor.A == 0 ? Color.Black : ti.textColor ) ) {
				g.DrawString( text, font, brush, rc, sf );
			}
		}

		// style (attribute value): 1 thin, 2 medium, 3 dashed, 4 dotted, 5 thick, 6 double, 7 hair,
		// 8 medium dashed, 9 dash dot, 10 medium dash dot, 11 dash dot dot, 12 medium dash dot dot,
		// 13 slant dash dot; 0 or less: none
		void DrawBorder( ViewGraphics g, int style, int colorRef, int x1, int y1, int x2, int y2 ) {
			if ( style <= 0 ) { return; }
			double points;
			switch ( style ) {
			case 7: points = 0.25; break;
			case 2: case 6: case 8: case 10: case 12: case 13: points = 1.5; break;
			case 5: points = 2.25; break;
			default: points = 0.75; break;
			}
			using ( Pen pen = new Pen( FromColorRef( colorRef ), ( float )( points * dpiY / 72 ) ) ) {
				switch ( style ) {
				case 3: case 8: pen.DashStyle = DashStyle.Dash; break;
				case 4: pen.DashStyle = DashStyle.Dot; break;
				case 9: case 10: case 13: pen.DashStyle = DashStyle.DashDot; break;
				case 11: case 12: pen.DashStyle = DashStyle.DashDotDot; break;
				}
				g.DrawLine( pen, x1, y1, x2, y2 );
			}
		}

		// 0x00BBGGRR
		static Color FromColorRef( int c ) {
			return Color.FromArgb( c & 0xff, ( c >> 8 ) & 0xff, ( c >> 16 ) & 0xff );
		}
	}
}
