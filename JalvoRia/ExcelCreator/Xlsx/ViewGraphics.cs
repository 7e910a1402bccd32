/*
 * Routes each drawing, clipping and transform call to one of two targets: a System.Drawing
 * Graphics for on-screen view output, or a PDF drawing surface from the JalvoRia PDF library. The
 * choice is made afresh in every call by comparing graphicsMode with ViewMode, so the same drawing
 * code can render a sheet either to the screen or into a PDF page. Only image drawing does extra
 * work on the PDF side: it looks up the image's resource object in the PDF document and stamps the
 * current image type on it before drawing. The caller must supply the target matching the mode
 * (Graphics for view mode; PDFGraphics, and for images also the document, for any other mode)
 * before drawing.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using PDF = JalvoRia.PDF;

namespace JalvoRia.ExcelCreator.Xlsx {
	#region ViewGraphics
	public class ViewGraphics {
		/// <summary>
		/// Every method tests graphicsMode for equality with this value, so 0 selects the screen
		/// Graphics and any other mode value selects the PDF side.
		/// </summary>
		const int ViewMode = 0;
		int graphicsMode;
		Graphics viewGraphics;
		/// <summary>
		/// Used only when graphicsMode is not ViewMode; the first two constructors leave it null,
		/// so PDFGraphics must be assigned before drawing in a non-view mode.
		/// </summary>
		PDF.Drawing.Graphics pdfGraphics;
		/// <summary>
		/// Set only by the four-argument constructor and not exposed by any property, so DrawImage
		/// in PDF mode needs an instance built with that constructor.
		/// </summary>
		PDF.Document document;
		/// <summary>
		/// Starts as ImageTypeNone in every constructor and is read only by the PDF branch of the
		/// DrawImage overloads.
		/// </summary>
		PDF.Objects.ImageObject.ImageType imageType;

		/// <summary>
		/// Leaves both targets null in view mode, so the Graphics property must be set before the
		/// first drawing call.
		/// </summary>
		public ViewGraphics() {
			this.graphicsMode = ViewMode;
			this.viewGraphics = null;
			this.pdfGraphics = null;
			this.imageType = PDF.Objects.ImageObject.ImageType.ImageTypeNone;
		}

		/// <summary>
		/// Takes a mode but no PDF surface or document, so it fits view mode; with any other mode
		/// the PDF target must still be set through PDFGraphics.
		/// </summary>
		public ViewGraphics(Graphics g, int mode) {
			this.graphicsMode = mode;
			this.viewGraphics = g;
			this.pdfGraphics = null;
			this.imageType = PDF.Objects.ImageObject.ImageType.ImageTypeNone;
		}

		/// <summary>
		/// The only constructor that supplies everything the PDF branch uses, including the
		/// document needed for image resources.
		/// </summary>
		public ViewGraphics(Graphics g, PDF.Drawing.Graphics pg, PDF.Document doc, int nGraphicsMode) {
			this.graphicsMode = nGraphicsMode;
			this.viewGraphics = g;
			this.pdfGraphics = pg;
			this.document = doc;
			this.imageType = PDF.Objects.ImageObject.ImageType.ImageTypeNone;
		}

		/// <summary>
		/// Changing this between calls switches the output target at once, because no method caches
		/// the choice.
		/// </summary>
		public int GraphicsMode 
		{ 
			get { return this.graphicsMode; }
			set { this.graphicsMode = value; }
		}// GraphicsMode

		public Graphics Graphics 
		{ 
			get { return this.viewGraphics; }
			set { this.viewGraphics = value; }
		}// Graphics

		public PDF.Drawing.Graphics PDFGraphics 
		{ 
			get { return this.pdfGraphics; }
			set { this.pdfGraphics = value; }
		}// PDFGraphics

		/// <summary>
		/// Write-only; it is read when each PDF-mode DrawImage runs, so it must be set before the
		/// images it should apply to are drawn.
		/// </summary>
		public PDF.Objects.ImageObject.ImageType ImageType { set { this.imageType = value; } }

		/// <summary>
		/// Translates between the two matrix types: in PDF mode the getter converts the PDF matrix
		/// with TransformMatrix, and the setter wraps the given System.Drawing Matrix in a new
		/// PDF.Drawing.Matrix.
		/// </summary>
		public Matrix Transform {
			get {
				if (this.graphicsMode == ViewMode) {
					return this.viewGraphics.Transform;
				}
				else {
					PDF.Drawing.Matrix m = this.pdfGraphics.Transform;
					return m.TransformMatrix;
				}
			}
			set {
				if (this.graphicsMode == ViewMode) {
					this.viewGraphics.Transform = value;
				}
				else {
					this.pdfGraphics.Transform = new PDF.Drawing.Matrix(value);
				}
			}
		}

		/// <summary>
		/// The fill, draw, clip and transform overloads below all share one pattern: the arguments
		/// are forwarded unchanged to the same-named method of whichever target the mode selects.
		/// </summary>
		public void FillRectangle(Brush brush, Rectangle rect) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.FillRectangle(brush, rect);
			}
			else {
				this.pdfGraphics.FillRectangle(brush, rect);
			}
		}// FillRectangle

		public void FillRectangle(Brush brush, RectangleF rect) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.FillRectangle(brush, rect);
			}
			else {
				this.pdfGraphics.FillRectangle(brush, rect);
			}
		}// FillRectangle

		public void FillRectangle(Brush brush, int x, int y, int width, int height) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.FillRectangle(brush, x, y, width, height);
			}
			else {
				this.pdfGraphics.FillRectangle(brush, x, y, width, height);
			}
		}// FillRectangle

		public void FillRectangle(Brush brush, float x, float y, float width, float height) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.FillRectangle(brush, x, y, width, height);
			}
			else {
				this.pdfGraphics.FillRectangle(brush, x, y, width, height);
			}
		}// FillRectangle

		/// <summary>
		/// Both polygon overloads without a FillMode pass none on, so each target applies its own
		/// default fill rule.
		/// </summary>
		public void FillPolygon(Brush brush, Point[] pt) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.FillPolygon(brush, pt);
			}
			else {
				this.pdfGraphics.FillPolygon(brush, pt);
			}
		}// FillPolygon

		public void FillPolygon(Brush brush, PointF[] pt) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.FillPolygon(brush, pt);
			}
			else {
				this.pdfGraphics.FillPolygon(brush, pt);
			}
		}// FillPolygon

		public void FillPolygon(Brush brush, Point[] pt, FillMode fillMode) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.FillPolygon(brush, pt, fillMode);
			}
			else {
				this.pdfGraphics.FillPolygon(brush, pt, fillMode);
			}
		}// FillPolygon

		public void FillPolygon(Brush brush, PointF[] pt, FillMode fillMode) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.FillPolygon(brush, pt, fillMode);
			}
			else {
				this.pdfGraphics.FillPolygon(brush, pt, fillMode);
			}
		}// FillPolygon

		public void DrawLine(Pen pen, Point pt1, Point pt2) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawLine(pen, pt1, pt2);
			}
			else {
				this.pdfGraphics.DrawLine(pen, pt1, pt2);
			}
		}// DrawLine

		public void DrawLine(Pen pen, PointF pt1, PointF pt2) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawLine(pen, pt1, pt2);
			}
			else {
				this.pdfGraphics.DrawLine(pen, pt1, pt2);
			}
		}// DrawLine

		/// <summary>
		/// In view mode the last two values go to the second-point parameters of Graphics.DrawLine,
		/// so they are an end point, not a size; for example (10, 10, 50, 10) draws a horizontal
		/// line from x 10 to x 50.
		/// </summary>
		public void DrawLine(Pen pen, int x, int y, int width, int height) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawLine(pen, x, y, width, height);
			}
			else {
				this.pdfGraphics.DrawLine(pen, x, y, width, height);
			}
		}// DrawLine

		public void DrawLine(Pen pen, float x, float y, float width, float height) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawLine(pen, x, y, width, height);
			}
			else {
				this.pdfGraphics.DrawLine(pen, x, y, width, height);
			}
		}// DrawLine

		/// <summary>
		/// Unlike DrawLine, the width and height here are a real size, so (10, 10, 50, 10) covers x
		/// 10 to 60 and y 10 to 20.
		/// </summary>
		public void DrawRectangle(Pen pen, Rectangle rect) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawRectangle(pen, rect);
			}
			else {
				this.pdfGraphics.DrawRectangle(pen, rect);
			}
		}// DrawRectangle

		public void DrawRectangle(Pen pen, int x, int y, int width, int height) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawRectangle(pen, x, y, width, height);
			}
			else {
				this.pdfGraphics.DrawRectangle(pen, x, y, width, height);
			}
		}// DrawRectangle

		public void DrawRectangle(Pen pen, float x, float y, float width, float height) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawRectangle(pen, x, y, width, height);
			}
			else {
				this.pdfGraphics.DrawRectangle(pen, x, y, width, height);
			}
		}// DrawRectangle

		public void DrawPolygon(Pen pen, Point[] pt) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawPolygon(pen, pt);
			}
			else {
				this.pdfGraphics.DrawPolygon(pen, pt);
			}
		}// DrawPolygon

		public void DrawPolygon(Pen pen, PointF[] pt) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawPolygon(pen, pt);
			}
			else {
				this.pdfGraphics.DrawPolygon(pen, pt);
			}
		}// DrawPolygon

		/// <summary>
		/// Font and brush are System.Drawing objects in both branches, so the PDF surface receives
		/// the same text styling objects as the screen.
		/// </summary>
		public void DrawString(string s, Font font, Brush brush, PointF pt) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawString(s, font, brush, pt);
			}
			else {
				this.pdfGraphics.DrawString(s, font, brush, pt);
			}
		}// DrawString

		public void DrawString(string s, Font font, Brush brush, RectangleF rect) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawString(s, font, brush, rect);
			}
			else {
				this.pdfGraphics.DrawString(s, font, brush, rect);
			}
		}// DrawString

		public void DrawString(string s, Font font, Brush brush, PointF pt, StringFormat format) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawString(s, font, brush, pt, format);
			}
			else {
				this.pdfGraphics.DrawString(s, font, brush, pt, format);
			}
		}// DrawString

		public void DrawString(string s, Font font, Brush brush, RectangleF rect, StringFormat format) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawString(s, font, brush, rect, format);
			}
			else {
				this.pdfGraphics.DrawString(s, font, brush, rect, format);
			}
		}// DrawString

		public void DrawString(string s, Font font, Brush brush, float x, float y) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawString(s, font, brush, x, y);
			}
			else {
				this.pdfGraphics.DrawString(s, font, brush, x, y);
			}
		}// DrawString

		public void DrawString(string s, Font font, Brush brush, float x, float y, StringFormat format) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawString(s, font, brush, x, y, format);
			}
			else {
				this.pdfGraphics.DrawString(s, font, brush, x, y, format);
			}
		}// DrawString

		/// <summary>
		/// In PDF mode the image's resource object is fetched from the document and given the
		/// current imageType before the draw call, so the PDF side sees the embed format when it
		/// places the image.
		/// </summary>
		public void DrawImage(Image image, int x, int y) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawImage(image, x, y);
			}
			else {
				PDF.Objects.ImageObject o = this.document.Resources.GetImageObject(image);
				o.EmbedFormat = this.imageType;
				this.pdfGraphics.DrawImage(image, x, y);
			}
		}// DrawImage

		/// <summary>
		/// Same resource lookup as the point overload; the rectangle decides where the image is
		/// drawn and at what size.
		/// </summary>
		public void DrawImage(Image image, Rectangle rectangle) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawImage(image, rectangle);
			}
			else {
				PDF.Objects.ImageObject o = this.document.Resources.GetImageObject(image);
				o.EmbedFormat = this.imageType;
				this.pdfGraphics.DrawImage(image, rectangle);
			}
		}// DrawImage

		public void DrawImage(Image image, Point point) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.DrawImage(image, point);
			}
			else {
				PDF.Objects.ImageObject o = this.document.Resources.GetImageObject(image);
				o.EmbedFormat = this.imageType;
				this.pdfGraphics.DrawImage(image, point);
			}
		}// DrawImage

		/// <summary>
		/// The overloads without a CombineMode leave the combine rule to each target, while those
		/// from SetClip(Region, CombineMode) onward pass the rule through.
		/// </summary>
		public void SetClip(GraphicsPath path) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.SetClip(path);
			}
			else {
				this.pdfGraphics.SetClip(path);
			}
		}// SetClip

		public void SetClip(Rectangle rect) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.SetClip(rect);
			}
			else {
				this.pdfGraphics.SetClip(rect);
			}
		}// SetClip

		public void SetClip(RectangleF rect) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.SetClip(rect);
			}
			else {
				this.pdfGraphics.SetClip(rect);
			}
		}// SetClip

		/// <summary>
		/// The region is passed to the PDF surface as given, so the caller keeps ownership of it
		/// after the call.
		/// </summary>
		public void SetClip(Region region, CombineMode combineMode) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.SetClip(region, combineMode);
			}
			else {
				this.pdfGraphics.SetClip(region, combineMode);
			}
		}// SetClip

		public void SetClip(GraphicsPath path, CombineMode combineMode) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.SetClip(path, combineMode);
			}
			else {
				this.pdfGraphics.SetClip(path, combineMode);
			}
		}// SetClip

		public void SetClip(Rectangle rect, CombineMode combineMode) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.SetClip(rect, combineMode);
			}
			else {
				this.pdfGraphics.SetClip(rect, combineMode);
			}
		}// SetClip

		public void SetClip(RectangleF rect, CombineMode combineMode) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.SetClip(rect, combineMode);
			}
			else {
				this.pdfGraphics.SetClip(rect, combineMode);
			}
		}// SetClip

		/// <summary>
		/// With no MatrixOrder given, each target uses its own default order for combining the
		/// matrix with the current transform.
		/// </summary>
		public void MultiplyTransform(Matrix matrix) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.MultiplyTransform(matrix);
			}
			else {
				this.pdfGraphics.MultiplyTransform(matrix);
			}
		}// MultiplyTransform

		public void MultiplyTransform(Matrix matrix, MatrixOrder order) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.MultiplyTransform(matrix, order);
			}
			else {
				this.pdfGraphics.MultiplyTransform(matrix, order);
			}
		}// MultiplyTransform

		/// <summary>
		/// The angle is passed in degrees to both targets, as the GDI+ RotateTransform expects.
		/// </summary>
		public void RotateTransform(float angle) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.RotateTransform(angle);
			}
			else {
				this.pdfGraphics.RotateTransform(angle);
			}
		}// RotateTransform

		public void RotateTransform(float angle, MatrixOrder order) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.RotateTransform(angle, order);
			}
			else {
				this.pdfGraphics.RotateTransform(angle, order);
			}
		}// RotateTransform

		public void ScaleTransform(float sx, float sy) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.ScaleTransform(sx, sy);
			}
			else {
				this.pdfGraphics.ScaleTransform(sx, sy);
			}
		}// ScaleTransform

		public void ScaleTransform(float sx, float sy, MatrixOrder order) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.ScaleTransform(sx, sy, order);
			}
			else {
				this.pdfGraphics.ScaleTransform(sx, sy, order);
			}
		}// ScaleTransform

		/// <summary>
		/// Translation moves later drawing by dx, dy; e.g. after (100, 20) a point drawn at 0, 0
		/// lands at 100, 20 on whichever target is active.
		/// </summary>
		public void TranslateTransform(float dx, float dy) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.TranslateTransform(dx, dy);
			}
			else {
				this.pdfGraphics.TranslateTransform(dx, dy);
			}
		}// TranslateTransform

		public void TranslateTransform(float dx, float dy, MatrixOrder order) {
			if (this.graphicsMode == ViewMode) {
				this.viewGraphics.TranslateTransform(dx, dy, order);
			}
			else {
				this.pdfGraphics.TranslateTransform(dx, dy, order);
			}
		}// TranslateTransform
	}// ViewGraphics
	#endregion
}
