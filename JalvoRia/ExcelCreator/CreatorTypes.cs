using System;
using System.Drawing;

namespace JalvoRia.ExcelCreator {
	/// <summary>What a Progress event reports on.</summary>
	public enum ProgressType {
		PDFCreate = 0,
	}

	/// <summary>
	/// Data of the Progress event: the page just written, the page total, and Stop, which a
	/// handler sets to true to end the job.
	/// </summary>
	public class CreatorProgressEventArgs : EventArgs {
		readonly ProgressType progressType;
		readonly int pageNumber;
		readonly int totalPage;
		bool stop;

		public CreatorProgressEventArgs( ProgressType progressType, int pageNumber, int totalPage, bool stop ) {
			this.progressType = progressType;
			this.pageNumber = pageNumber;
			this.totalPage = totalPage;
			this.stop = stop;
		}

		public ProgressType ProgressType { get { return progressType; } }
		public int PageNumber { get { return pageNumber; } }
		public int TotalPage { get { return totalPage; } }
		public bool Stop {
			get { return stop; }
			set { stop = value; }
		}
	}

	public delegate void CreatorProgressEventHandler( object sender, CreatorProgressEventArgs e );
}

namespace JalvoRia.ExcelCreator.Xlsx {
	/// <summary>
	/// A page range such as "1-99999", "2" or "1-3,5,8-": pages are numbered from 1, ranges are
	/// separated by commas, a range open at one end runs to the first or the last page. An empty
	/// range takes every page.
	/// </summary>
	public class FromTo {
		int[] from;
		int[] to;

		public FromTo( string area ) {
			string[] parts = String.IsNullOrEmpty( area ) ? new string[] { "-" } : area.Split( ',' );
			from = new int[ parts.Length ];
			to = new int[ parts.Length ];
			for ( int i = 0; i < parts.Length; i++ ) {
				string p = parts[ i ].Trim();
				int dash = p.IndexOf( '-' );
				if ( dash < 0 ) {
					from[ i ] = to[ i ] = ToPage( p, 0 );
				} else {
					from[ i ] = ToPage( p.Substring( 0, dash ), 1 );
					to[ i ] = ToPage( p.Substring( dash + 1 ), int.MaxValue );
				}
			}
		}

		static int ToPage( string s, int empty ) {
			int n;
			s = s.Trim();
			if ( s.Length == 0 ) { return empty; }
			return int.TryParse( s, out n ) ? n : 0;
		}

		/// <summary>True when page (from 1) lies in the range.</summary>
		public bool Check( int page ) {
			for ( int i = 0; i < from.Length; i++ ) {
				if ( from[ i ] <= page && page <= to[ i ] ) { return true; }
			}
			return false;
		}
	}

	/// <summary>Page and font measures for PDFCreator.</summary>
	public static class ExTools {
		/// <summary>
		/// The dot height at 300 dpi of the tallest row a sheet allows (409 points), for a default
		/// font of fontPoint10 tenths of a point; PDFCreator divides it by 409 to turn a row height
		/// in points into dots. Row heights are kept in points, so the font size does not change it;
		/// a size of 0 or less gives 0.
		/// </summary>
		public static int GetFontHeight( int fontPoint10 ) {
			if ( fontPoint10 <= 0 ) { return 0; }
			return Tools.Round5( 409 * 300, 72 );
		}

		// Windows paper kinds (DMPAPER_*) 1..43 in 1/10 mm, portrait (width, height).
		static readonly int[,] paperSizes = {
			{ 2159, 2794 }, { 2159, 2794 }, { 2794, 4318 }, { 4318, 2794 }, { 2159, 3556 },	// 1 Letter .. 5 Legal
			{ 1397, 2159 }, { 1842, 2667 }, { 2970, 4200 }, { 2100, 2970 }, { 2100, 2970 },	// 6 Statement .. 10 A4 small
			{ 1480, 2100 }, { 2570, 3640 }, { 1820, 2570 }, { 2159, 3302 }, { 2150, 2750 },	// 11 A5 .. 15 Quarto
			{ 2540, 3556 }, { 2794, 4318 }, { 2159, 2794 }, { 984, 2254 }, { 1048, 2413 },	// 16 10x14 .. 20 Env 10
			{ 1143, 2635 }, { 1207, 2794 }, { 1270, 2921 }, { 4318, 5588 }, { 5588, 8636 },	// 21 Env 11 .. 25 D
			{ 8636, 11176 }, { 1100, 2200 }, { 1620, 2290 }, { 3240, 4580 }, { 2290, 3240 },	// 26 E .. 30 C4
			{ 1140, 1620 }, { 1140, 2290 }, { 2500, 3530 }, { 1760, 2500 }, { 1760, 1250 },	// 31 C6 .. 35 B6 env
			{ 1100, 2300 }, { 984, 1905 }, { 921, 1651 }, { 3778, 2794 }, { 2159, 3048 },	// 36 Italy .. 40 German std fanfold
			{ 2159, 3302 }, { 2500, 3530 }, { 1000, 1480 },								// 41 German legal fanfold .. 43 Japanese postcard
		};

		/// <summary>
		/// Size of a paper kind in 1/10 mm (width, height, portrait); A6 is 70, any kind not known
		/// gives A4.
		/// </summary>
		public static Size GetPaperSize( int paperKind ) {
			if ( paperKind == 70 ) { return new Size( 1050, 1480 ); }
			if ( paperKind < 1 || paperKind > paperSizes.GetLength( 0 ) ) { paperKind = 9; }
			return new Size( paperSizes[ paperKind - 1, 0 ], paperSizes[ paperKind - 1, 1 ] );
		}
	}
}
