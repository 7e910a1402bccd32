// Stand-in for gdi32.dll's CreateDC / DeleteDC (Windows only), used by Hdc when the DLL or
// its entry point is missing (Mono maps gdi32 to libgdiplus, which has no CreateDC). A device
// context here is the handle of a System.Drawing Graphics on a 1x1 bitmap
// (Mono's Graphics.FromHdc takes it back), enough for PDFCreator.GetCharSize to measure text.
// It prints nothing and gives no printer: every name opens the same screen-like context.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace JalvoRia.ExcelCreator.Xlsx {
	internal static class Gdi32StandIn {
		static readonly Dictionary<IntPtr, Graphics> contexts = new Dictionary<IntPtr, Graphics>();

		internal static IntPtr CreateDC( string driver, string device, string output, IntPtr initData ) {
			Graphics g = Graphics.FromImage( new Bitmap( 1, 1 ) );
			IntPtr hdc = g.GetHdc();
			lock ( contexts ) { contexts[ hdc ] = g; }
			return hdc;
		}

		internal static bool DeleteDC( IntPtr hdc ) {
			Graphics g;
			lock ( contexts ) {
				if ( !contexts.TryGetValue( hdc, out g ) ) { return false; }
				contexts.Remove( hdc );
			}
			g.ReleaseHdc( hdc );
			g.Dispose();
			return true;
		}
	}
}
