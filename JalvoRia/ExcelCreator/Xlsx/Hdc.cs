using System;
using System.Drawing.Text;
using System.Runtime.InteropServices;

namespace JalvoRia.ExcelCreator.Xlsx {
	#region Hdc class
	/// <summary>
	/// Owns a GDI device context handle and deletes it on Dispose; there is no finalizer, so an
	/// undisposed handle is not freed.
	/// </summary>
	public class Hdc : IDisposable {
		protected bool disposed = false;
		IntPtr hdc;

		public Hdc() {
			hdc = (IntPtr)0;
		}// default constructor

		/// <summary>
		/// An empty or null name opens the display; otherwise the named printer is opened, and a
		/// failed open leaves the handle zero.
		/// </summary>
		public Hdc(string printerName) {
			try {
				if ((printerName == null) || (printerName.Length == 0))
					hdc = CreateDC("DISPLAY", null, null, IntPtr.Zero);
				if (hdc == IntPtr.Zero)
					hdc = CreateDC(null, printerName, null, IntPtr.Zero);
			}
			catch (Exception e) when (e is DllNotFoundException || e is EntryPointNotFoundException) {
				hdc = Gdi32StandIn.CreateDC("DISPLAY", null, null, IntPtr.Zero);
			}
		}// Hdc constructor

		/// <summary>
		/// Releases all unmanaged and managed resources of the <see cref="Hdc"/> class.
		/// </summary>
		public void Dispose() {
			Dispose(true);
			GC.SuppressFinalize(this);
		}// Dispose

		/// <summary>
		/// Releases the unmanaged resources used by the <see cref="Hdc"/> and optionally disposes the managed resources.
		/// </summary>
		/// <param name="disposing">
		/// <list type="bullet">
		/// <item>True to release both managed and unmanaged resources; False to release only unmanaged resources.</item>
		/// </list>
		/// </param>
		protected virtual void Dispose(bool disposing) {
			if (!this.disposed) {
				if (disposing) { Release(); }
			}
			this.disposed = true;
		}// Dispose

		[DllImport("gdi32.dll", EntryPoint = "CreateDC")]
		private static extern IntPtr CreateDC(string driver, string device, string output, IntPtr initData);

		[DllImport("gdi32.dll", EntryPoint = "DeleteDC")]
		private static extern bool DeleteDC(IntPtr hdc);

		public IntPtr HDC {
			get { return hdc; }
		}// HDC

		/// <summary>
		/// Safe to call repeatedly, because the handle is zeroed after it is deleted.
		/// </summary>
		public void Release() {
			if (hdc != (IntPtr)0) {
				if (!Gdi32StandIn.DeleteDC(hdc)) DeleteDC(hdc);
			}
			hdc = (IntPtr)0;
		}// Release
	}// Hdc
	#endregion

	#region Henhmetafile class
	/// <summary>
	/// Enhanced Metafile handle wrapper
	/// </summary>
	public class Henhmetafile : IDisposable {
		protected bool disposed = false;
		IntPtr metafile;

		/// <summary>
		/// Initializes a new instance of the <see cref="Henhmetafile"/> class.
		/// </summary>
		public Henhmetafile() {
			metafile = (IntPtr)0;
		}// default constructor

		/// <summary>
		/// Initializes a new instance of the <see cref="Henhmetafile"/> class.
		/// </summary>
		/// <param name="hEnhMetafile">Handle to an enhanced metafile.</param>
		public Henhmetafile(IntPtr hEnhMetafile) {
			this.metafile = hEnhMetafile;
		}// Henhmetafile constructor

		/// <summary>
		/// Releases all unmanaged and managed resources of the <see cref="Henhmetafile"/> class.
		/// </summary>
		public void Dispose() {
			Dispose(true);
			GC.SuppressFinalize(this);
		}// Dispose

		/// <summary>
		/// Releases the unmanaged resources used by the <see cref="Henhmetafile"/> and optionally disposes the managed resources.
		/// </summary>
		/// <param name="disposing">
		/// <list type="bullet">
		/// <item>True to release both managed and unmanaged resources; False to release only unmanaged resources.</item>
		/// </list>
		/// </param>
		protected virtual void Dispose(bool disposing) {
			if (!this.disposed) {
				if (disposing) { Release(); }
			}
			this.disposed = true;
		}// Dispose

		[DllImport("gdi32.dll", EntryPoint = "DeleteEnhMetaFile")]
		private static extern bool DeleteEnhMetaFile(IntPtr hEnhMetaFile);

		public IntPtr HENHMETAFILE {
			get { return metafile; }
		}// HENHMETAFILE

		private void Release() {
			if (this.metafile != (IntPtr)0) {
				DeleteEnhMetaFile(this.metafile);
			}
			this.metafile = (IntPtr)0;
		}// Release
	}// Henhmetafile
	#endregion
}
