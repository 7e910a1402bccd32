/*
 * Holds one report document: a scratch work stream for cell and text records, the per-sheet
 * ViewData read from an xlsx workbook, the ReportInfo list, and print and PDF settings. The
 * constructor picks the stream. In File mode, the default, it creates a new file in the system
 * temp folder or in the static TemporaryPath; otherwise it uses the parameterless WorkStream.
 * SetViewData adds one ViewData per sheet through XlsxReadItem, which appends records to the work
 * stream through Seek, Write and WriteTextInfo. Clear, also run by Dispose, waits for IsProcessing
 * to turn false, deletes the files the document tracks, closes the stream and marks the document
 * invalid.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;

namespace JalvoRia.ExcelCreator {
	public partial class Document : IDisposable {
		protected bool disposed = false;
		public List<ReportInfo> ReportInfo {
			get {
				return reportInfoArray;
			}
		}
		public List<ViewData> ViewData {
			get {
				return viewDataArray;
			}
		}

		public String DocumentName {
			get {
				return documentName;
			}
			set {
				documentName = value;
			}
		}

		public Document() {
			Initialize( StreamMode.File );
		}

		public Document( String name ) {
			documentName = name;
			Initialize( StreamMode.File );
		}

		public Document( String name, StreamMode streamMode ) {
			documentName = name;
			Initialize( streamMode );
		}

		public void Dispose() {
			Dispose( true );
			GC.SuppressFinalize( this );
		}

		/// <summary>
		/// The disposed flag makes repeated calls do nothing; Clear runs only when disposing is
		/// true.
		/// </summary>
		protected virtual void Dispose( bool disposing ) {
			if( this.disposed == false ) {
				if( disposing ) {
					Clear();
				}
				this.disposed = true;
			}
		}
		// Initialize
		private void Initialize( StreamMode streamMode ) {
			// In File mode the work file name is kept in workFileName so Clear can delete it. An
			// empty TemporaryPath lets the system create a unique temp file; otherwise a random
			// name is joined to TemporaryPath with a backslash, e.g. C:\Work gives C:\Work\
			// followed by the random name.
			if( streamMode == StreamMode.File ) {

				if ( String.IsNullOrEmpty( temporaryPath ) ) {
					workFileName = Path.GetTempFileName();
				} else {
					workFileName = temporaryPath + "\\" + Path.GetRandomFileName();
				}
				workStream = new WorkStream( workFileName, FileMode.Create, FileAccess.ReadWrite );
			} else {
				workStream = new WorkStream();
			}
			isOpen = true;
		}

		String documentName;	//文書名称
		String workFileName;	//テンポラリのファイル名
		WorkStream workStream;	//テンポラリファイルストリーム
		String reportDocumentName;	//レポート文書のファイル名

		bool isOpen;		//書き込み状態か偽
		bool isViewing;
		bool isProcessing;	//レポートを処理中か

		bool excelMode;
		bool doubleMode;	//両面印刷モード

		string pdfTitle		= "VB-Report 7.0 for .NET";
        string pdfAuthor	= "Sample Vendor Inc.";
		string pdfSubject;
        string pdfApplication = "VB-Report 7.0 for .NET";
        string pdfProducer  = "VB-Report 7.0 for .NET";
		ImageType pdfImageType;
		string[] pdfEmbedFonts;
		int pdfQuality;
		bool pdfIsReplaceYenSign = true;

		String sourceFileName;
		String deleteFileName;
		ReportType reportType;
		ExcelFileType excelFileType;
		Color[] colorPalettes;

		/// <summary>
		/// Shared by every Document and read only in Initialize, so a new value affects only
		/// documents constructed afterwards.
		/// </summary>
		static String temporaryPath;

		List<ReportInfo> reportInfoArray = new List<ReportInfo>();
		List<ViewData> viewDataArray = new List<ViewData>();

		bool isValid = true; //ドキュメントが正常か

		public String FileName {
			get {
				return sourceFileName;
			}
			set {
				sourceFileName = value;
			}
		}

		public String DeleteFileName {
			get {
				return deleteFileName;
			}
			set {
				deleteFileName = value;
			}
		}

		public ExcelFileType ExcelFileType {
			get {
				return excelFileType;
			}
			set {
				excelFileType = value;
			}
		}

		public ReportType ReportType {
			get {
				return reportType;
			}
			set {
				reportType = value;
			}
		}

		public String ReportDocumentName{
			get {
				return reportDocumentName;
			}
			set {
				reportDocumentName = value;
			}
		}

		public bool IsOpen {
			get {
				return isOpen;
			}
		}

		public bool IsViewing {
			get {
				return isViewing;
			}
			set {
				isViewing = value;
			}
		}

		public bool ExcelMode{
			get {
				return excelMode;
			}
			set {
				excelMode = value;
			}
		}

		public bool DoubleMode{
			get {
				return doubleMode;
			}
			set {
				doubleMode = value;
			}
		}

		public bool IsProcessing {
			get {
				return  isProcessing;
			}
			set {
				isProcessing = value;
			}
		}

		public bool IsValid {
			get {
				return isValid;
			}
		}

		// PDF Property
		public String PDFTitle {
			get {
				return pdfTitle;
			}
			set {
				pdfTitle = value;
			}
		}

		public String PDFAuthor {
			get {
				return pdfAuthor;
			}
			set {
				pdfAuthor = value;
			}
		}

		public String PDFSubject {
			get {
				return pdfSubject;
			}
			set {
				pdfSubject = value;
			}
		}

		public String PDFApplication {
			get {
				return pdfApplication;
			}
			set {
				pdfApplication = value;
			}
		}

		public String PDFProducer {
			get {
				return pdfProducer;
			}
			set {
				pdfProducer = value;
			}
		}

		public ImageType PDFImageType {
			get {
				return pdfImageType;
			}
			set {
				pdfImageType = value;
			}
		}

		public String[] PDFEmbedFonts {
			get {
				return pdfEmbedFonts;
			}
			set {
				// A null value is ignored and keeps the current array; otherwise the caller's
				// array is copied, so later changes to it do not reach this document.
				if ( value != null ) {
					pdfEmbedFonts = new String[ value.Length ];
					value.CopyTo( pdfEmbedFonts, 0 );
				}
			}
		}

		public int PDFQuality {
			get {
				return pdfQuality;
			}
			set {
				pdfQuality = value;
			}
		}

		public bool PDFIsReplaceYenSign {
			get {
				return pdfIsReplaceYenSign;
			}
			set {
				pdfIsReplaceYenSign = value;
			}
		}

		public static String TemporaryPath {
			get {
				return temporaryPath;
			}
			set {
				temporaryPath = value;
			}
		}

		// Clear
		public void Clear() {

			// Blocks, polling every millisecond, until IsProcessing is set to false; if it is
			// never reset, Clear does not return.
			while ( isProcessing ) {
				Thread.Sleep( 1 );
			}

			// Report files with an empty name are skipped; deletion errors here and below are
			// ignored so one failed delete does not stop the rest of the cleanup.
			foreach( ReportInfo ri in reportInfoArray ) {
				if ( ri.fileName.Length != 0 ) {
					try {
						File.Delete( ri.fileName );
					} catch {
					}
				}
			}

			workStream.Close();

			// Temporay work file
			if ( !String.IsNullOrEmpty( workFileName ) ) {
				try {
					File.Delete( workFileName );
				} catch {
				}
			}

			// Report document file
			if ( !String.IsNullOrEmpty( reportDocumentName ) ) {
				try {
					File.Delete( reportDocumentName );
				} catch {
				}
			}

			// Delete file
			if ( !String.IsNullOrEmpty( deleteFileName ) ) {
				try {
					File.Delete( deleteFileName );
				} catch {
				}
			}

			reportInfoArray.Clear();

			// ViewData
			{
				int i, n;
				// Each ViewData is disposed before the list is emptied; after this, IsValid
				// reports false.
				for ( i = 0, n = viewDataArray.Count; i < n; i++ ) {
					viewDataArray[ i ].Dispose();
				}
				viewDataArray.Clear();
				isValid = false;
			}
		}

		// Close
		public void Close() {
			isOpen = false;
		}

		// viewDataを設定する
		public int SetViewData( String fileName ) {
			// Entries are appended to ViewData, not replaced, so a second call adds the sheets
			// again after the existing ones.
			return SetXlsxViewData( fileName );
		}

		// viewData set for xlsx
		private int SetXlsxViewData( string fileName ) {
			// Opens the workbook and returns its sheet count, returning 0 straight away for a book
			// with no sheets. Each sheet gets a ViewData with its name and the area string shown,
			// filled by XlsxReadItem and added in sheet order.
			Xlsx.XlsxCore xlsxCore = new Xlsx.XlsxCore( 800912677 );
			xlsxCore.OpenBook( fileName, "" );

			int sheetCount = xlsxCore.SheetCount;
			if ( sheetCount == 0 ) {
				return sheetCount;
			}

			for ( int i = 0; i < sheetCount; i++ ) {
				ViewData viewData = new ViewData();
				viewData.sheetName = xlsxCore.SheetName2( i );
				viewData.area = "1-99999";
				XlsxReadItem( xlsxCore, viewData );

				viewDataArray.Add( viewData );
				Thread.Sleep( 1 );
			}

			xlsxCore.CloseBook( false );

			return sheetCount;
		}

		// Seek
		public long Seek( long offset, SeekOrigin origin ) {
			// This and the wrappers below swallow stream exceptions: Seek then returns 0,
			// GetTextInfoCount returns 0, and Write, Read and the TextInfo calls simply return.
			long pos = 0;

			try {
				pos = workStream.Seek( offset, origin );
			} catch {
			}

			return pos;
		}
		// Write
		public void Write( int data ) {
			try {
				workStream.Write( data );
			} catch {
			}
		}
		// Write
		public void Write( long data ) {
			try {
				workStream.Write( data );
			} catch {
			}
		}
		// Read
		public void Read( ref int data ) {
			try {
				workStream.Read( ref data );
			} catch {
			}
		}
		// Read
		public void Read( ref long data ) {
			try {
				workStream.Read( ref data );
			} catch {
			}
		}
		// WriteTextInfo
		public void WriteTextInfo( TextInfo[] textInfo ) {
			try {
				workStream.WriteTextInfo( textInfo );
			} catch {
			}
		}
		// GetTextInfoCount
		public int GetTextInfoCount() {
			int count = 0;

			try {
				count = workStream.GetTextInfoCount();
			} catch {
			}

			return count;
		}

		// ReadTextInfo
		public void ReadTextInfo( TextInfo[] textInfo ) {
			try {
				workStream.ReadTextInfo( textInfo );
			} catch {
			}
		}
	}

	/// <summary>
	/// Plain data holder with a paper kind, name and size; nothing in this class converts or checks
	/// the values.
	/// </summary>
	public class PaperInfo {
		public int Kind;
		public string PaperName;
		public int Width; //サイズWidth 1/1000inch
		public int Height;
	}
}
