using System;
using System.Collections.Generic;
using System.IO;
using PdfSharp.Fonts;
using PdfSharp.Pdf;

namespace JalvoRia.PDF {
	/// <summary>
	/// A PDF being written, handed on to PDFsharp. Pages are added with their size in dots at a
	/// given dpi and drawn through the Drawing.Graphics that AddPage returns; Save writes the PDF.
	/// Text is set in the IPA Gothic font (see Fonts.IpaFontResolver).
	/// </summary>
	public class Document : IDisposable {
		readonly PdfDocument pdf = new PdfDocument();
		readonly Resources resources = new Resources();
		readonly List<Drawing.Graphics> pages = new List<Drawing.Graphics>();

		static Document() {
			if ( GlobalFontSettings.FontResolver == null ) {
				GlobalFontSettings.FontResolver = new Fonts.IpaFontResolver();
			}
		}

		/// <summary>The images drawn in this document.</summary>
		public Resources Resources { get { return resources; } }

		public string Title { set { pdf.Info.Title = value ?? ""; } }
		public string Author { set { pdf.Info.Author = value ?? ""; } }
		public string Subject { set { pdf.Info.Subject = value ?? ""; } }
		/// <summary>The application that made the document (the Creator entry).</summary>
		public string Application { set { pdf.Info.Creator = value ?? ""; } }

		public int PageCount { get { return pdf.PageCount; } }

		/// <summary>
		/// Adds a page of width x height dots at dpiX x dpiY and returns its graphics, whose units
		/// are those dots (origin top left).
		/// </summary>
		public Drawing.Graphics AddPage( int width, int height, int dpiX, int dpiY ) {
			PdfPage page = pdf.AddPage();
			page.Width = PdfSharp.Drawing.XUnit.FromPoint( width * 72.0 / dpiX );
			page.Height = PdfSharp.Drawing.XUnit.FromPoint( height * 72.0 / dpiY );
			Drawing.Graphics g = new Drawing.Graphics( this, page, dpiX, dpiY );
			pages.Add( g );
			return g;
		}

		/// <summary>Writes the PDF to s (left open).</summary>
		public void Save( Stream s ) {
			foreach ( Drawing.Graphics g in pages ) {
				g.Dispose();
			}
			pages.Clear();
			pdf.Save( s, false );
		}

		public void Dispose() {
			foreach ( Drawing.Graphics g in pages ) {
				g.Dispose();
			}
			pages.Clear();
			resources.Dispose();
			pdf.Dispose();
		}
	}

	/// <summary>The resources of a Document: one ImageObject per Image drawn.</summary>
	public class Resources : IDisposable {
		readonly Dictionary<System.Drawing.Image, Objects.ImageObject> images = new Dictionary<System.Drawing.Image, Objects.ImageObject>();

		/// <summary>The image object of image, made on first use.</summary>
		public Objects.ImageObject GetImageObject( System.Drawing.Image image ) {
			Objects.ImageObject o;
			if ( !images.TryGetValue( image, out o ) ) {
				o = new Objects.ImageObject( image );
				images.Add( image, o );
			}
			return o;
		}

		public void Dispose() {
			foreach ( Objects.ImageObject o in images.Values ) {
				o.Dispose();
			}
			images.Clear();
		}
	}
}

namespace JalvoRia.PDF.Objects {
	/// <summary>
	/// An image of a Document. EmbedFormat chooses how it is stored: JPEG for ImageTypeJpeg,
	/// otherwise lossless (PNG data); the format in force when it is first drawn is the one kept.
	/// </summary>
	public class ImageObject : IDisposable {
		public enum ImageType {
			ImageTypeNone = 0,
			ImageTypeJpeg,
			ImageTypePng,
		}

		readonly System.Drawing.Image image;
		MemoryStream data;
		PdfSharp.Drawing.XImage ximage;

		public ImageObject( System.Drawing.Image image ) {
			this.image = image;
		}

		public ImageType EmbedFormat { get; set; }

		/// <summary>The PDFsharp image, made on first use.</summary>
		internal PdfSharp.Drawing.XImage XImage {
			get {
				if ( ximage == null ) {
					data = new MemoryStream();
					image.Save( data, EmbedFormat == ImageType.ImageTypeJpeg ? System.Drawing.Imaging.ImageFormat.Jpeg : System.Drawing.Imaging.ImageFormat.Png );
					data.Position = 0;
					ximage = PdfSharp.Drawing.XImage.FromStream( data );
				}
				return ximage;
			}
		}

		public void Dispose() {
			if ( ximage != null ) { ximage.Dispose(); ximage = null; }
			if ( data != null ) { data.Dispose(); data = null; }
		}
	}
}

namespace JalvoRia.PDF.Fonts {
	/// <summary>
	/// Gives PDFsharp the IPA Gothic font (Debian's fonts-ipafont-gothic) for every family, so
	/// Japanese text can be set; bold and italic are simulated.
	/// </summary>
	public class IpaFontResolver : IFontResolver {
		public const string FontFile = "/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf";
		const string FaceName = "IPAGothic";

		public FontResolverInfo ResolveTypeface( string familyName, bool isBold, bool isItalic ) {
			return new FontResolverInfo( FaceName, isBold, isItalic );
		}

		public byte[] GetFont( string faceName ) {
			return File.ReadAllBytes( FontFile );
		}
	}
}
