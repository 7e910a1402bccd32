using System;
using System.IO;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using PDFObject = JalvoRia.PDF.Objects;

namespace JalvoRia.ExcelCreator.Xlsx {
	using FontStyle = System.Drawing.FontStyle;
	/// <summary>
	/// The PDFCreator class converts an Excel document to a PDF document.
	/// </summary>
	public class PDFCreator : IDisposable {
		/// <summary>
		/// Converts one workbook, from a file or from a stream copied to a work file, into a PDF;
		/// the settings below are copied onto the document only when SavePDF runs.
		/// </summary>
		protected bool disposed = false;
		// save paramters
		string excelFileName = null;
		bool doubleMode = false;
		/// <summary>
		/// Never set in the shown code; when true, pages are split only at manual breaks and cells
		/// are shrunk to fit the page afterwards.
		/// </summary>
		bool overFit = false;
		const string productName = "ExcelCreator 2012";
		const string companyName = "JalvoRia Corp.";
		string pdfTitle = PDFCreator.productName;
		string pdfAuthor = PDFCreator.companyName;
		string pdfSubject = null;
		string pdfApplication = PDFCreator.productName;
		string pdfProducer = PDFCreator.productName;
		ImageType pdfImageType;
		string[] pdfEmbedFonts = null;
		/// <summary>
		/// Resolution in dots per inch used for all page, margin and cell sizes; 960 dpi makes an
		/// A4 width of 2100 tenths of a millimetre come out as 2100*960/254 = 7937 pixels.
		/// </summary>
		int pdfQuality = 960;
		bool isReplaceYenSign = true;

		// local variables
		string defFontName = null;
		double defFontPoint = 0;
		double heightRatio = 1;
		int charWidth = 0;
		int pageCount = 0;
		Document document = null;
		ViewData viewData = null;

		double defaultRowHeight = 13.5;
		double fontRatio = 1.0;
		string workFileName = null;
		int charHeight = 0;

		/// <summary>
		/// Initializes a new instance of the <see cref="PDFCreator"/> class from a disk file.
		/// </summary>
		/// <param name="sourceName">The Excel file name to be converted.</param>
		public PDFCreator(string sourceName) {
			this.excelFileName = sourceName;
			this.document = new Document();
			SetFileType();
		}// PDFCreator constructor

		/// <summary>
		/// Initializes a new instance of the <see cref="PDFCreator"/> class from an input stream.
		/// </summary>
		/// <param name="sourceStream">The Excel input stream to be converted.</param>
		/// <param name="excelFileType">The type of Excel document, of type <see cref="ExcelFileType"/>.</param>
		public PDFCreator(Stream sourceStream, ExcelFileType excelFileType) {
			this.document = new Document();
			this.document.ExcelFileType = excelFileType;
			CreateWorkFile(sourceStream);
		}// PDFCreator constructor

		/// <summary>
		/// Releases all unmanaged and managed resources of the <see cref="PDFCreator"/> class.
		/// </summary>
		public void Dispose() {
			Dispose(true);
			GC.SuppressFinalize(this);
		}// Dispose

		/// <summary>
		/// Releases the unmanaged resources used by the <see cref="PDFCreator"/> and optionally disposes the managed resources.
		/// </summary>
		/// <param name="disposing">
		/// <list type="bullet">
		/// <item>True to release both managed and unmanaged resources; False to release only unmanaged resources.</item>
		/// </list>
		/// </param>
		protected virtual void Dispose(bool disposing) {
			if (!this.disposed) {
				if (disposing) {
					// Deletes the temporary copy made from a source stream; it does nothing for
					// file-name sources.
					if (this.document != null) { this.document.Dispose(); }
					DeleteWorkFile();
				}
			}
			this.disposed = true;
		}// Dispose

		/// <summary>
		/// Sets the name of the Excel file to be converted.
		/// </summary>
		/// <value>The file name to be converted.</value>
		public string ExcelFileName {
			// Deletes any work file from an earlier stream source before pointing at the new file,
			// and picks the reader type from the extension.
			set {
				DeleteWorkFile();
				this.excelFileName = value;
				SetFileType();
			}
		}// ExcelFileName

		/// <summary>
		/// Gets or sets the doubleMode value.
		/// </summary>
		/// <value>
		/// <list type="bullet">
		/// <item>True to use double byte mode in pdf. False to use single byte mode.</item>
		/// </list>
		/// </value>
		public bool DoubleMode {
			get { return this.doubleMode; }
			set { this.doubleMode = value; }
		}// DoubleMode

		/// <summary>
		/// Gets or sets the name of the title used in PDF document info.
		/// </summary>
		/// <value>The title of the PDF document.</value>
		public string PDFTitle {
			get { return this.pdfTitle; }
			set { this.pdfTitle = value; }
		}// PDFTitle

		/// <summary>
		/// Gets or sets the PDF author name used in PDF document info.
		/// </summary>
		/// <value>The author of the PDF document.</value>
		public string PDFAuthor {
			get { return this.pdfAuthor; }
			set { this.pdfAuthor = value; }
		}// PDFAuthor

		/// <summary>
		/// Gets or sets the PDF subject name used in PDF document info.
		/// </summary>
		/// <value>The subject of the PDF document.</value>
		public string PDFSubject {
			get { return this.pdfSubject; }
			set { this.pdfSubject = value; }
		}// PDFSubject

		/// <summary>
		/// Gets or sets the PDF application name used in PDF document info.
		/// </summary>
		/// <value>The application that created the PDF document.</value>
		public string PDFApplication {
			get { return this.pdfApplication; }
			set { this.pdfApplication = value; }
		}// PDFApplication

		/// <summary>
		/// Gets or sets the PDF producer name used in PDF document info.
		/// </summary>
		/// <value>The producer of the PDF document.</value>
		public string PDFProducer {
			get { return this.pdfProducer; }
			set { this.pdfProducer = value; }
		}// PDFProducer

		/// <summary>
		/// Gets or sets the PDF image type.
		/// </summary>
		/// <value>The image type, of type <see cref="ImageType"/>.</value>
		public ImageType PDFImageType {
			get { return this.pdfImageType; }
			set { this.pdfImageType = value; }
		}// pdfImageType

		/// <summary>
		/// Gets or sets the name of the PDF embedded fonts.
		/// </summary>
		/// <value>An array containing the names of fonts to be embedded in the generated PDF.</value>
		public string[] PDFEmbedFonts {
			get { return this.pdfEmbedFonts; }
			// Null is ignored and keeps the previous list; a non-null array is copied, so later
			// changes by the caller have no effect.
			set {
				if (value != null) {
					this.pdfEmbedFonts = new string[value.Length];
					value.CopyTo(this.pdfEmbedFonts, 0);
				}
			}
		}// pdfEmbedFonts

		/// <summary>
		/// Gets or sets the PDF quality.
		/// </summary>
		/// <value>the dpi.</value>
		public int PDFQuality {
			get { return this.pdfQuality; }
			set { this.pdfQuality = value; }
		}// pdfQuality

		/// <summary>
		/// Sets the value that indicates whether to show yen before numbers in PDF or Excel when the Excel charset is not the native system charset.
		/// </summary>
		/// <value>
		/// true to replace yen sign with appropriate national currency sign.
		/// </value>
		public bool IsReplaceYenSign {
			set { this.isReplaceYenSign = value; }
		}// IsReplaceYenSign

		/// <summary>
		/// Saves the PDF file to the specified location.
		/// </summary>
		/// <param name="fileName">The name of the new PDF file.</param>
		/// <returns>OK if successful.</returns>
		public ErrorNo SaveAs(string fileName) {
			// An ArgumentException means a bad path and any other failure to create the file is
			// reported as a file error; SavePDF is never reached in either case.
			FileStream s = null;
			try {
				s = new FileStream(fileName, FileMode.Create);
			}
			catch (System.ArgumentException) {
				return ErrorNo.BadFileName;
			}
			catch {
				return ErrorNo.CtEaFile;
			}
			try {
				return this.SavePDF(s, false);
			}
			finally {
				s.Close();
			}
		}// SaveAs

		/// <summary>
		/// Saves the PDF file to the specified location.
		/// </summary>
		/// <param name="fileName">The name of the new PDF file.</param>
		/// <param name="delete">Not used.</param>
		/// <returns>OK if successful.</returns>
		public ErrorNo SaveAs(string fileName, bool delete) {
			FileStream s = null;
			try {
				s = new FileStream(fileName, FileMode.Create);
			}
			catch (System.ArgumentException) {
				return ErrorNo.BadFileName;
			}
			catch {
				return ErrorNo.CtEaFile;
			}
			try {
				return this.SavePDF(s, delete);
			}
			finally {
				s.Close();
			}
		}// SaveAs

		/// <summary>
		/// Saves the PDF to output stream.
		/// </summary>
		/// <param name="saveStream">The output stream.</param>
		/// <returns>OK if successful.</returns>
		public ErrorNo SaveAs(Stream saveStream) {
			return this.SavePDF(saveStream, false);
		}// SaveAs

		/// <summary>
		/// Saves the PDF to output stream.
		/// </summary>
		/// <param name="saveStream">The output stream.</param>
		/// <param name="delete">Not used.</param>
		/// <returns>OK if successful.</returns>
		public ErrorNo SaveAs(Stream saveStream, bool delete) {
			return this.SavePDF(saveStream, delete);
		}// SaveAs

		/// <summary>
		/// Saves the PDF.
		/// </summary>
		/// <param name="saveStream">The save stream.</param>
		/// <returns></returns>
		private ErrorNo SavePDF(Stream saveStream, bool delete) {
			this.document.DoubleMode = this.doubleMode;
			this.document.PDFAuthor = this.pdfAuthor;
			this.document.PDFApplication = this.pdfApplication;
			this.document.PDFEmbedFonts = this.pdfEmbedFonts;
			this.document.PDFImageType = this.pdfImageType;
			this.document.PDFProducer = this.pdfProducer;
			this.document.PDFQuality = this.pdfQuality;
			this.document.PDFSubject = this.pdfSubject;
			this.document.PDFTitle = this.pdfTitle;
			this.document.PDFIsReplaceYenSign = this.isReplaceYenSign;
			View view = new View();
			view.SetDpi(PDFQuality, PDFQuality);
			view.Document = this.document;

			int sheetCount = SetViewData(view);
			// No sheets were read, so nothing is written and the stream is left empty.
			if (sheetCount == 0) { return ErrorNo.CtEaFile; }

			view.PDFPageSaved += new View.PDFPageSavedEventHandler(view_PDFPageSaved);
			view.SavePDF(saveStream, sheetCount);
			DeleteWorkFile();
			return ErrorNo.OK;
		}// SavePDF

		#region local functions
		// convert Excel file to ViewData
		int SetViewData(View view) {
			int count = this.document.SetViewData(this.excelFileName);
			this.document.Close();
			if (count == 0) { return 0; }

			for (int i = 0; i < count; i++) {
				MakeItem(view, this.document.ViewData[i], i);
				// Yields the thread briefly between sheets.
				System.Threading.Thread.Sleep(1);
			}
			return count;
		}// SetViewData

		// convert one ViewData to printer data
		void MakeItem(View view, ViewData vd, int sheetNo) {
			int i, j;

			// make cell area size
			int fonthigh = ExTools.GetFontHeight((int)(vd.defFontPoint * 10));
			// Font height is measured at 300 dpi, so it is rescaled; at 960 dpi a height of 50
			// becomes 50*960/300 = 160.
			fonthigh = fonthigh * this.pdfQuality / 300; // compensation for scaling down on the PDF because dpi is greater

			// set default row height if next excel file is created by next instance.
			if (this.defFontName != vd.defFontName || this.defFontPoint != vd.defFontPoint) {
				this.defaultRowHeight = View.GetDefaultRowHeight(vd.defFontName, vd.defFontPoint);
				this.fontRatio = GetCharSize(vd.defFontName, vd.defFontPoint, ref this.charWidth, ref this.charHeight);
				// Scales row heights from points to pixels so a default-height row fits the
				// measured glyph height plus a leading term that grows with dpi, for example
				// (int)(0.014*960+2) = 15 at 960 dpi.
				this.heightRatio = ((double)this.charHeight + this.fontRatio * (int)(0.014 * this.pdfQuality + 2)) / (this.defaultRowHeight * this.pdfQuality / 72);
				this.defFontName = vd.defFontName;
				this.defFontPoint = vd.defFontPoint;
			}

			// set default font(numerical font) to view
			view.SetDefaultFont(vd.defFontName, vd.defFontPoint, vd.defFontStyle, vd.defFontULine, this.charWidth);

			// create the view
			if (vd.paperWidthOrg == 0 || vd.paperHeightOrg == 0) {
				int paperKind = vd.paperKind;
				Size paperSize = ExTools.GetPaperSize(paperKind);
				vd.paperWidthOrg = paperSize.Width;
				vd.paperHeightOrg = paperSize.Height;
			}

			if (vd.orientation != 0) {
				vd.paperWidth = vd.paperWidthOrg * this.pdfQuality / 254;
				vd.paperHeight = vd.paperHeightOrg * this.pdfQuality / 254;
			}
			else {
				vd.paperWidth = vd.paperWidthOrg * this.pdfQuality / 254;
				vd.paperHeight = vd.paperHeightOrg * this.pdfQuality / 254;
			}
			// Orientation 0 swaps width and height; both branches above compute the same unswapped
			// size.
			if (vd.orientation == 0) {
				int t = vd.paperWidth;
				vd.paperWidth = vd.paperHeight;
				vd.paperHeight = t;
			}
			vd.headerMargin = vd.headerOrg * this.pdfQuality / 254;
			vd.footerMargin = vd.footerOrg * this.pdfQuality / 254;
			// Margins are stored in millimetres and scaled by 10 to reach the tenths-of-millimetre
			// unit used by the paper and header sizes.
			vd.marginArea = new Rectangle((vd.marginOrg.X * 10) * this.pdfQuality / 254, (vd.marginOrg.Y * 10) * this.pdfQuality / 254, (vd.marginOrg.Width * 10) * this.pdfQuality / 254, (vd.marginOrg.Height * 10) * this.pdfQuality / 254);

			// split page vertical and horizontal
			int colCorr = vd.widthOrg.Length;
			int rowCorr = vd.heightOrg.Length;
			vd.cellWidth = new int[colCorr];
			vd.cellHeight = new int[rowCorr];

			// set cell-width
			for (i = 0; i < colCorr; i++) {
				// Column widths are in 1/256 of a character width, then scaled by the sheet's zoom
				// percentage; for example 2560 with a 70-pixel char at 100% gives 700.
				vd.cellWidth[i] = Tools.Round5(vd.widthOrg[i] * this.charWidth, 256) * vd.scale / 100;
			}

			// set cell-height
			for (i = 0; i < rowCorr; i++) {
				// Row heights are stored in hundredths of a point.
				double h = (double)(vd.heightOrg[i]) / 100.0;
				// The point-based formula is used only when the font ratio is exactly 1.0;
				// otherwise the height is scaled from the font height, with 409 as the divisor.
				int r = this.fontRatio == 1.0 ? (int)(h * this.heightRatio * this.pdfQuality / 72) : (int)(fonthigh * h / 409);
				vd.cellHeight[i] = r * vd.scale / 100;
			}

			int breakV = vd.breakV.Count - 1;
			int breakH = vd.breakH.Count - 1;
			List<int> eH = new List<int>();
			List<int> sH = new List<int>();

			// horizontal split
			int w = vd.paperWidth - vd.marginArea.X - vd.marginArea.Width; // left margin
			int ww = 0;
			sH.Add(0);
			for (i = 0; i < colCorr; i++) {
				if (overFit == false) { ww += vd.cellWidth[i]; }
				// Scans the manual vertical breaks for one equal to this column; the last entry of
				// the list is never compared.
				for (j = 0; j < breakV && vd.breakV[j] != i; j++) ;
				// A break starts a new page at column i, and the running width restarts with that
				// column so it counts toward the new page.
				if (ww > w || j < breakV) { // over right margin, break
					if (i != 0) { sH.Add(i); }
					ww = vd.cellWidth[i];
				}
			}
			// Closes the last page range with the column count, so sH holds page start columns and
			// ends with one past the last column.
			sH.Add(i);

			// vertical split
			w = vd.paperHeight - vd.marginArea.Y - vd.marginArea.Height;// top margin
			ww = 0;
			eH.Add(0);
			for (i = 0; i < rowCorr; i++) {
				if (overFit == false) { ww += vd.cellHeight[i]; }
				for (j = 0; j < breakH && vd.breakH[j] != i; j++) ;
				if (ww > w || j < breakH) { // over down margin, break
					if (i != 0) { eH.Add(i); }
					ww = vd.cellHeight[i];
				}
			}
			eH.Add(i);

			FromTo range = new FromTo(vd.area);

			// Pages are numbered in the order they are visited, so order 1 makes rows the outer
			// loop and changes which pages fall inside the print range.
			this.pageCount = 0;
			int max1 = sH.Count;
			int max2 = eH.Count;
			if (vd.order == 1) {
				max1 = eH.Count;
				max2 = sH.Count;
			}
			for (i = 1; i < max1; i++) { // horizontal
				for (j = 1; j < max2; j++) { // vertical
					this.pageCount++;
					if (range.Check(this.pageCount)) {
						if (vd.order == 1) {
							// The Rectangle holds the first column, first row, last column and
							// last row, not a width and height.
							vd.pageRect.Add(new Rectangle(sH[j - 1], eH[i - 1], sH[j] - 1, eH[i] - 1));
						}
						else {
							vd.pageRect.Add(new Rectangle(sH[i - 1], eH[j - 1], sH[i] - 1, eH[j] - 1));
						}
						vd.pageRectCount++;
					}
				}// for j - vertical
			}// for i - horizontal

			// overfit range setting
			if (overFit == true) {
				max1 = sH.Count;
				max2 = eH.Count;
				for (i = 1; i < max1; i++) { // right
					w = vd.paperWidth - vd.marginArea.X - vd.marginArea.Width;
					ww = 0;
					for (j = sH[i - 1]; j < sH[i]; j++) { ww += vd.cellWidth[j]; }
					if (w < ww) {
						// Reserves one pixel per column of the whole sheet as slack before scaling
						// the widths.
						w = w - vd.cellWidth.Length;
						for (j = sH[i - 1]; j < sH[i]; j++) {
							vd.cellWidth[j] = vd.cellWidth[j] * w / ww;
						}
					}
				}
				for (i = 1; i < max2; i++) { // bottom
					w = vd.paperHeight - vd.marginArea.Y - vd.marginArea.Height;
					ww = 0;
					for (j = eH[i - 1]; j < eH[i]; j++) { ww += vd.cellHeight[j]; }
					if (w < ww) {
						for (j = eH[i - 1]; j < eH[i]; j++) {
							vd.cellHeight[j] = vd.cellHeight[j] * w / ww;
						}
					}
				}
			}
		}// MakeItem

		/// <summary>
		/// Gets default char height
		/// </summary>
		/// <param name="fontName">Type of font.</param>
		/// <param name="fontPoint">font size.</param>
		/// <returns>Default row height in pixel where 72 pixel = 1 inch</returns>
		public double GetDefaultRowHeight(string fontName, double fontPoint) {
			double fp = fontPoint + 0.5;
			Font font = new Font(fontName, (float)fp);
			int lineHeight = font.Height;
			int emHeight = font.FontFamily.GetEmHeight(FontStyle.Regular);
			int cellDesent = font.FontFamily.GetCellDescent(FontStyle.Regular);
			int lineDesent = Tools.Round5(cellDesent * lineHeight, (double)emHeight);
			font.Dispose();

			return (double)((lineHeight + lineDesent) * 15.0) / 20.0;
		}// GetDefaultRowHeight

		/// <summary>
		/// Gets the char size.
		/// </summary>
		/// <param name="fontName">Type of font.</param>
		/// <param name="fontPoint">font size.</param>
		/// <param name="cWidth">char width in pixel at specific dpi.</param>
		/// <param name="cHeight">char height in pixel at specific dpi.</param>
		/// <returns>Ratio of the font line height to the font size.</returns>
		public double GetCharSize(string fontName, double fontPoint, ref int cWidth, ref int cHeight) {
			Hdc hdc = new Hdc("");
			Graphics g = Graphics.FromHdc(hdc.HDC);
			Font font = new Font(fontName, Tools.Round5(this.pdfQuality * fontPoint, 72), FontStyle.Regular, GraphicsUnit.Pixel, 0);

			Size csize = TextRenderer.MeasureText(g, "9", font, new Size(0, 0), TextFormatFlags.NoPadding);
			cWidth = csize.Width;
			cHeight = csize.Height;
			// Height-to-size ratio of the font; 1.0 selects the point-based row height formula in
			// MakeItem.
			double r = font.Height / font.Size;

			font.Dispose();
			g.Dispose();
			hdc.Dispose();

			return r;
		}// GetCharSize

		// set excel file type
		void SetFileType() {
			string ext = Path.GetExtension(this.excelFileName);
			// Case-insensitive; only ".xls" selects the older format, and every other extension,
			// including none, is read as the newer format.
			if (String.Compare(ext, ".xls", true) == 0) {
				this.document.ExcelFileType = ExcelFileType.Excel97;
			}
			else {
				this.document.ExcelFileType = ExcelFileType.Excel2007;
			}
		}// SetFileType

		void view_PDFPageSaved(object sender, PDFPageSavedEventArgs e) {
			// Raise the Progress event.
			CreatorProgressEventArgs arg = new CreatorProgressEventArgs(ProgressType.PDFCreate, e.PageNumber, e.TotalPage, e.Stop);
			OnProgress(arg);
			// A Stop set by any progress handler is passed back to the page saver.
			if (arg.Stop == true) { e.Stop = true; }
		}// view_PDFPageSaved

		void CreateWorkFile(Stream sourceStream) {
			// write the source stream into a temporary file
			if (!string.IsNullOrEmpty(Document.TemporaryPath)) {
				this.workFileName = Document.TemporaryPath + @"\" + Path.GetRandomFileName();
			}
			else {
				this.workFileName = Path.GetTempFileName();
			}
			try {
				// Copies the whole stream from its start; any error is swallowed, leaving an empty or
				// partial work file that later reads as zero sheets.
				sourceStream.Position = 0;
				FileStream writeStream = new FileStream(this.workFileName, FileMode.Create);
				sourceStream.CopyTo(writeStream);
				writeStream.Close();
			}
			catch { }
			this.excelFileName = this.workFileName;
		}// CreateWorkFile

		void DeleteWorkFile() {
			// delete workfile which stored source stream
			if (!string.IsNullOrEmpty(this.workFileName)) {
				File.Delete(this.workFileName);
				this.workFileName = null;
			}
		}// DeleteWorkFile

		#region Events
		CreatorProgressEventHandler h;
		/// <summary>
		/// Subscriptions use compare-and-swap retries, so adding and removing handlers from several
		/// threads never loses one.
		/// </summary>
		public event CreatorProgressEventHandler Progress {
			add {
				CreatorProgressEventHandler handler = this.h;
				CreatorProgressEventHandler t1;
				do {
					t1 = handler;
					CreatorProgressEventHandler t2 = (CreatorProgressEventHandler)Delegate.Combine(t1, value);
					handler = System.Threading.Interlocked.CompareExchange(ref this.h, t2, t1);
				} while ((object)handler != (object)t1);
			}
			remove {
				CreatorProgressEventHandler handler = this.h;
				CreatorProgressEventHandler t1;
				do {
					t1 = handler;
					CreatorProgressEventHandler t2 = (CreatorProgressEventHandler)Delegate.Remove(t1, value);
					handler = System.Threading.Interlocked.CompareExchange(ref this.h, t2, t1);
				} while ((object)handler != (object)t1);
			}
		}

		protected virtual void OnProgress(CreatorProgressEventArgs e) {
			if (this.h != null) {
				this.h(this, e);
			}
		}// OnProgress
		#endregion

		#endregion
	}// PDFCreator class
}
