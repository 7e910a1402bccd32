/*
 * Adds row and column editing, block clear/copy/paste, page and print setup, header/footer entry
 * points, target selection and typed value writing to XlsxCore. Each public method first calls
 * IsValid and reports its outcome through SetError rather than a return value; the editing methods
 * also refuse StreamMode.Read, while the page-setup ones do not check it. Cell and Pos record the
 * current target (cellString, cellRectangle, cellMode). Clear, Copy, Paste and the typed writers
 * then resolve cellString with CellToPosition, so a target must be chosen before calling them.
 * Row, column and block copies clip into the sheet data first and paste afterwards, and the
 * separate Paste methods reuse that last clip. Value2 picks Long2, Int642, Double2 or Str2 from
 * the runtime type of its argument.
 */
using System;
using System.Text;
using System.Drawing;
using JalvoRia.Xlsx;

namespace JalvoRia.ExcelCreator.Xlsx
{
	public partial class XlsxCore : IDisposable
	{
		/// <summary>
		/// 행복사
		/// </summary>
		public void RowCopy(int sy,int dy)
		{
			// Clips the single row sy and, unless dy is -1, pastes it at dy; a dy of -1 only fills
			// the clip, so a later RowPaste can place it elsewhere. The checks run in a fixed
			// order: valid instance, writable mode, current sheet present, then range.
			if (this.IsValid() == false)	// 유효 중입
				return;

			if (this.streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// sy must lie in 0.._MAX_ROW, and dy in the same range or exactly -1. A copy onto
			// itself is refused: sy=3, dy=-1 passes, while sy=3, dy=3 or dy=-2 gives InvalidRange.
			if ((sy < 0) || (sy > _MAX_ROW) || 
				(((dy < 0) || (dy > _MAX_ROW)) && (dy != -1)) || 
				(sy == dy))
			{
				SetError(ErrorNo.InvalidRange);
				return;
			}

			ErrorNo Ret = ErrorNo.Normal;

			// The paste below is still attempted after a failed clip; if both fail, the later
			// InvalidPaste is what gets reported.
			if (xlsxBookInfo.xlsxSheetData.RowClip(sy,1) == false)	// 복사
			{
				Ret = ErrorNo.InvalidClip;
			}

			if (dy != -1)
			{
				if (xlsxBookInfo.xlsxSheetData.RowPaste(dy) == false)	// 복사
				{
					Ret = ErrorNo.InvalidPaste;
				}
			}

			SetError(Ret);
		}

		/// <summary>
		/// 행 붙여넣기
		/// </summary>
		public void RowPaste(int dy)
		{
			// Places the most recently clipped rows of the current sheet starting at row dy.
			// Unlike RowCopy, -1 is not accepted here.
			if (this.IsValid() == false)	// 유효 중입
				return;

			if (this.streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			if ((dy < 0) || (dy > _MAX_ROW))
			{
				SetError(ErrorNo.InvalidRange);
				return;
			}

			ErrorNo Ret = ErrorNo.Normal;

			if (xlsxBookInfo.xlsxSheetData.RowPaste(dy) == false)	// 복사
			{
				Ret = ErrorNo.InvalidPaste;
			}

			SetError(Ret);
		}

		/// <summary>
		/// 행복사
		/// </summary>
		private void RowCopyEx(int sheetNo, int sy, int dy, int count)
		{
			// Clips count rows starting at sy from the current sheet and pastes them at dy in the
			// sheet numbered sheetNo, so rows can cross sheets. Here the range checks run before
			// the current-sheet check, the reverse of the public methods.
			if (this.IsValid() == false)	// 유효 중입
				return;

			if (this.streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if ((sy < 0) || (sy > _MAX_ROW))
			{
				SetError(ErrorNo.InvalidRange);
				return;
			}

			if ((dy < 0) || (dy > _MAX_ROW))
			{
				if (dy != -1)
				{
					SetError(ErrorNo.InvalidRange);
					return;
				}
			}

			// The block must end within 1048576 rows: dy=1048570 with count=10 sums to 1048580 and
			// is refused.
			if (dy + count > 1048576)
			{
				SetError(ErrorNo.InvalidRange);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// 소스쪽 클립보드
			if (xlsxBookInfo.xlsxSheetData.RowClip(sy,count) == false)
			{
				SetError(ErrorNo.InvalidClip);
				return;
			}

			// The target sheet is looked up only after the clip, so the clip always comes from the
			// current sheet, whatever sheetNo names.
			XlsxSheetData xlsxSheetData = this.xlsxBookInfo.xlsxBookData.SelectSheet(sheetNo);
			if (xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			ErrorNo Ret = ErrorNo.Normal;

			// 타겟쪽 페이스트
			if (xlsxSheetData.RowPaste(dy) == false)	// 복사
			{
				Ret = ErrorNo.InvalidClip;
			}

			SetError(Ret);
		}

		public void ColumnDelete(int sx, int count)
		{
			// Passes true as the third argument of the sheet's ColumnDelete, where ColumnClear
			// passes false; that flag is the only difference between the two methods.
			if (IsValid() == false)	// 유효 중입
				return;

			if (streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			if ((sx < 0) || (sx > _MAX_COLUMN))
			{
				SetError(ErrorNo.InvalidRange);
				return;
			}

			// count may be 0, but the columns touched must stay within 16384: sx=16380 with
			// count=5 reaches 16385 and gives InvalidParameter.
			if ((count < 0) || (sx+count > 16384))
			{
				SetError(ErrorNo.InvalidParameter);
				return;
			}

			xlsxBookInfo.xlsxSheetData.ColumnDelete(sx, count, true);
		}

		public void ColumnClear(int sx, int count)
		{
			// Runs the same checks as ColumnDelete, then calls the sheet's ColumnDelete with false
			// as its last argument.
			if (IsValid() == false)	// 유효 중입
				return;

			if (streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			if ((sx < 0) || (sx > _MAX_COLUMN))
			{
				SetError(ErrorNo.InvalidRange);
				return;
			}

			if ((count < 0) || (sx+count > 16384))
			{
				SetError(ErrorNo.InvalidParameter);
				return;
			}

			xlsxBookInfo.xlsxSheetData.ColumnDelete(sx, count, false);
		}

		public void ColumnInsert(int sx, int count)
		{
			// Inserts count columns at sx, under the same sx and count limits as ColumnDelete.
			if (IsValid() == false)	// 유효 중입
				return;

			if (streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			if ((sx < 0) || (sx > _MAX_COLUMN))
			{
				SetError(ErrorNo.InvalidRange);
				return;
			}

			if ((count < 0) || (sx+count > 16384))
			{
				SetError(ErrorNo.InvalidParameter);
				return;
			}

			xlsxBookInfo.xlsxSheetData.ColumnInsert(sx, count);
		}

		public void ColumnCopy(int sx, int dx)
		{
			// The column form of RowCopy: it clips column sx and pastes it at dx unless dx is -1,
			// so a later ColumnPaste can place it.
			if (IsValid() == false)	// 유효 중입
				return;

			if (streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			if ((sx < 0) || (sx > _MAX_COLUMN) ||
				(((dx < 0) || (dx > _MAX_COLUMN)) && (dx != -1)) ||
				(sx == dx))
			{
				SetError(ErrorNo.InvalidRange);
				return;
			}

			ErrorNo Ret = ErrorNo.Normal;

			if (xlsxBookInfo.xlsxSheetData.ColumnClip(sx,1) == false)
			{
				Ret = ErrorNo.InvalidClip;
			}

			if (dx != -1)
			{
				if (xlsxBookInfo.xlsxSheetData.ColumnPaste(dx) == false)
				{
					Ret = ErrorNo.InvalidPaste;
				}
			}

			SetError(Ret);
		}

		public void ColumnPaste(int dx)
		{
			// Pastes the most recently clipped columns at dx; -1 is refused here.
			if (IsValid() == false)	// 유효 중입
				return;

			if (streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			if ((dx < 0) || (dx > _MAX_COLUMN))
			{
				SetError(ErrorNo.InvalidRange);
				return;
			}

			ErrorNo Ret = ErrorNo.Normal;

			if (xlsxBookInfo.xlsxSheetData.ColumnPaste(dx) == false)
			{
				Ret = ErrorNo.InvalidPaste;
			}

			SetError(Ret);
		}

		public void SetPrintCenter(int center)
		{
			// Page-setup methods from here on do not check the stream mode.
			if (IsValid() == false)	// 유효 중입
				return;

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			ErrorNo Ret = ErrorNo.Normal;
			// A center of 0 is sent to SetPrintOptions as 4; every other value passes through
			// unchanged, and a rejected value becomes InvalidParameter.
			if (xlsxBookInfo.xlsxSheetData.SetPrintOptions(
				(center == 0) ? 4 : center) == false) Ret = ErrorNo.InvalidParameter;

			SetError(Ret);
		}

		public void SetSheetMode(bool gridline, bool blackWhite, bool draft, bool headno, int comment, int order)
		{
			if (IsValid() == false)	// 유효 중입
				return;

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			ErrorNo Ret = ErrorNo.Normal;
			// -1 fills the paper, scale and orientation slots that SetPageMode2 uses, so through
			// this call SetPageSetup receives only order.
			if (xlsxBookInfo.xlsxSheetData.SetPageSetup(-1, -1, -1, order) == false) Ret = ErrorNo.InvalidParameter;

			SetError(Ret);
		}

		public void SetMargin2(int left, int right, int top, int bottom, int header, int footer)
		{
			if (IsValid() == false)	// 유효 중입
				return;

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			ErrorNo Ret = ErrorNo.Normal;
			// The integer arguments are divided by 25.4 in floating point, turning millimetres
			// into inches: 20 becomes about 0.787. Header and footer distances are converted the
			// same way.
			if (xlsxBookInfo.xlsxSheetData.SetPageMargins(
				left/25.4, right/25.4,
				top/25.4, bottom/25.4,
				header/25.4, footer/25.4) == false) Ret = ErrorNo.InvalidParameter;

			SetError(Ret);
		}

		public void SetPageMode2(int orientation, int scale, int paperSize, int pageStart)
		{
			if (IsValid() == false)	// 유효 중입
				return;

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			ErrorNo Ret = ErrorNo.Normal;
			// -1 leaves the order slot alone; SetSheetMode is the method that sets it.
			if (xlsxBookInfo.xlsxSheetData.SetPageSetup(paperSize, scale, orientation, -1) == false) Ret = ErrorNo.InvalidParameter;

			SetError(Ret);
		}

		public void SetPaperSize(double height, double width, string paperName, string printerName)
		{
			if (IsValid() == false)	// 유효 중입
				return;

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// The settings blob starts empty (size 0, data null), and the private SetPaperSize
			// overload may fill it.
			XlsxPrinterSettingsBin p = new XlsxPrinterSettingsBin();
			p.size = 0;
			p.data = null;

			// Sizes are scaled by 10 and truncated to short, so 297.0 becomes 2970 and 210.5
			// becomes 2105.
			int paperNo = SetPaperSize(
							(short)(height*10.0), (short)(width*10.0),
							paperName, printerName, ref p);

			// -1 from the overload means no paper could be set up; the blob is dropped and
			// FuncFailed is reported.
			if (paperNo == -1)
			{
				if (p.data != null)
					p.data = null;
				SetError(ErrorNo.FuncFailed);
				return;
			}

			// The printer settings blob is stored on the sheet only when the overload reported a
			// non-zero size.
			if (p.size != 0)
				xlsxBookInfo.xlsxSheetData.SetPrinterSettingsBin(p);

			if (p.data != null)
				p.data = null;

			// paperNo cannot be -1 at this point, so the returned paper number is always applied
			// to the page setup. This path makes no SetError call.
			if (paperNo != -1)	// setting system paper
				xlsxBookInfo.xlsxSheetData.SetPageSetup(paperNo, -1, -1, -1);
		}

		public void PrintArea(int sx, int sy, int ex, int ey)
		{
			// Writes the sheet-local defined name _xlnm.Print_Area for the rectangle between
			// (sx,sy) and (ex,ey), in 0-based columns and rows.
			if (IsValid() == false)	// 유효 중입
				return;

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// All four coordinates must be inside the sheet; -1 is not accepted here, unlike in
			// PrintTitle.
			if ((sx < 0) || (sx > _MAX_COLUMN) ||
				(ex < 0) || (ex > _MAX_COLUMN) ||
				(sy < 0) || (sy > _MAX_ROW) ||
				(ey < 0) || (ey > _MAX_ROW ))
			{
				SetError(ErrorNo.InvalidParameter);
				return;
			}

			// The corners are normalised so either corner may be given first: sx=5, ex=0 becomes
			// sx=0, ex=5.
			if (sx > ex)
			{
				int tmp = ex;
				ex = sx;
				sx = tmp;
			}
			if (sy > ey)
			{
				int tmp = ey;
				ey = sy;
				sy = tmp;
			}

			string sheetName = xlsxBookInfo.xlsxSheetData.GetSheetName();
			// sheetName2 is the form of the sheet name used as the prefix of the reference text.
			string sheetName2 = XlsxShared.GetSheetNameString(sheetName);

			// The area is absolute ($A$1:$F$21), as PrintTitle's rows are.
			XlsxShared.Cells c1 = new XlsxShared.Cells(sx,sy,3);
			XlsxShared.Cells c2 = new XlsxShared.Cells(ex,ey,3);

			DefinedNameKey key = new DefinedNameKey();

			key.createMode = true;
			// The name is scoped to the current sheet number; with createMode set,
			// SearchDefinedNameNo is expected to add the name, and -1 from it is treated as
			// failure.
			key.localSheetId = xlsxBookInfo.sheetNo;
			key.name = "_xlnm.Print_Area";
			key.areas = string.Format("{0}!{1}:{2}",sheetName2,c1.GetName(),c2.GetName());

			ErrorNo Ret = ErrorNo.Normal;
			if (xlsxBookInfo.xlsxBookData.SearchDefinedNameNo(key) == -1) Ret = ErrorNo.FuncFailed;

			SetError(Ret);
		}

		public void PrintTitle(int sy, int ey, int sx, int ex)
		{
			// The rows come first in the argument list (sy, ey, then sx, ex). -1 on both ends of
			// an axis leaves that axis out of _xlnm.Print_Titles.
			if (IsValid() == false)	// 유효 중입
				return;

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// Only upper bounds are checked. A negative value other than -1 passes here and then
			// fails the >= 0 tests below, so that axis is simply omitted.
			if ((sx > _MAX_COLUMN) ||
				(ex > _MAX_COLUMN)  ||
				(sy > _MAX_ROW) ||
				(ey > _MAX_ROW ))
			{
				SetError(ErrorNo.InvalidParameter);
				return;
			}

			StringBuilder sb = new StringBuilder();

			string sheetName = xlsxBookInfo.xlsxSheetData.GetSheetName();
			string sheetName2 = XlsxShared.GetSheetNameString(sheetName);

			// If only one end of the column range is given, it is copied to the other end: sx=-1,
			// ex=2 becomes a single column 2. Rows are treated the same way below.
			if ((sx == -1) && (ex != -1))
				sx = ex;

			else if ((sx != -1) && (ex == -1))
				ex = sx;

			if ((sy == -1) && (ey != -1))
				sy = ey;

			else if ((sy != -1) && (ey == -1))
				ey = sy;

			if ((sx >= 0) && (ex >= 0))
			{
				if (sx > ex)
				{
					int tmp = ex;
					ex = sx;
					sx = tmp;
				}
				string c1 = XlsxShared.GetColumnStr(sx,false);
				string c2 = XlsxShared.GetColumnStr(ex,false);
				// The columns form a whole-column range built from GetColumnStr letters with the
				// sheet prefix.
				sb.Append(string.Format("{0}!{1}:{2}",sheetName2,c1,c2));
			}
			if ((sy >= 0) && (ey >= 0))
			{
				if (sy > ey)
				{
					int tmp = ey;
					ey = sy;
					sy = tmp;
				}
				if (sb.Length != 0) sb.Append(",");
				// Rows are converted from 0-based to the 1-based numbers used in references and
				// written with $: sy=0, ey=1 gives $1:$2. When columns are also present, a comma
				// separates the two parts.
				sb.Append(string.Format("{0}!${1}:${2}",sheetName2,sy+1,ey+1));
			}
			// If neither axis was given, nothing is written and no error is set.
			if (sb.Length == 0) return;

			DefinedNameKey key = new DefinedNameKey();

			key.createMode = true;
			key.localSheetId = xlsxBookInfo.sheetNo;
			key.name = "_xlnm.Print_Titles";
			key.areas = sb.ToString();

			ErrorNo Ret = ErrorNo.Normal;
			if (xlsxBookInfo.xlsxBookData.SearchDefinedNameNo(key) == -1) Ret = ErrorNo.FuncFailed;

			SetError(Ret);
		}

		public void Header(string left, string center, string right)
		{
			// Header and Footer differ only in the boolean passed to SetHeaderFooter (false for
			// header, true for footer). The forms without a type use HeaderFooterType.Text.
			SetHeaderFooter(left, center, right, false, HeaderFooterType.Text);
		}

		public void Header2(string left, string center, string right, HeaderFooterType hfType)
		{
			SetHeaderFooter(left, center, right, false, hfType);
		}

		public void Footer(string left, string center, string right)
		{
			SetHeaderFooter(left, center, right, true, HeaderFooterType.Text);
		}

		public void Footer2(string left, string center, string right, HeaderFooterType hfType)
		{
			SetHeaderFooter(left, center, right, true, hfType);
		}

		public void Clear()
		{
			// Clears the block named by cellString through BlockClear.
			if (IsValid() == false)	// 유효 중입
				return;

			if (streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			string cell1 = null;
			string cell2 = null;
			// In the returned Rectangle, Width and Height hold the end column and end row, or -1
			// for a single cell. That is why counts below are end - start + 1: X=2 with Width=4
			// gives 3 columns.
			Rectangle r = CellToPosition(this.xlsxBookInfo.xlsxBookData,cellString,ref cell1,ref cell2);

			if ((r.X == -1) || (r.Y == -1))	// 0-origin
				SetError(ErrorNo.InvalidCell);

			else
			{
				if (xlsxBookInfo.xlsxSheetData.BlockClear(
					r.X,r.Y,
					(r.Width != -1) ? r.Width - r.X + 1 : 1,
					(r.Height != -1) ? r.Height - r.Y + 1 : 1) == false)
					SetError(ErrorNo.InvalidCell);
				else
					SetError(ErrorNo.Normal);
			}
		}

		public void Clear(CellClearMode cellClearMode)
		{
			// AllClear goes through Clear(). Every other mode rewrites each existing cell in the
			// target with a marker value: InitValue by default, or an XFNO value with xfno -1 for
			// BQClear.
			if (IsValid() == false)	// 유효 중입
				return;

			if (streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if (cellClearMode == CellClearMode.AllClear)
			{
				Clear();
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			string cell1 = null;
			string cell2 = null;
			Rectangle r = CellToPosition(this.xlsxBookInfo.xlsxBookData,cellString,ref cell1,ref cell2);

			if ((r.X == -1) || (r.Y == -1))	// 0-origin
				SetError(ErrorNo.InvalidCell);

			else
			{
				ErrorNo Ret = ErrorNo.Normal;
				var cellValue = new XlsxCellValue();
				cellValue.valueType = XlsxCellValueType.InitValue;

				if (cellClearMode == CellClearMode.BQClear)
				{
					cellValue.valueType = XlsxCellValueType.XFNO;
					cellValue.xfno = -1;
				}

				// The bounds are inclusive, and a -1 end collapses the loop to the start row or
				// column.
				for(int sy=r.Y; sy <= ((r.Height == -1) ? r.Y : r.Height); sy++)
				{
					for(int sx=r.X; sx <= ((r.Width == -1) ? r.X : r.Width); sx++)
					{
						// Cells absent from sheetData are skipped, so clearing never creates new
						// cells.
						CT_c cell = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(sx,sy);
						if (cell == null)
							continue;

						if (xlsxBookInfo.xlsxSheetData.WriteValue(sx,sy,cellValue) == false)
						{
							Ret = ErrorNo.InvalidCell;
							break;
						}
					}
				}

				SetError(Ret);
			}
		}

		public void Copy(string cell)
		{
			// Clips the block named by cellString and, when cell is non-empty, pastes it with its
			// top-left at the first cell of cell. Leaving cell null or empty only fills the clip
			// for a later Paste().
			if (IsValid() == false)	// 유효 중입
				return;

			if (streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			string cell1 = null;
			string cell2 = null;
			Rectangle r = CellToPosition(this.xlsxBookInfo.xlsxBookData,cellString,ref cell1,ref cell2);

			if ((r.X == -1) || (r.Y == -1))	// 0-origin
			{
				SetError(ErrorNo.InvalidClip);
				return;
			}

			// An X of -1 in r2 marks that no paste destination was given.
			Rectangle r2 = new Rectangle(-1,-1,-1,-1);
			if ((cell != null) && (cell.Length != 0))
			{
				// cellMode is forced to Cell while the destination string is parsed and then
				// restored, so the caller's target mode survives this call. cell1 and cell2 are
				// reused only as scratch outputs.
				CellMode mode = cellMode;
				cellMode = CellMode.Cell;
				r2 = CellToPosition(xlsxBookInfo.xlsxBookData,cell,ref cell1, ref cell2);
				cellMode = mode;

				if ((r2.X == -1) || (r2.Y == -1))	// 0-origin
				{
					SetError(ErrorNo.InvalidClip);
					return;
				}
			}

			ErrorNo Ret = ErrorNo.Normal;

			// Sizes come from end - start + 1 as in Clear, so a block from B2 to D3 clips 3
			// columns by 2 rows.
			if (xlsxBookInfo.xlsxSheetData.BlockClip(
				r.X,r.Y,
				(r.Width != -1) ? r.Width - r.X + 1 : 1,
				(r.Height != -1) ? r.Height - r.Y + 1 : 1) == false)	// 복사
			{
				Ret = ErrorNo.InvalidClip;
			}

			if (r2.X != -1)
			{
				if (xlsxBookInfo.xlsxSheetData.BlockPaste(r2.X,r2.Y) == false)	// 복사
				{
					Ret = ErrorNo.InvalidPaste;
				}
			}

			SetError(Ret);
		}

		public void Paste()
		{
			// Pastes the last block clip with its top-left at the first cell of the current
			// target; the rest of the target range has no effect.
			if (IsValid() == false)	// 유효 중입
				return;

			if (streamMode == StreamMode.Read)
			{
				SetError(ErrorNo.InvalidReadWrite);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null)	// 데이터가 없음
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			string cell1 = null;
			string cell2 = null;
			Rectangle r = CellToPosition(this.xlsxBookInfo.xlsxBookData,cellString,ref cell1,ref cell2);

			if ((r.X == -1) || (r.Y == -1))	// 0-origin
			{
				SetError(ErrorNo.InvalidCell);
				return;
			}

			ErrorNo Ret = ErrorNo.Normal;

			if (xlsxBookInfo.xlsxSheetData.BlockPaste(r.X,r.Y) == false)	// 복사
			{
				Ret = ErrorNo.InvalidPaste;
			}

			SetError(Ret);
		}

		public XlsxCore Cell(string cell)
		{
			// Offsets of 0 select the cell exactly as written.
			return Cell(cell, 0, 0);
		}

		public XlsxCore Cell(string cell, int cx, int cy)
		{
			if (IsValid() == false)	// 유효 중입
				return this;

			// A null or empty cell string leaves the previous target and mode untouched and
			// records no error.
			if ((cell == null) || (cell.Length == 0))
				return this;

			// SetCell builds the stored target from cell plus the cx, cy offsets. Returning this
			// allows chained calls such as Cell("B2") followed by Str2.
			cellString = SetCell(cell, cx, cy);

			cellMode = CellMode.Cell;

			return this;
		}

		public XlsxCore Pos(int sx, int sy)
		{
			// -1 for both ends marks a single-cell target.
			return Pos(sx,sy,-1,-1);
		}

		public XlsxCore Pos(int sx, int sy, int ex, int ey)
		{
			if (IsValid() == false)	// 유효 중입
				return this;

			// Width and Height receive end coordinates rather than sizes, matching how the other
			// methods read Rectangle ends.
			cellRectangle.X = sx;
			cellRectangle.Y = sy;
			cellRectangle.Width = ex;
			cellRectangle.Height = ey;

			cellMode = CellMode.Pos;

			return this;
		}

		public void Str2(string value, int attr)
		{
			// Writes a string with style attr to the current target, which is either a plain cell
			// range or a variable name defined on the sheet.
			if (IsValid() == false)
				return;

			if (xlsxBookInfo.xlsxSheetData == null)
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// '를 제외
			string text1 = ((value.Length != 0) && (value[0] == '\'')) ? value.Substring(1) : value;

			string cellstr1 = this.cellString;

			string VarName = "";
			string cellstr2 = "";
			ErrorNo Ret = ErrorNo.Normal;
			bool res = false;

			var xlsxCellValue = new XlsxCellValue();
			xlsxCellValue.valueType = XlsxCellValueType.String;
			xlsxCellValue.s = text1;
			xlsxCellValue.xfno = attr;

			do
			{
				// 셀을 추출
				Rectangle cRect = this.CellToPosition(this.xlsxBookInfo.xlsxBookData,cellstr1,ref cellstr2, ref VarName);

				if (string.IsNullOrEmpty(VarName) == false)	// 이름이 있음
				{
					int varIndex = -1, varCount = -1;
					// GetVarIndexPosition gives the first definition index and the number of
					// definitions for the name; false means the name is unknown and ends as
					// IsExistName.
					res = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(VarName,ref varIndex,ref varCount);

					if (res)
					{
						for(int i=0;i<varCount;i++)
						{
							XlsxVarNameDef varNameDef = xlsxBookInfo.xlsxSheetData.GetVarNameDef(varIndex+i);

							// Only definitions not tied to a text box body are written. Each is
							// placed at its own sx, sy shifted by the parsed rectangle: a
							// definition at (1,2) with cRect at (3,0) writes cell (4,2).
							if ((varNameDef.txtBoxId == 0) || (varNameDef.txBody == null))
							{
								res = xlsxBookInfo.xlsxSheetData.WriteValue(varNameDef.sx+cRect.X, varNameDef.sy+cRect.Y, xlsxCellValue);

								if (res == false) break;

								// Text with a line break also gets wrap turned on. The value is
								// written first so the cell exists and its style index can be read
								// back.
								if (text1.Contains("\n"))
								{
									// Wordwrap, MiddleAlign
									var key = new AlignmentKey();
									int xfno = 0;
									CT_c c = this.xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(varNameDef.sx+cRect.X,varNameDef.sy+cRect.Y);
									if (c != null) xfno = c.internals;

									var xf = this.xlsxBookInfo.xlsxBookData.GetXf(xfno);
									key.vertical = ST_VerticalAlignment.GetIndex("center");
									// If bit 1 of the cell style's ApplyFlags is set, the style's
									// own alignment replaces the default vertical centering; in
									// either case wrapText is then turned on.
									if ((xf != null) && ((xf.xfKey.ApplyFlags & 1) != 0))
									{
										key = xf.xfKey.alignmentKey;
									}
									key.wrapText = 1;
									this.xlsxBookInfo.xlsxSheetData.SetAlignment(
											varNameDef.sx+cRect.X, varNameDef.sy+cRect.Y,
											varNameDef.sx+cRect.X, varNameDef.sy+cRect.Y,
											key);
								}
							}
						}
					}

					if (res == false)	// 없음
						Ret = ErrorNo.IsExistName;
				}

				else if (string.IsNullOrEmpty(VarName) == true)	// 정상적인 셀명에 의한 지정
				{
					// InvalidRange is raised only when both X and Y are -1, and it returns at
					// once, skipping the SetError at the end.
					if ((cRect.X == -1) && (cRect.Y == -1))	// 셀이 지정이 안됨
					{
						SetError (ErrorNo.InvalidRange);
						return;
					}

					for(int sy = cRect.Y; sy <= ((cRect.Height == -1) ? cRect.Y : cRect.Height); sy++)
					{
						for(int sx = cRect.X; sx <= ((cRect.Width == -1) ? cRect.X : cRect.Width); sx++)
						{

							res = xlsxBookInfo.xlsxSheetData.WriteValue(sx, sy, xlsxCellValue);

							if (res == false) { Ret = ErrorNo.FuncFailed;break; }

							if (text1.Contains("\n"))
							{
								// Wordwrap, MiddleAlign
								var key = new AlignmentKey();
								int xfno = 0;
								CT_c c = this.xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(sx,sy);
								if (c != null) xfno = c.internals;

								var xf = this.xlsxBookInfo.xlsxBookData.GetXf(xfno);
								key.vertical = ST_VerticalAlignment.GetIndex("center");
								if ((xf != null) && ((xf.xfKey.ApplyFlags & 1) != 0))
								{
									key = xf.xfKey.alignmentKey;
								}
								key.wrapText = 1;
								this.xlsxBookInfo.xlsxSheetData.SetAlignment(sx, sy, sx, sy, key);
							}
						}

						// The inner break leaves only the column loop, so this check stops the row
						// loop as well after the first failed write.
						if (Ret != ErrorNo.Normal) break;
					}
				}

			} while(string.IsNullOrEmpty(cellstr2) == false && (Ret == ErrorNo.Normal));

			SetError(Ret);
		}

		/// <summary>
		/// Long2, Double2 and Int642 follow the same target resolution as Str2 but write a numeric
		/// value, with no apostrophe handling and no wrap handling.
		/// </summary>
		public void Long2(int value, int attr)
		{
			if (IsValid() == false)
				return;

			if (xlsxBookInfo.xlsxSheetData == null)
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			string cellstr1 = this.cellString;

			string VarName = "";	// 이름이 꽂힘
			string cellstr2 = "";
			ErrorNo Ret = ErrorNo.Normal;
			bool res = false;

			var xlsxCellValue = new XlsxCellValue();
			xlsxCellValue.valueType = XlsxCellValueType.Long;
			xlsxCellValue.lVal = value;
			xlsxCellValue.xfno = attr;

			do
			{
				// 셀을 추출
				Rectangle cRect = this.CellToPosition(this.xlsxBookInfo.xlsxBookData,cellstr1,ref cellstr2, ref VarName);

				if (string.IsNullOrEmpty(VarName) == false)	// 이름이 있음
				{
					int varIndex = -1, varCount = -1;
					res = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(VarName,ref varIndex,ref varCount);

					if (res)
					{
						for(int i=0;i<varCount;i++)
						{
							XlsxVarNameDef varNameDef = xlsxBookInfo.xlsxSheetData.GetVarNameDef(varIndex+i);

							if ((varNameDef.txtBoxId == 0) || (varNameDef.txBody == null))
							{
								res = xlsxBookInfo.xlsxSheetData.WriteValue(varNameDef.sx+cRect.X, varNameDef.sy+cRect.Y, xlsxCellValue);

								if (res == false) break;
							}
						}
					}

					if (res == false)	// 없음
						Ret = ErrorNo.IsExistName;
				}


				// 정상적인 셀명에 의한 지정
				else if (string.IsNullOrEmpty(VarName) == true)	// 정상적인 셀명에 의한 지정
				{
					if ((cRect.X == -1) && (cRect.Y == -1))	// 셀이 지정이 안됨
					{
						SetError (ErrorNo.InvalidRange);
						return;
					}

					for(int sy = cRect.Y; sy <= ((cRect.Height == -1) ? cRect.Y : cRect.Height); sy++)
					{
						for(int sx = cRect.X; sx <= ((cRect.Width == -1) ? cRect.X : cRect.Width); sx++)
						{
							res = xlsxBookInfo.xlsxSheetData.WriteValue(sx, sy, xlsxCellValue);

							if (res == false) { Ret = ErrorNo.FuncFailed; break; }
						}

						if (Ret != ErrorNo.Normal) break;
					}
				}

			} while(string.IsNullOrEmpty(cellstr2) == false && (Ret == ErrorNo.Normal));

			SetError(Ret);
		}

		public void Double2(double value, int attr)
		{
			if (IsValid() == false)
				return;

			if (xlsxBookInfo.xlsxSheetData == null)
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// NaN and infinities are refused with InvalidDouble before any cell is touched.
			if ((double.IsNaN(value) == true) ||
				(double.IsInfinity(value) == true))
			{
				SetError(ErrorNo.InvalidDouble);
				return;
			}

			string cellstr1 = this.cellString;

			string VarName = "";	// 이름이 꽂힘
			string cellstr2 = "";
			ErrorNo Ret = ErrorNo.Normal;
			bool res = false;

			var xlsxCellValue = new XlsxCellValue();
			xlsxCellValue.valueType = XlsxCellValueType.Double;
			xlsxCellValue.dblVal = value;
			xlsxCellValue.xfno = attr;

			do
			{
				// 셀을 추출
				Rectangle cRect = this.CellToPosition(this.xlsxBookInfo.xlsxBookData,cellstr1,ref cellstr2, ref VarName);

				if (string.IsNullOrEmpty(VarName) == false)	// 이름이 있음
				{
					int varIndex = -1, varCount = -1;
					res = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(VarName,ref varIndex,ref varCount);

					if (res)
					{
						for(int i=0;i<varCount;i++)
						{
							XlsxVarNameDef varNameDef = xlsxBookInfo.xlsxSheetData.GetVarNameDef(varIndex+i);

							if ((varNameDef.txtBoxId == 0) || (varNameDef.txBody == null))
							{
								res = xlsxBookInfo.xlsxSheetData.WriteValue(varNameDef.sx+cRect.X, varNameDef.sy+cRect.Y, xlsxCellValue);

								if (res == false) break;
							}
						}
					}

					if (res == false)	// 없음
						Ret = ErrorNo.IsExistName;
				}


				// 정상적인 셀명에 의한 지정
				else if (string.IsNullOrEmpty(VarName) == true)	// 정상적인 셀명에 의한 지정
				{
					if ((cRect.X == -1) && (cRect.Y == -1))	// 셀이 지정이 안됨
					{
						SetError (ErrorNo.InvalidRange);
						return;
					}

					for(int sy = cRect.Y; sy <= ((cRect.Height == -1) ? cRect.Y : cRect.Height); sy++)
					{
						for(int sx = cRect.X; sx <= ((cRect.Width == -1) ? cRect.X : cRect.Width); sx++)
						{
							res = xlsxBookInfo.xlsxSheetData.WriteValue(sx, sy, xlsxCellValue);

							if (res == false) { Ret = ErrorNo.FuncFailed; break; }
						}

						if (Ret != ErrorNo.Normal) break;
					}
				}

			} while(string.IsNullOrEmpty(cellstr2) == false && (Ret == ErrorNo.Normal));

			SetError(Ret);
		}

		/// <summary>
		/// Stores value through the Int64 value type, giving a path for long values.
		/// </summary>
		public void Int642(long value, int attr)
		{
			if (IsValid() == false)
				return;

			if (xlsxBookInfo.xlsxSheetData == null)
			{
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			string cellstr1 = this.cellString;

			string VarName = "";	// 이름이 꽂힘
			string cellstr2 = "";
			ErrorNo Ret = ErrorNo.Normal;
			bool res = false;

			var xlsxCellValue = new XlsxCellValue();
			xlsxCellValue.valueType = XlsxCellValueType.Int64;
			xlsxCellValue.i64Val = value;
			xlsxCellValue.xfno = attr;

			do
			{
				// 셀을 추출
				Rectangle cRect = this.CellToPosition(this.xlsxBookInfo.xlsxBookData,cellstr1,ref cellstr2, ref VarName);

				if (string.IsNullOrEmpty(VarName) == false)	// 이름이 있음
				{
					int varIndex = -1, varCount = -1;
					res = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(VarName,ref varIndex,ref varCount);

					if (res)
					{
						for(int i=0;i<varCount;i++)
						{
							XlsxVarNameDef varNameDef = xlsxBookInfo.xlsxSheetData.GetVarNameDef(varIndex+i);

							if ((varNameDef.txtBoxId == 0) || (varNameDef.txBody == null))
							{
								res = xlsxBookInfo.xlsxSheetData.WriteValue(varNameDef.sx+cRect.X, varNameDef.sy+cRect.Y, xlsxCellValue);

								if (res == false) break;
							}
						}
					}

					if (res == false)	// 없음
						Ret = ErrorNo.IsExistName;
				}


				// 정상적인 셀명에 의한 지정
				else if (string.IsNullOrEmpty(VarName) == true)	// 정상적인 셀명에 의한 지정
				{
					if ((cRect.X == -1) && (cRect.Y == -1))	// 셀이 지정이 안됨
					{
						SetError (ErrorNo.InvalidRange);
						return;
					}

					for(int sy = cRect.Y; sy <= ((cRect.Height == -1) ? cRect.Y : cRect.Height); sy++)
					{
						for(int sx = cRect.X; sx <= ((cRect.Width == -1) ? cRect.X : cRect.Width); sx++)
						{
							res = xlsxBookInfo.xlsxSheetData.WriteValue(sx, sy, xlsxCellValue);

							if (res == false) { Ret = ErrorNo.FuncFailed; break; }
						}

						if (Ret != ErrorNo.Normal) break;
					}
				}

			} while(string.IsNullOrEmpty(cellstr2) == false && (Ret == ErrorNo.Normal));

			SetError(Ret);
		}

		public void Value2(object value, int attr)
		{
			if (IsValid() == false)
				return;

			// A null value writes nothing and sets no error.
			if (value == null)	// cell ''
			{
				return;
			}

			double dbl = 0;
			Type t = value.GetType();
			TypeCode c = Type.GetTypeCode(t);

			try
			{
				switch(c)
				{
					// SByte, Byte, Int16, UInt16, Int32 and UInt32 all go through Convert.ToInt32
					// to Long2. A UInt32 above int.MaxValue, such as 3000000000, makes Convert
					// throw, and the catch reports InvalidDouble.
					case TypeCode.SByte:
					case TypeCode.Byte:
						Long2(Convert.ToInt32(value), attr);
						break;

					case TypeCode.Double:
						dbl = Convert.ToDouble(value);
						if ((double.IsNaN(dbl) == true) ||
							(double.IsInfinity(dbl) == true))
						{
							SetError(ErrorNo.InvalidDouble);
							return;
						}
						Double2(dbl, attr);
						break;

					case TypeCode.Single:
						dbl = Convert.ToDouble(value);
						if ((double.IsNaN(dbl) == true) ||
							(double.IsInfinity(dbl) == true))
						{
							SetError(ErrorNo.InvalidDouble);
							return;
						}
						Double2(dbl, attr);
						break;

					// ToOADate gives days as the integer part and the time of day as the fraction,
					// so a DateTime at noon gives a value ending in .5.
					case TypeCode.DateTime:
						// ISODataTime, 내부적으로 1899/12/30
						DateTime datetime = Convert.ToDateTime(value);
						dbl = datetime.ToOADate();
						if ((double.IsNaN(dbl) == true) ||
							(double.IsInfinity(dbl) == true))
						{
							SetError(ErrorNo.InvalidDouble);
							return;
						}
						Double2(dbl, attr);
						break;

					case TypeCode.Decimal:
						dbl = Convert.ToDouble(value);
						if ((double.IsNaN(dbl) == true) ||
							(double.IsInfinity(dbl) == true))
						{
							SetError(ErrorNo.InvalidDouble);
							return;
						}
						Double2(dbl, attr);
						break;

					case TypeCode.Int16:
					case TypeCode.UInt16:
						Long2(Convert.ToInt32(value), attr);
						break;

					case TypeCode.Int32:
					case TypeCode.UInt32:
						Long2(Convert.ToInt32(value), attr);
						break;

					// Int64 and UInt64 go to Int642; a UInt64 above long.MaxValue overflows in
					// Convert and ends in the catch.
					case TypeCode.Int64:
					case TypeCode.UInt64:
						Int642(Convert.ToInt64(value), attr);
						break;

					// Every other type, for example bool, char, string or any object, is written
					// as its ToString() text; true becomes "True".
					default:
						Str2       (value.ToString(), attr);
						break;
				}
			}

			catch
			{
				// Any exception thrown during conversion or by the called writers is reported as
				// InvalidDouble, whatever its cause.
				SetError(ErrorNo.InvalidDouble);
				return;
			}
		}
	}
}
