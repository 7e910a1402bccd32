/*
 * Turns System.Drawing-style drawing calls on one PDF page into PDFsharp XGraphics calls, working
 * in dots at the page's dpi. The constructor scales the XGraphics from points to dots and saves
 * that bare state. Every transform or clip change updates the world matrix or the clip list and
 * then calls Apply, which goes back to the bare state and replays the clips and then the world
 * transform. Drawing calls convert their brushes, pens, fonts and points on each call, and images
 * are fetched through the Document's Resources so each Image is converted once per document.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using GdiMatrix = System.Drawing.Drawing2D.Matrix;

namespace JalvoRia.PDF.Drawing {
	/// <summary>
	/// A PDF page's graphics with the calls of System.Drawing.Graphics, in dots at the page's dpi
	/// (origin top left). The world transform and the clip are kept here as System.Drawing
	/// values and laid on PDFsharp's XGraphics whenever one of them changes; clips are kept in
	/// page space, so they do not move with a later transform, as in GDI+. Text is drawn line by
	/// line (split at "\n") without word wrapping; text in a layout rectangle is clipped to it.
	/// Brushes: SolidBrush, and HatchBrush drawn in its foreground colour.
	/// </summary>
	public class Graphics : IDisposable {
		/// <summary>
		/// Only used to reach Resources, so that an Image drawn on several pages shares one image
		/// object.
		/// </summary>
		readonly Document document;
		readonly int dpiX, dpiY;
		XGraphics gfx;
		/// <summary>
		/// Holds only the points-to-dots scale, with no clip and no world transform; Apply always
		/// restores to it.
		/// </summary>
		XGraphicsState state;
		/// <summary>
		/// Identity at first; owned by this object and disposed when the Transform setter replaces
		/// it.
		/// </summary>
		GdiMatrix world = new GdiMatrix();
		/// <summary>
		/// Clip paths already in page dots, intersected in list order; Replace empties the list
		/// before adding.
		/// </summary>
		readonly List<XGraphicsPath> clips = new List<XGraphicsPath>();

		internal Graphics( Document document, PdfPage page, int dpiX, int dpiY ) {
			this.document = document;
			this.dpiX = dpiX;
			this.dpiY = dpiY;
			this.gfx = XGraphics.FromPdfPage( page );
			// One unit becomes one dot: at 300 dpi each unit is 72/300 = 0.24 pt, so 300 units
			// make 72 pt, one inch.
			this.gfx.ScaleTransform( 72.0 / dpiX, 72.0 / dpiY );
			// The save must come after the scale, so that restoring it keeps the scale.
			this.state = this.gfx.Save();
		}

		public void Dispose() {
			if ( gfx != null ) {
				gfx.Dispose();
				gfx = null;
			}
		}

		// lays the clips and the world transform on the XGraphics again
		void Apply() {
			// Restoring drops every earlier clip and transform, which is the only way a clip can
			// grow again; Save is needed again because Restore uses up the saved state.
			gfx.Restore( state );
			state = gfx.Save();
			foreach ( XGraphicsPath p in clips ) {
				gfx.IntersectClip( p );
			}
			// Elements are m11, m12, m21, m22, dx, dy; prepending makes the world transform act
			// before the dot scale, while the clips intersected above stay in page dots.
			float[] e = world.Elements;
			gfx.MultiplyTransform( new XMatrix( e[0], e[1], e[2], e[3], e[4], e[5] ), XMatrixOrder.Prepend );
		}

		#region transform
		public Matrix Transform {
			// Returns a copy, so changing the returned matrix does not touch this page until it is
			// assigned back.
			get { return new Matrix( world.Clone() ); }
			set {
				world.Dispose();
				world = value.TransformMatrix.Clone();
				Apply();
			}
		}

		/// <summary>
		/// Prepend is the default, as in GDI+, so a later call acts on coordinates before the
		/// earlier ones.
		/// </summary>
		public void MultiplyTransform( GdiMatrix matrix ) { MultiplyTransform( matrix, MatrixOrder.Prepend ); }
		public void MultiplyTransform( GdiMatrix matrix, MatrixOrder order ) { world.Multiply( matrix, order ); Apply(); }
		public void RotateTransform( float angle ) { RotateTransform( angle, MatrixOrder.Prepend ); }
		public void RotateTransform( float angle, MatrixOrder order ) { world.Rotate( angle, order ); Apply(); }
		public void ScaleTransform( float sx, float sy ) { ScaleTransform( sx, sy, MatrixOrder.Prepend ); }
		public void ScaleTransform( float sx, float sy, MatrixOrder order ) { world.Scale( sx, sy, order ); Apply(); }
		public void TranslateTransform( float dx, float dy ) { TranslateTransform( dx, dy, MatrixOrder.Prepend ); }
		public void TranslateTransform( float dx, float dy, MatrixOrder order ) { world.Translate( dx, dy, order ); Apply(); }
		#endregion

		#region clip
		public void SetClip( GraphicsPath path ) { SetClip( path, CombineMode.Replace ); }
		public void SetClip( Rectangle rect ) { SetClip( ( RectangleF )rect, CombineMode.Replace ); }
		public void SetClip( RectangleF rect ) { SetClip( rect, CombineMode.Replace ); }
		public void SetClip( Rectangle rect, CombineMode combineMode ) { SetClip( ( RectangleF )rect, combineMode ); }

		public void SetClip( RectangleF rect, CombineMode combineMode ) {
			using ( GraphicsPath path = new GraphicsPath() ) {
				path.AddRectangle( rect );
				SetClip( path, combineMode );
			}
		}

		public void SetClip( GraphicsPath path, CombineMode combineMode ) {
			// Works on a clone so the caller's path is left unchanged; the current world transform
			// moves it into page dots, and flattening turns curves into line points.
			using ( GraphicsPath p = ( GraphicsPath )path.Clone() ) {
				p.Transform( world );
				p.Flatten();
				XGraphicsPath xp = new XGraphicsPath();
				xp.FillMode = p.FillMode == FillMode.Winding ? XFillMode.Winding : XFillMode.Alternate;
				PointF[] pts = p.PathPoints;
				byte[] types = p.PathTypes;
				List<XPoint> figure = new List<XPoint>();
				for ( int i = 0; i < pts.Length; i++ ) {
					// The mask strips the close and marker flags, so each Start point begins a new
					// polygon and ends the previous one.
					if ( ( types[ i ] & ( byte )PathPointType.PathTypeMask ) == ( byte )PathPointType.Start && figure.Count > 0 ) {
						xp.AddPolygon( figure.ToArray() );
						figure.Clear();
					}
					figure.Add( new XPoint( pts[ i ].X, pts[ i ].Y ) );
				}
				if ( figure.Count > 0 ) { xp.AddPolygon( figure.ToArray() ); }
				AddClip( xp, combineMode );
			}
		}

		public void SetClip( Region region, CombineMode combineMode ) {
			// Passing world gives the scan rectangles already in page dots; their union becomes
			// one clip path.
			RectangleF[] scans = region.GetRegionScans( world );
			XGraphicsPath xp = new XGraphicsPath();
			foreach ( RectangleF r in scans ) {
				xp.AddRectangle( r.X, r.Y, r.Width, r.Height );
			}
			AddClip( xp, combineMode );
		}

		void AddClip( XGraphicsPath xp, CombineMode combineMode ) {
			// Replace starts a new list and Intersect appends; any other mode throws, since only
			// intersections can be stacked.
			if ( combineMode == CombineMode.Replace ) {
				clips.Clear();
			} else if ( combineMode != CombineMode.Intersect ) {
				throw new NotSupportedException( "PDF clip: only Replace and Intersect." );
			}
			clips.Add( xp );
			Apply();
		}
		#endregion

		#region fill and lines
		public void FillRectangle( Brush brush, Rectangle rect ) { FillRectangle( brush, rect.X, rect.Y, rect.Width, rect.Height ); }
		public void FillRectangle( Brush brush, RectangleF rect ) { FillRectangle( brush, rect.X, rect.Y, rect.Width, rect.Height ); }
		public void FillRectangle( Brush brush, int x, int y, int width, int height ) { FillRectangle( brush, ( float )x, y, width, height ); }
		public void FillRectangle( Brush brush, float x, float y, float width, float height ) {
			// DrawRectangle with only a brush fills the rectangle without an outline, under the
			// current transform and clip.
			gfx.DrawRectangle( ToXBrush( brush ), x, y, width, height );
		}

		public void FillPolygon( Brush brush, Point[] pt ) { FillPolygon( brush, pt, FillMode.Alternate ); }
		public void FillPolygon( Brush brush, PointF[] pt ) { FillPolygon( brush, pt, FillMode.Alternate ); }
		public void FillPolygon( Brush brush, Point[] pt, FillMode fillMode ) { FillPolygon( brush, Array.ConvertAll( pt, p => ( PointF )p ), fillMode ); }
		public void FillPolygon( Brush brush, PointF[] pt, FillMode fillMode ) {
			gfx.DrawPolygon( ToXBrush( brush ), ToXPoints( pt ), fillMode == FillMode.Winding ? XFillMode.Winding : XFillMode.Alternate );
		}

		public void DrawLine( Pen pen, Point pt1, Point pt2 ) { DrawLine( pen, ( float )pt1.X, pt1.Y, pt2.X, pt2.Y ); }
		public void DrawLine( Pen pen, PointF pt1, PointF pt2 ) { DrawLine( pen, pt1.X, pt1.Y, pt2.X, pt2.Y ); }
		public void DrawLine( Pen pen, int x1, int y1, int x2, int y2 ) { DrawLine( pen, ( float )x1, y1, x2, y2 ); }
		public void DrawLine( Pen pen, float x1, float y1, float x2, float y2 ) {
			gfx.DrawLine( ToXPen( pen ), x1, y1, x2, y2 );
		}

		public void DrawRectangle( Pen pen, Rectangle rect ) { DrawRectangle( pen, ( float )rect.X, rect.Y, rect.Width, rect.Height ); }
		public void DrawRectangle( Pen pen, int x, int y, int width, int height ) { DrawRectangle( pen, ( float )x, y, width, height ); }
		public void DrawRectangle( Pen pen, float x, float y, float width, float height ) {
			gfx.DrawRectangle( ToXPen( pen ), x, y, width, height );
		}

		public void DrawPolygon( Pen pen, Point[] pt ) { DrawPolygon( pen, Array.ConvertAll( pt, p => ( PointF )p ) ); }
		public void DrawPolygon( Pen pen, PointF[] pt ) {
			gfx.DrawPolygon( ToXPen( pen ), ToXPoints( pt ) );
		}
		#endregion

		#region text
		public void DrawString( string s, Font font, Brush brush, PointF pt ) { DrawString( s, font, brush, pt.X, pt.Y, null ); }
		public void DrawString( string s, Font font, Brush brush, float x, float y ) { DrawString( s, font, brush, x, y, null ); }
		public void DrawString( string s, Font font, Brush brush, PointF pt, StringFormat format ) { DrawString( s, font, brush, pt.X, pt.Y, format ); }
		public void DrawString( string s, Font font, Brush brush, RectangleF rect ) { DrawString( s, font, brush, rect, null ); }

		/// <summary>At a point the alignments place the text after (Near), around (Center) or before (Far) it.</summary>
		public void DrawString( string s, Font font, Brush brush, float x, float y, StringFormat format ) {
			// The zero-size box makes the alignments act about the point: with Center horizontally
			// and vertically, a two-line text of line height 20 has its top at y - 20 and its
			// centre at x.
			DrawLines( s, font, brush, new XRect( x, y, 0, 0 ), format );
		}

		public void DrawString( string s, Font font, Brush brush, RectangleF rect, StringFormat format ) {
			// The text clip is saved and restored around the drawing, so it is not left on the
			// page and the state that Apply restores is kept.
			XGraphicsState st = gfx.Save();
			gfx.IntersectClip( new XRect( rect.X, rect.Y, rect.Width, rect.Height ) );
			DrawLines( s, font, brush, new XRect( rect.X, rect.Y, rect.Width, rect.Height ), format );
			gfx.Restore( st );
		}

		void DrawLines( string s, Font font, Brush brush, XRect rect, StringFormat format ) {
			// Null or empty text draws nothing.
			if ( String.IsNullOrEmpty( s ) ) { return; }
			XFont xfont = ToXFont( font );
			XBrush xbrush = ToXBrush( brush );
			// Removing "\r" makes CRLF act as a line break; "a\n\nb" gives three lines.
			string[] lines = s.Replace( "\r", "" ).Split( '\n' );
			double lineHeight = xfont.GetHeight();
			double total = lines.Length * lineHeight;
			StringAlignment align = format != null ? format.Alignment : StringAlignment.Near;
			StringAlignment lineAlign = format != null ? format.LineAlignment : StringAlignment.Near;
			// Example: three lines of height 20 make a total of 60; with Far in a box at y 0 and
			// height 100, the top is 40.
			double top = lineAlign == StringAlignment.Center ? rect.Y + ( rect.Height - total ) / 2 :
						lineAlign == StringAlignment.Far ? rect.Y + rect.Height - total : rect.Y;
			XStringFormat xf = new XStringFormat();
			// Vertical placement is done above, so each line gets its own box one line high,
			// aligned Near.
			xf.LineAlignment = XLineAlignment.Near;
			xf.Alignment = align == StringAlignment.Center ? XStringAlignment.Center :
						align == StringAlignment.Far ? XStringAlignment.Far : XStringAlignment.Near;
			for ( int i = 0; i < lines.Length; i++ ) {
				// Empty lines draw nothing but keep their slot, so later lines stay in place.
				if ( lines[ i ].Length == 0 ) { continue; }
				gfx.DrawString( lines[ i ], xfont, xbrush, new XRect( rect.X, top + i * lineHeight, rect.Width, lineHeight ), xf );
			}
		}
		#endregion

		#region images
		public void DrawImage( Image image, int x, int y ) {
			// the image's own size: its pixels at its resolution, in dots of this page
			DrawImage( image, new RectangleF( x, y, image.Width * dpiX / image.HorizontalResolution, image.Height * dpiY / image.VerticalResolution ) );
		}
		public void DrawImage( Image image, Point point ) { DrawImage( image, point.X, point.Y ); }
		public void DrawImage( Image image, Rectangle rect ) { DrawImage( image, ( RectangleF )rect ); }
		void DrawImage( Image image, RectangleF rect ) {
			// The image object is shared across the document, so its embed format is the one in
			// force on its first draw.
			gfx.DrawImage( document.Resources.GetImageObject( image ).XImage, rect.X, rect.Y, rect.Width, rect.Height );
		}
		#endregion

		#region conversions
		static XColor ToXColor( Color c ) {
			return XColor.FromArgb( c.A, c.R, c.G, c.B );
		}

		static XBrush ToXBrush( Brush brush ) {
			SolidBrush sb = brush as SolidBrush;
			if ( sb != null ) { return new XSolidBrush( ToXColor( sb.Color ) ); }
			HatchBrush hb = brush as HatchBrush;
			// The hatch pattern and background colour are lost; the area is filled solid in the
			// foreground colour.
			if ( hb != null ) { return new XSolidBrush( ToXColor( hb.ForegroundColor ) ); }
			throw new NotSupportedException( "PDF brush: " + brush.GetType().Name );
		}

		static XPen ToXPen( Pen pen ) {
			// The pen width carries over in page dots; Solid and any style not listed below keep
			// PDFsharp's default solid line.
			XPen xp = new XPen( ToXColor( pen.Color ), pen.Width );
			switch ( pen.DashStyle ) {
			case DashStyle.Dash: xp.DashStyle = XDashStyle.Dash; break;
			case DashStyle.Dot: xp.DashStyle = XDashStyle.Dot; break;
			case DashStyle.DashDot: xp.DashStyle = XDashStyle.DashDot; break;
			case DashStyle.DashDotDot: xp.DashStyle = XDashStyle.DashDotDot; break;
			// A custom pattern is copied element by element as doubles.
			case DashStyle.Custom: xp.DashPattern = Array.ConvertAll( pen.DashPattern, d => ( double )d ); break;
			}
			return xp;
		}

		static XPoint[] ToXPoints( PointF[] pt ) {
			return Array.ConvertAll( pt, p => new XPoint( p.X, p.Y ) );
		}

		// the font's size in dots of this page
		XFont ToXFont( Font font ) {
			// Pixel and World sizes are taken as dots; other units go through points at the
			// vertical dpi, so 12 pt at 300 dpi gives 50 dots.
			double size = ( font.Unit == GraphicsUnit.Pixel || font.Unit == GraphicsUnit.World ) ? font.Size : font.SizeInPoints * dpiY / 72.0;
			XFontStyleEx style = XFontStyleEx.Regular;
			if ( font.Bold ) { style |= XFontStyleEx.Bold; }
			if ( font.Italic ) { style |= XFontStyleEx.Italic; }
			if ( font.Underline ) { style |= XFontStyleEx.Underline; }
			if ( font.Strikeout ) { style |= XFontStyleEx.Strikeout; }
			// Unicode encoding lets non-Latin text be embedded; the family name is passed on to
			// the installed font resolver.
			return new XFont( font.Name, size, style, new XPdfFontOptions( PdfFontEncoding.Unicode ) );
		}
		#endregion
	}

	/// <summary>A world transform, holding a System.Drawing matrix.</summary>
	public class Matrix {
		/// <summary>
		/// Wraps the given matrix without copying it; the Transform getter hands it a clone.
		/// </summary>
		readonly GdiMatrix matrix;

		public Matrix( GdiMatrix matrix ) {
			this.matrix = matrix;
		}

		public GdiMatrix TransformMatrix { get { return matrix; } }
	}
}
