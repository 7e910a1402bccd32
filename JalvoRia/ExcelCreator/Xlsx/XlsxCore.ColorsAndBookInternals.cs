/*
 * Resolves cell colours and manages the life of a workbook held in an XlsxBookInfo. GetColor picks
 * a theme, RGB, indexed or fallback colour from the ColorDefine flag bits, and a tinted theme
 * colour is shifted by GetSchemeColor before Tools.RGB builds the result. CreateBook, ReadBook and
 * OpenBook close a book already open, check the file name, take the shared mutex while the package
 * is built or loaded, and leave the first sheet selected. CloseBook can write the book back, copy
 * it to an output stream and release the book state. The other methods derive default widths from
 * the default font size, compose header and footer sections, and fill a printer settings block
 * from the Windows print system.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Drawing.Printing;
using System.Text;
using Microsoft.Win32;
using Microsoft.Win32.SafeHandles;
using JalvoRia.Xlsx;
namespace JalvoRia.ExcelCreator.Xlsx
{
	public partial class XlsxCore : IDisposable
	{
		/// <summary>セルの色の取得
		/// </summary>
		/// <param name="colorDefine">色定義</param>
		/// <param name="isFG">前景色ならTrue、背景色ならFalse</param>
		/// <returns>色</returns>
		private uint GetColor(ColorDefine colorDefine, bool isFG)
		{
			uint rt;

			// Bits 8 and 16 of validFlgs both select the theme colour. The later tests, whose cast
			// expressions evaluate to 4, 1 and 2, run only when neither bit is set, so a theme
			// colour wins over an RGB or indexed one.
			if (((colorDefine.validFlgs & 8u) != 0u) || ((colorDefine.validFlgs & 16u) != 0u))
			{
				// A theme number that is negative or past the scheme table yields -1. Without a
				// tint, that unpacks to 255 in each channel, so the result is white.
				int color = GetThemeSchemeColorFromThemeNo((int)(colorDefine.theme));
				if (colorDefine.tint != 0.0)
				{
					int baseColor;
					int amendColor;
					// A positive tint lightens: its thousandths, rounded by Round9 and scaled back
					// by 1000, go in as the luminance offset. A negative tint darkens: the same
					// scaling of its magnitude is subtracted from 100000 to give the modulation,
					// and the offset stays 0, so GetSchemeColor takes its darkening branch.
					if (colorDefine.tint > 0.0)
					{
						baseColor = (int)(colorDefine.tint * 1000);
						baseColor = Tools.Round9(baseColor, 10) * 1000;
					}
					else
					{
						baseColor = 0;
					}

					int tintVal;
					if (colorDefine.tint < 0.0)
					{
						amendColor = (int)(colorDefine.tint * 1000 * (-1));
						amendColor = Tools.Round9(amendColor, 10) * 1000;
					}
					else
					{
						amendColor = 0;
					}

					// For example, if tint -0.25 scales to 25000, tintVal is 75000. GetSchemeColor
					// reduces that to 75 percent, so a red channel of 200 becomes 200 - 200*25/100
					// = 150.
					if (amendColor == 0)
					{
						tintVal = 100000 - baseColor;
					}
					else
					{
						tintVal = 100000 - amendColor;
					}

					// GetSchemeColor reads red from the low byte and blue from the high byte of
					// the value produced by Tools.GetColorRGB here.
					return GetSchemeColor(Tools.GetColorRGB(color), tintVal, baseColor);

				}
				else
				{
					// Without a tint, the theme value is read as 0xRRGGBB and repacked by
					// Tools.RGB.
					byte r = (byte)((color >> 16) & 0xff);
					byte g = (byte)((color >> 8) & 0xff);
					byte b = (byte)((color) & 0xff);
					rt = Tools.RGB(r, g, b);
				}
			}
			else if ((colorDefine.validFlgs & (UInt32)(0.4 * 10)) != 0)
			{
				byte r = (byte)((colorDefine.rgb >> 16) & 0xff);
				byte g = (byte)((colorDefine.rgb >> 8) & 0xff);
				byte b = (byte)((colorDefine.rgb) & 0xff);
				rt = Tools.RGB(r, g, b);
			}
			else if ((colorDefine.validFlgs & (UInt32)(0.1 * 10)) != 0)
			{
				rt = this.GetPalette((int)colorDefine.indexed);
			}
			else if ((colorDefine.validFlgs & (UInt32)(0.2 * 10)) != 0)
			{
				// Flag 2 and the no-flag case both fall back to palette slot 65 for a foreground,
				// which GetPalette returns as white. For a background they use slot 64, which is
				// out of range there and returns black.
				if (isFG)
				{
					rt = this.GetPalette(65);
				}
				else
				{
					rt = this.GetPalette(64);
				}
			}
			else
			{
				if (isFG)
				{
					rt = this.GetPalette(65);
				}
				else
				{
					rt = this.GetPalette(64);
				}
			}
			return rt;
		}

		/// <summary>
		/// The scheme index is one higher than the theme number, so theme 0 reads index 1 and theme
		/// 12 reads index 13; negative numbers give -1.
		/// </summary>
		private int GetThemeSchemeColorFromThemeNo(int themeNo)
		{
			if (themeNo < 0)
			{
				return (-1);
			}

			return (GetThemeSchemeColorFromIndex(themeNo + 1));
		}

		private int GetThemeSchemeColorFromIndex(int index)
		{
			if (index < 0)
			{
				return (-1);
			}

			// Indexes at or past the ST_SchemeColorVal count give -1, as do negative ones. Other
			// indexes come from either the fixed table or the colours loaded with the book's
			// theme.
			int count = ST_SchemeColorVal.GetCount();
			if (index >= count)
			{
				return (-1);
			}

			// システム系か判定
			bool isSys = IsSysColorIndex(index);
			if (isSys)
			{
				return (ST_SchemeColorVal.GetColorFromIndex(index));
			}

			return (this.xlsxBookInfo.xlsxBookData.themeSchemeColorVal[index]);
		}

		/// <summary>
		/// Indexes 1, 2, 13 and 14 take their colour from the fixed ST_SchemeColorVal table rather
		/// than from the book's theme data.
		/// </summary>
		private bool IsSysColorIndex(int color)
		{
			if (color == 2 || color == 14 || color == 1 || color == 13)
				return true;
			return false;
		}
		/// <summary>
		/// Passes shade 0, so the white-with-shade branch of the four-argument overload is never
		/// reached through this overload.
		/// </summary>
		private uint GetSchemeColor(int schemeColor, int lumMod, int lumOff)
		{
			return GetSchemeColor(schemeColor, lumMod, lumOff, 0);
		}

		private uint GetSchemeColor(int schemeColor, int lumMod, int lumOff, int shade)
		{
			byte r;
			byte g;
			byte b;

			// An input equal to 0xE1ECEE ignores lumOff and is looked up by the whole percent of
			// lumMod: 75000 gives case 75 and RGB(197, 190, 151), and any percent not listed gives
			// RGB(238, 236, 225).
			if (schemeColor == 0xE1ECEE) // bg2
			{
				switch ((lumMod) / 1000)
				{
					case 10: return Tools.RGB(29, 27, 17);
					case 25: return Tools.RGB(74, 69, 42);
					case 50: return Tools.RGB(148, 139, 84);
					case 75: return Tools.RGB(197, 190, 151);
					case 90: return Tools.RGB(221, 217, 195);
					default: return Tools.RGB(238, 236, 225);
				}
			} // bg2
			else if ((schemeColor == 0xFFFFFF) && (shade == 50000)) // bg2
			{
				return Tools.RGB(188, 188, 188);
			}
			else if (lumMod == 0)
			{
				return (uint)schemeColor;
			}

			// From here both values are whole percents, so 75000 becomes 75 and anything under
			// 1000 truncates to 0.
			lumMod = (lumMod != 0) ? (lumMod / 1000) : (0);
			lumOff = (lumOff != 0) ? (lumOff / 1000) : (0);
			r = (byte)((schemeColor) & 0xff);
			g = (byte)((schemeColor >> 8) & 0xff);
			b = (byte)((schemeColor >> 16) & 0xff);

			// A nonzero offset lightens each channel toward _MAX_FORMAT by lumOff percent through
			// Round9 and ignores lumMod. Otherwise each channel is cut to lumMod percent with
			// integer truncation.
			if (lumOff != 0)
			{
				r = (byte)(Tools.Round9((_MAX_FORMAT - r) * lumOff, 100) + r);
				g = (byte)(Tools.Round9((_MAX_FORMAT - g) * lumOff, 100) + g);
				b = (byte)(Tools.Round9((_MAX_FORMAT - b) * lumOff, 100) + b);
				return Tools.RGB(r, g, b);
			}
			else
			{
				r = (byte)(r - ((r * (100 - lumMod)) / 100));
				g = (byte)(g - ((g * (100 - lumMod)) / 100));
				b = (byte)(b - ((b * (100 - lumMod)) / 100));

			}

			return Tools.RGB(r, g, b);

		}
		
		/// <summary>
		/// Slot 65 always returns white, and any slot outside 0..63, including 64, returns black.
		/// In-range slots use the book's own palette when one is loaded and the default palette
		/// otherwise.
		/// </summary>
		private uint GetPalette(int index)
		{
			if (index == 65)
			{
				// 前景色
				return Tools.RGB(255, 255, 255);
			}
			if (index < 0 || 64 <= index)
			{
				return Tools.RGB(0, 0, 0);
			}

			int rt;
			if (this.colorPalettes != null)
			{	// [BOOK] パレットの色で指定されている時
				// Color.ToArgb gives 0xAARRGGBB; it is turned into 0xBBGGRR as the other branches.
				rt = Tools.GetColorRGB(this.colorPalettes[index].ToArgb());
				return (UInt32)rt;
			}


			return (Tools.GetDefaultPaletteRGB(index));

		}

		#region GetTemporaryFileName (テンポラリーファイル名を取得)
		/// <summary>
		/// With a temporaryPath set, the name is only generated and no file is created. Without
		/// one, Path.GetTempFileName creates an empty file in the system temp folder and returns
		/// its path.
		/// </summary>
		private string GetTemporaryFileName()
		{
			if (!String.IsNullOrEmpty(this.temporaryPath))
			{
				return this.temporaryPath + @"\" + Path.GetRandomFileName();
			}
			return Path.GetTempFileName();
		}
		#endregion

		/// <summary>
		/// Error numbers are stored as positive values, so -5 and 5 both store 5. Passing 0 stores
		/// 0, which the callers here use to mean no error.
		/// </summary>
		internal void SetError(ErrorNo err)
		{
			this.errorNo = (int)err < 0 ? (ErrorNo)(-(int)err) : err;
		}

		#region MutexSet (共有禁止の宣言)
		/// <summary>
		/// A waitTimeout of int.MaxValue or more turns both MutexSet and MutexReset into no-ops
		/// returning true, so the pair stays balanced. Otherwise the static mutex is waited on for
		/// the given milliseconds. False means the wait timed out, the handle is invalid or the
		/// mutex is null.
		/// </summary>
		private bool MutexSet(UInt32 milliseconds)
		{
			if (this.waitTimeout >= 2147483647) return true;

			try
			{
				if (XlsxCore.mutex.SafeWaitHandle.IsInvalid)
				{
					return false;
				}
				return XlsxCore.mutex.WaitOne(System.TimeSpan.FromMilliseconds(milliseconds), false);
			}
			catch (System.NullReferenceException)
			{
				return false;
			}
		}
		#endregion

		#region MutexReset (共有禁止の解除)
		/// <summary>
		/// Call this only after a MutexSet that returned true on the same thread. ReleaseMutex
		/// throws when the caller does not own the mutex, and that exception is not caught here.
		/// </summary>
		private bool MutexReset()
		{
			if (this.waitTimeout >= 2147483647) return true;

			try
			{
				if (XlsxCore.mutex.SafeWaitHandle.IsInvalid)
				{
					return false;
				}

				XlsxCore.mutex.ReleaseMutex();
			}
			catch (System.NullReferenceException)
			{
				return false;
			}

			return true;
		}
		#endregion

		#region CreateBook (新規ブック作成)
		/// <summary>
		/// Returns 0 on success and -1 on failure, with the reason stored as the error number
		/// except when bookInfo is null.
		/// </summary>
		private int CreateBook(string fileName, int sheetMax, xlsxVersion fileVersion, ref XlsxBookInfo bookInfo)
		{
			if (bookInfo == null)
			{
				return -1;
			}

			// A book already open is closed without saving, and Initialize runs, before the new
			// name is checked. An invalid name therefore still leaves the previous book closed.
			if (bookInfo.openMode != OpenMode.NotOpen)
			{
				CloseBook(false, bookInfo);
			}

			Initialize(true);

			// ファイル名確認
			if (String.IsNullOrEmpty(fileName))
			{
				SetError(ErrorNo.ERROR_PARAMETER_BOOKNAME);
				return -1;
			}
			if (fileName.Length > 516)
			{
				SetError(ErrorNo.ERROR_PARAMETER_FILENAME);
				return -1;
			}
			// A sheet count of zero or less creates three sheets.
			if (sheetMax <= 0)
			{
				sheetMax = 3;
			}
			// The mutex is held from here until the package and its element data are built. Each
			// failure path below releases it, records the error and resets bookInfo through
			// InitBookInfo before returning.
			if (!MutexSet(this.waitTimeout))
			{	// 共有が禁止されていたら中断
				SetError(ErrorNo.ERROR_SHARED_MODE);
				return -1;
			}
			// A fresh package and book data object replace any in bookInfo. Both use SAX XML
			// handling and this instance's stream mode and temporary path.
			bookInfo.xlsxZip = new XlsxZip();
			bookInfo.xlsxBookData = new XlsxBookData();
			bookInfo.xlsxZip.xmlMode = XmlMode.SAX;
			bookInfo.xlsxZip.streamMode = this.streamMode;
			bookInfo.xlsxZip.temporaryPath = this.temporaryPath;

			if (!bookInfo.xlsxZip.CreateXmlx((int)fileVersion))
			{
				MutexReset();
				SetError(ErrorNo.ERROR_ACCESS_MEMORY);
				InitBookInfo(bookInfo);
				return -1;
			}
			if (!bookInfo.xlsxBookData.GetElementData(bookInfo.xlsxZip))
			{
				MutexReset();
				SetError(ErrorNo.ERROR_ACCESS_MEMORY);
				InitBookInfo(bookInfo);
				return -1;
			}
			// シートを作成する
			for (int i = 0; i < sheetMax; i++)
			{
				bookInfo.xlsxBookData.CreateNewSheet(null, -1, null);
			}
			MutexReset();

			bookInfo.fileName = fileName;
			bookInfo.openMode = OpenMode.Create;
			// The first sheet is selected so later cell calls have a current sheet.
			bookInfo.xlsxSheetData = bookInfo.xlsxBookData.SelectSheet(0);

			return 0;
		}
		#endregion

		#region ReadBook (ブックを読み込む)
		/// <summary>
		/// Loads an existing file with no password and marks the book Read, so CloseBook does not
		/// write it back.
		/// </summary>
		private int ReadBook(string fileName, ref XlsxBookInfo bookInfo)
		{
			if (bookInfo == null)
			{
				return -1;
			}

			if (bookInfo.openMode != OpenMode.NotOpen)
			{
				CloseBook(false, bookInfo);
			}

			Initialize(true);

			// ファイル名確認
			if (String.IsNullOrEmpty(fileName))
			{
				SetError(ErrorNo.ERROR_PARAMETER_BOOKNAME);
				return -1;
			}
			if (fileName.Length > 516)
			{
				SetError(ErrorNo.ERROR_PARAMETER_FILENAME);
				return -1;
			}
			if (!MutexSet(this.waitTimeout))
			{	// 共有が禁止されていたら中断
				SetError(ErrorNo.ERROR_SHARED_MODE);
				return -1;
			}
			bookInfo.xlsxZip = new XlsxZip();
			bookInfo.xlsxBookData = new XlsxBookData();
			bookInfo.xlsxZip.xmlMode = XmlMode.SAX;
			bookInfo.xlsxZip.streamMode = this.streamMode;
			bookInfo.xlsxZip.temporaryPath = this.temporaryPath;

			if (!bookInfo.xlsxZip.LoadXmlx(fileName, null))
			{
				MutexReset();
				SetError(ErrorNo.ERROR_ACCESS_MEMORY);
				InitBookInfo(bookInfo);
				return -1;
			}
			if (!bookInfo.xlsxBookData.GetElementData(bookInfo.xlsxZip))
			{
				MutexReset();
				SetError(ErrorNo.ERROR_ACCESS_MEMORY);
				InitBookInfo(bookInfo);
				return -1;
			}
			MutexReset();

			// The size of font 0 becomes the default font size used by SetDefaultWidth. When the
			// book has no font 0, the earlier value in bookInfo is kept.
			CT_font deffont = bookInfo.xlsxBookData.GetFont(0);
			if (deffont != null)
			{
				FontKey fontKey = deffont.fontKey;
				bookInfo.defaultFontPoint = fontKey.attr.sz;
			}

			this.SetDefaultWidth(bookInfo);
			bookInfo.fileName = fileName;
			bookInfo.openMode = OpenMode.Read;
			bookInfo.xlsxSheetData = bookInfo.xlsxBookData.SelectSheet(0);

			return 0;
		}
		#endregion

		#region OpenBook (ブックを開く)
		/// <summary>
		/// When templateName is given, the template is loaded, fileName is kept only as the save
		/// target and the mode becomes CreateTemplate, so CloseBook writes it. Without a template,
		/// the file itself is loaded in Read mode. The password is passed to LoadXmlx in both
		/// cases.
		/// </summary>
		private int OpenBook(string fileName, string templateName, string password, ref XlsxBookInfo bookInfo)
		{
			if (bookInfo == null)
			{
				return -1;
			}

			if (bookInfo.openMode != OpenMode.NotOpen)
			{
				CloseBook(false, bookInfo);
			}

			Initialize(true);

			// ファイル名確認
			if (String.IsNullOrEmpty(fileName))
			{
				SetError(ErrorNo.ERROR_PARAMETER_BOOKNAME);
				return -1;
			}
			// The 516-character limit applies to the template name only when one is given.
			if (fileName.Length > 516 || (!String.IsNullOrEmpty(templateName) && templateName.Length > 516))
			{
				SetError(ErrorNo.ERROR_PARAMETER_FILENAME);
				return -1;
			}

			if (!MutexSet(this.waitTimeout))
			{	// 共有が禁止されていたら中断
				SetError(ErrorNo.ERROR_SHARED_MODE);
				return -1;
			}
			string path = String.IsNullOrEmpty(templateName) ? fileName : templateName;
			bookInfo.xlsxZip = new XlsxZip();
			bookInfo.xlsxBookData = new XlsxBookData();
			bookInfo.xlsxZip.xmlMode = XmlMode.SAX;
			bookInfo.xlsxZip.streamMode = this.streamMode;
			bookInfo.xlsxZip.temporaryPath = this.temporaryPath;

			if (!bookInfo.xlsxZip.LoadXmlx(path, password))
			{
				MutexReset();
				SetError(ErrorNo.ERROR_ACCESS_MEMORY);
				InitBookInfo(bookInfo);
				return -1;
			}

			if (!bookInfo.xlsxBookData.GetElementData(bookInfo.xlsxZip))
			{
				MutexReset();
				SetError(ErrorNo.ERROR_ACCESS_MEMORY);
				InitBookInfo(bookInfo);
				return -1;
			}
			MutexReset();

			CT_font deffont = bookInfo.xlsxBookData.GetFont(0);
			if (deffont != null)
			{
				FontKey fontKey = deffont.fontKey;
				bookInfo.defaultFontPoint = fontKey.attr.sz;
			}

			this.SetDefaultWidth(bookInfo);
			bookInfo.fileName = fileName;
			bookInfo.openMode = String.IsNullOrEmpty(templateName) ? OpenMode.Read : OpenMode.CreateTemplate;
			bookInfo.xlsxSheetData = bookInfo.xlsxBookData.SelectSheet(0);

			return 0;
		}
		#endregion

		#region CloseBook (閉じる)
		// closeMode : 保存するならtrue
		private void CloseBook(bool closeMode, XlsxBookInfo bookInfo)
		{
			// When IsValid returns false, the method returns at once and bookInfo is left as it
			// is.
			if (!IsValid())
			{
				return;
			}

			ErrorNo err = 0;

			// Saving happens only for books not opened in Read mode. A SetCustom failure records
			// ERROR_WRITE_MEMORY but does not stop the save, while a SetElementData failure skips
			// SaveXmlx.
			if (closeMode)
			{
				if (bookInfo.openMode != OpenMode.Read)
				{
					if (bookInfo.initFormulaAnswer)
					{	// 計算結果を初期化
						bookInfo.xlsxBookData.InitFormulaAnswer();
					}

					// カスタムプロパティの値の調整
					if (!SetCustom(bookInfo))
					{
						err = ErrorNo.ERROR_WRITE_MEMORY;
					}

					bool rc = bookInfo.xlsxBookData.SetElementData();
					if (!rc)
					{
						err = ErrorNo.ERROR_WRITE_MEMORY;
					}
					else
					{
						rc = bookInfo.xlsxZip.SaveXmlx(bookInfo.fileName);
						if (!rc)
						{
							err = ErrorNo.ERROR_WRITE_MEMORY;
						}
					}
					// With an output stream, fileName is only an intermediate: the saved file is
					// read back whole, written to outStream and deleted. Any exception here is
					// reported as ERROR_FILE_CLOSE.
					if (bookInfo.outStream != null )
					{
						try
						{
							using (FileStream fs = new System.IO.FileStream(bookInfo.fileName, FileMode.Open))
							{
								Byte[] array = new Byte[fs.Length];
								fs.Read(array, 0, (int)(fs.Length));
								bookInfo.outStream.Write(array, 0, (int)(fs.Length));
							}

							System.IO.File.Delete(bookInfo.fileName);
						}
						catch
						{
							err = ErrorNo.ERROR_FILE_CLOSE;
						}
					}
				}
			}

			// The file named by embedName is deleted whether or not the book was saved.
			if (!String.IsNullOrEmpty(bookInfo.embedName))
			{
				System.IO.File.Delete(bookInfo.embedName);
			}

			// With err still 0, this clears any earlier error, so a clean close reports no error.
			SetError(err);
			TermBookInfo(bookInfo);
			Initialize(false);
		}
		#endregion

		#region SetCustom (カスタムプロパティにセットされているCell情報に、ブックデータの値を書き込む)
		/// <summary>
		/// Writes each cell-linked custom property's current cell value into that property. A
		/// target such as Data!B3 splits into sheet Data and cell B3, and sheets are searched by
		/// name. A target without a sheet name is first looked up as a defined name, whose area
		/// fixes the starting sheet and cell. Returns false only when the previously selected sheet
		/// cannot be selected again.
		/// </summary>
		bool SetCustom(XlsxBookInfo bookInfo)
		{
			if (bookInfo.xlsxBookData.xlsxCustom != null)
			{
				XlsxSheetData sheetData = null;
				int saveSheetNo = bookInfo.sheetNo;
				int custCnt = bookInfo.xlsxBookData.xlsxCustom.GetCount();
				for (int i = 0; i < custCnt; i++)
				{
					CT_property prop = bookInfo.xlsxBookData.xlsxCustom.GetProperty(i);
					if (prop != null && XlsxBaseAttr.IsValid(prop.linkTarget))
					{
						// Cell 指定されているかの判定
						string cellName = prop.linkTarget.value;
						string strSheetName = "";
						int sheetNo = -1;
						Rectangle rct = new Rectangle(-1, -1, -1, -1);
						int ps = cellName.IndexOf("!");
						// A '!' at position 0 is not treated as a separator, so such a target goes
						// to the defined-name lookup.
						if (ps > 0)
						{
							strSheetName = cellName.Substring(0, ps);
							ps++;
							cellName = cellName.Substring(ps, cellName.Length - ps);
						}
						else
						{
							sheetNo = this.NameSheetNo(cellName, bookInfo, ref rct);
						}

						// シート名に該当するSheetを探す
						int totalShCnt = bookInfo.xlsxBookData.GetSheetCount();
						int no = 0;
						// A resolved defined name starts the search at its own sheet; otherwise
						// every sheet is tried from 0.
						if (sheetNo >= 0)
						{
							no = sheetNo;
						}
						for (; no < totalShCnt; no++)
						{
							try
							{
								// シートの切り替え
								sheetData = bookInfo.xlsxBookData.SelectSheet(no);
								if (sheetData == null)
								{
									continue;
								}
								bookInfo.sheetNo = no;
								bookInfo.xlsxSheetData = sheetData;

								if (strSheetName != "")
								{
									string strXlsxSheetName = bookInfo.xlsxSheetData.GetSheetName();
									if (strSheetName != strXlsxSheetName)
									{
										continue;	// シートが違えば次のシートへ
									}
									// On the matching sheet, the rectangle is reset so the cell
									// text after '!' is parsed below.
									rct.X = -1;
									rct.Y = -1;
									rct.Width = -1;
									rct.Height = -1;
								}

								// A rectangle still at -1 means a plain cell reference, which
								// CellToPosition parses. cellMode is switched to Cell as a side
								// effect.
								if (rct.X == -1 && rct.Y == -1)
								{
									this.cellMode = CellMode.Cell;
									string sheetName = null, rangeName = null;
									rct = CellToPosition(bookInfo.xlsxBookData, cellName, ref sheetName, ref rangeName);
								}


								// セルを取得
								CT_c cell = bookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(rct.X, rct.Y);
								// Sheets lacking the cell are skipped, so the first sheet that has
								// it supplies the value.
								if (cell == null)
								{
									continue;
								}
								object value = null;
								XlsxCellValue xlsxCellValue = new XlsxCellValue();
								cell.GetCellValue(ref xlsxCellValue);
								// A value type not listed leaves value null. The exception from
								// value.ToString below is then caught, and the search moves on to
								// the next sheet.
								switch (xlsxCellValue.valueType)
								{
									case XlsxCellValueType.Int64:
										value = xlsxCellValue.i64Val;
										break;
									case XlsxCellValueType.Long:
										value = xlsxCellValue.lVal;
										break;
									case XlsxCellValueType.Double:
									case XlsxCellValueType.Error:
										value = xlsxCellValue.dblVal;
										break;
									case XlsxCellValueType.String:
										value = xlsxCellValue.s;
										break;
									case XlsxCellValueType.FormulaS:
										value = xlsxCellValue.strVal;
										break;
								}

								// 値設定
								string strValue = value.ToString();
								Type type = value.GetType();
								// Int32, Int64 and Double values, including error cells read
								// through dblVal, are stored with type vt:r8. Strings are stored
								// with no type given.
								switch (Type.GetTypeCode(type))
								{
									case TypeCode.Int32:
									case TypeCode.Int64:
									case TypeCode.Double:
										prop.SetData(strValue, "vt:r8");
										break;
									default:
										prop.SetData(strValue, null);
										break;
								}

								// 値を設定したら次のプロパティへ
								break;
							}
							catch
							{
								continue;
							}
						}

					}
				}

				// シートを旧番地へ戻す
				sheetData = bookInfo.xlsxBookData.SelectSheet(saveSheetNo);
				if (sheetData == null)
				{
					return false;
				}

				bookInfo.sheetNo = saveSheetNo;
				bookInfo.xlsxSheetData = sheetData;
			}

			return true;
		}
		#endregion

		#region NameSheetNo (名前定義でシート番号を取得)
		/// <summary>
		/// Uses the current book and discards the area rectangle.
		/// </summary>
		int NameSheetNo(string cellName)
		{
			Rectangle rc = new Rectangle(-1, -1, -1, -1);
			return (NameSheetNo(cellName, this.xlsxBookInfo, ref rc));
		}

		/// <summary>
		/// Looks the name up at workbook scope, parses its formula and takes the first area. rc
		/// receives the column, row and counts, and the return is the sheet number from
		/// GetAreaAddress minus one, so 2 gives 1. A missing name or an empty area returns -1 and
		/// leaves rc untouched.
		/// </summary>
		int NameSheetNo(string cellName, XlsxBookInfo bookInfo, ref Rectangle rc)
		{
			if (!IsValid())
				return (-1);

			if (bookInfo.xlsxSheetData == null)
				return (-1);

			DefinedNameKey defKey = new DefinedNameKey();
			defKey.name = cellName;
			defKey.createMode = false;
			defKey.localSheetId = -1;
			int no = bookInfo.xlsxBookData.SearchDefinedNameNo(defKey);
			if (no >= 0)
			{
				CT_definedName definedName = bookInfo.xlsxBookData.GetDefinedName(no);
				if (definedName != null)
				{
					int sheetNo = 1;
					int colNo = -1, rowNo = -1, colCnt = -1, rowCnt = -1;
					FormulaCtrl formulaCtrl = new FormulaCtrl();
					formulaCtrl.AnalysString(definedName.nodeValue, null, bookInfo.xlsxBookData);
					int areaCnt = 0;
					int index = 0;
					bool rt = formulaCtrl.GetAreaAddress(index, ref areaCnt, ref sheetNo, ref colNo, ref rowNo, ref colCnt, ref rowCnt);
					if (rt && areaCnt > 0)
					{
						rc.X = colNo;
						rc.Y = rowNo;
						rc.Width = colCnt;
						rc.Height = rowCnt;
						return sheetNo - 1;
					}

				}
			}
			return (-1);

		}
		#endregion

		#region SetDefaultWidth (デフォルトの幅を設定)
		void SetDefaultWidth()
		{
			if (this.xlsxBookInfo == null)
				return;
			SetDefaultWidth(this.xlsxBookInfo);
		}

		/// <summary>
		/// Converts the default font size from points to pixels at 96 per inch and halves it for
		/// the character width. The column width is 2048 plus 2048 divided by that width. For 11
		/// points: 11*96/72 = 14.67 rounds to 15, 15/2 rounds to 8, and the width is 2048 + 256 =
		/// 2304. Both values are cached in bookInfo and in this instance.
		/// </summary>
		void SetDefaultWidth(XlsxBookInfo bookInfo)
		{
			int iDefaultFontHeight = 0;

			iDefaultFontHeight = (int)(bookInfo.defaultFontPoint * 96.0 / 72.0 + 0.5);
			int iWidth = (int)(iDefaultFontHeight / 2.0 + 0.5);
			bookInfo.defaultColWidth = 2048 + 2048 / iWidth;
			bookInfo.defaultCharWidth = iWidth;
			this.defaultColWidth = bookInfo.defaultColWidth;
			this.defaultCharWidth = bookInfo.defaultCharWidth;
		}
		#endregion
		/// <summary>
		/// A width of 0 is recomputed from the current book. With no book open, the last computed
		/// value is used, and before any book the 15-pixel result, 2304, is returned.
		/// </summary>
		int GetDefaultColWidth()
		{
			if (this.xlsxBookInfo != null && this.xlsxBookInfo.xlsxBookData != null && this.xlsxBookInfo.xlsxSheetData != null)
			{
				if (this.xlsxBookInfo.defaultColWidth == 0)
				{
					SetDefaultWidth();
				}
				if (this.xlsxBookInfo.defaultColWidth > 0)
				{
					return (this.xlsxBookInfo.defaultColWidth);
				}
			}
			if (this.defaultColWidth > 0)
				return this.defaultColWidth;
			int iDefaultFontHeight = 15;
			int iWidth = (int)(iDefaultFontHeight / 2.0 + 0.5);
			return (2048 + 2048 / iWidth);
		}
		/// <summary>
		/// Uses the same fallback order as GetDefaultColWidth; the final default is 8, half of a
		/// 15-pixel font rounded.
		/// </summary>
		int GetDefCharWidth()
		{
			if (this.xlsxBookInfo != null && this.xlsxBookInfo.xlsxBookData != null && this.xlsxBookInfo.xlsxSheetData != null)
			{
				if (this.xlsxBookInfo.defaultCharWidth == 0)
				{
					SetDefaultWidth();
				}
				if (this.xlsxBookInfo.defaultCharWidth > 0)
				{
					return (this.xlsxBookInfo.defaultCharWidth);
				}
			}
			if (this.defaultCharWidth > 0)
				return this.defaultCharWidth;
			int iDefaultFontHeight = 15;
			int iWidth = (int)(iDefaultFontHeight / 2.0 + 0.5);
			return (iWidth);
		}

		#region SetHeaderFooter (ヘッダーフッターを設定する)
		/// <summary>
		/// A null part keeps that section of the existing header or footer, while an empty string
		/// drops it. For example, left "Page" with center and right null over an existing
		/// "&amp;CTitle" produces "&amp;LPage&amp;CTitle". Each section gets its &amp;L, &amp;C or
		/// &amp;R code unless it already contains one.
		/// </summary>
		void SetHeaderFooter(string left, string center, string right, bool footerMode, HeaderFooterType hfType)
		{
			if (!this.IsValid())
				return;

			if (this.xlsxBookInfo.xlsxSheetData == null)
			{	// ワークシートが割り当てられていない時
				SetError(ErrorNo.ERROR_PARAMETER_SHEET);
				return;
			}

			string sourceLeft = (left == null) ? "" : left;
			string sourceCenter = (center == null) ? "" : center;
			string sourceRight = (right == null) ? "" : right;

			StringBuilder text = new StringBuilder();

			if (left == null || center == null || right == null)
			{	// n引数のどれかがnullになっている時
				string srcLeft = "", srcCenter = "", srcRight = "";
				string headerText = "";
				if (!footerMode)
				{	// ヘッダー
					headerText = this.xlsxBookInfo.xlsxSheetData.GetHeaderString((int)(HeaderFooterType.ALL));
				}
				else
				{	// フッター
					headerText = this.xlsxBookInfo.xlsxSheetData.GetFooterString((int)(HeaderFooterType.ALL));
				}

				this.SplitHeaderFooter((headerText != null) ? headerText : "", ref srcLeft, ref srcCenter, ref srcRight);

				if (left == null) sourceLeft = srcLeft;
				if (center == null) sourceCenter = srcCenter;
				if (right == null) sourceRight = srcRight;
			}

			// 設定文字列の作成
			if (sourceLeft.Length != 0)
			{
				if (!sourceLeft.Contains(@"&L"))
				{
					text.Append(@"&L");
				}
				text.Append(sourceLeft);
			}
			if (sourceCenter.Length != 0)
			{
				if (!sourceCenter.Contains(@"&C"))
				{
					text.Append(@"&C");
				}
				text.Append(sourceCenter);
			}
			if (sourceRight.Length != 0)
			{
				if (!sourceRight.Contains(@"&R"))
				{
					text.Append(@"&R");
				}
				text.Append(sourceRight);
			}

			// When every section is empty, nothing is written and the error number is left
			// unchanged.
			if (text.Length == 0)
			{	// 何も文字列がない時は終了
				return;
			}


			ErrorNo err = 0;

			// ヘッダー／フッターを設定する
			if (!this.xlsxBookInfo.xlsxSheetData.SetHeaderFooter(text.ToString(), footerMode, (int)hfType))
			{	// エラー
				err = ErrorNo.ERROR_WRITE_MEMORY;
			}

			// A successful write clears the error number.
			SetError(err);
		}
		#endregion
		//------------------------------------------------------------
		// ヘッダー フッターを左、中央、右に分割する
		// 引数
		//		left, center, right: 文字列を左、中央、右に分割したもの
		//	戻り値
		//		なし
		void SplitHeaderFooter(string sourceString, ref string left, ref string center, ref string right)
		{
			// Finds the first &L, &C and &R separately and copies the text after each up to the
			// next &L, &C, &R or the end, so "&LA&CB" gives left A and center B. Other & sequences
			// stay inside a section. An output whose code is absent keeps the caller's value, and
			// text with no section code goes wholly to center.
			int i = 0;
			string sText;
			bool blMatchTag = false;


			int index = sourceString.IndexOf("&L");
			if (index >= 0)
			{
				blMatchTag = true;
				sText = sourceString.Substring(index);

				char[] cText = new char[sText.Length];

				// The loop starts at 2 to skip the two-character code, so i - 2 is the count of
				// characters copied when it stops.
				for (i = 2; i < sText.Length; i++)
				{
					if (sText[i] == '&' && i + 1 < sText.Length && (sText[i + 1] == 'L' || sText[i + 1] == 'C' || sText[i + 1] == 'R'))
					{
						break;
					}
					else
					{
						cText[i - 2] = sText[i];
					}
				}
				left = new string(cText, 0, i - 2);
			}

			index = sourceString.IndexOf("&C");
			if (index >= 0)
			{
				blMatchTag = true;
				sText = sourceString.Substring(index);

				char[] cText = new char[sText.Length];
				for (i = 2; i < sText.Length; i++)
				{
					if (sText[i] == '&' && i + 1 < sText.Length && (sText[i + 1] == 'L' || sText[i + 1] == 'C' || sText[i + 1] == 'R'))
					{
						break;
					}
					else
					{
						cText[i - 2] = sText[i];
					}
				}
				center = new string(cText, 0, i - 2);
			}


			index = sourceString.IndexOf("&R");
			if (index >= 0)
			{
				blMatchTag = true;
				sText = sourceString.Substring(index);

				char[] cText = new char[sText.Length];
				for (i = 2; i < sText.Length; i++)
				{
					if (sText[i] == '&' && i + 1 < sText.Length && (sText[i + 1] == 'L' || sText[i + 1] == 'C' || sText[i + 1] == 'R'))
					{
						break;
					}
					else
					{
						cText[i - 2] = sText[i];
					}
				}
				right = new string(cText, 0, i - 2);
			}

			if (!blMatchTag && sourceString.Length != 0)
			{
				center = sourceString;
			}
		}

		// paperName : 個別に設定をする場合
		// printerName : プリンタ名。デフォルトなら null
		/// <summary>
		/// プリンタの設定を取得し、用紙の設定を加えてprinterSettingsBinに設定する
		/// </summary>
		/// <param name="height">高さ</param>
		/// <param name="width">横</param>
		/// <param name="paperName">用紙の名前</param>
		/// <param name="printerName">プリンター名</param>
		/// <param name="printerSettingsBin">プリンタ設定のバイナリデータ</param>
		/// <returns>用紙サイズ番号</returns>
		int SetPaperSize(short height, short width, String paperName, String printerName, ref XlsxPrinterSettingsBin printerSettingsBin)
		{
			// Returns the paper number found for paperName on the chosen printer, or -1 when no
			// name is given or none matches. That value is written into the settings block either
			// way.
			int paperSize = -1; // 用紙サイズ番号
			PrintDocument pd = new PrintDocument();

			if (!String.IsNullOrEmpty(printerName))
			{
				pd.PrinterSettings.PrinterName = printerName;
			}

			//システム情報を取得
			IntPtr hdmode = pd.PrinterSettings.GetHdevmode();
			IntPtr ptr = GlobalLock(hdmode);
			//DEVMODE構造体にマーシャリング
			DEVMODE datas = (DEVMODE)Marshal.PtrToStructure(ptr, typeof(DEVMODE));


			if (!String.IsNullOrEmpty(paperName))
			{
				paperSize = this.GetPaperNumber(paperName, pd.PrinterSettings.PrinterName);
			}

			// The copied block covers the fixed part plus the driver's private bytes. A total of 0
			// returns before printerSettingsBin is touched.
			int allsize = datas.dmSize + datas.dmDriverExtra;
			if (allsize == 0)
			{
				GlobalUnlock(hdmode);
				GlobalFree(hdmode);
				return paperSize;
			}
			printerSettingsBin.data = new Byte[allsize];
			printerSettingsBin.size = (UInt32)allsize;
			Marshal.Copy(ptr, printerSettingsBin.data, 0, allsize);

			Byte[] wk = new Byte[4];

			Array.Copy(printerSettingsBin.data, 0x48, wk, 0, 4);
			// The 32-bit word at 0x48 has its low four bits cleared and then all set again. Bit
			// 0x00010000 is added when a paper name is given.
			UInt32 fields = BitConverter.ToUInt32(wk, 0) & ~((UInt32)0xF);

			if (!String.IsNullOrEmpty(paperName))
			{
				fields |= 0x00010000;
			}
			Array.Copy(BitConverter.GetBytes(fields | (0x1u | 0x2u | 0x4u | 0x8u)), 0, printerSettingsBin.data, 0x48, 4);

			// Height at least equal to width writes 1, otherwise 2; for example, 2970 by 2100
			// writes 1.
			short orientation = ((height >= width) ? (short)1 : (short)2);
			Array.Copy(BitConverter.GetBytes(orientation), 0, printerSettingsBin.data, 0x000004c, 2);
			// Paper number, height and width take two bytes each, so the int paper number keeps
			// only its low 16 bits.
			Array.Copy(BitConverter.GetBytes(paperSize), 0, printerSettingsBin.data, 0x000004e, 2);
			Array.Copy(BitConverter.GetBytes(height), 0, printerSettingsBin.data, 0x0000050, 2);
			Array.Copy(BitConverter.GetBytes(width), 0, printerSettingsBin.data, 0x0000052, 2);
			if (!String.IsNullOrEmpty(paperName))
			{
				// paperName is padded with NUL characters to 64 chars and the first 0x40 bytes of
				// its UTF-16 form go to offset 0x66. A name longer than 64 characters makes CopyTo throw.
				Char[] cFormName = new Char[0x40];
				paperName.CopyTo(0, cFormName, 0, paperName.Length);
				String strFormName = new String(cFormName);
				Array.Copy(Encoding.Unicode.GetBytes(strFormName), 0, printerSettingsBin.data, 0x066, 0x40);

			}

			//SetPaperSize系関数を使用する前に、GlobalUnlockとGlobalFreeをする必要あり
			//システムが不正な状態になりアプリケーション終了後もスプールが溜まったままになる（spool.exeのメモリが増える）
			GlobalUnlock(hdmode);
			GlobalFree(hdmode);

			return paperSize;
		}


		/// <summary>
		/// A first call with no buffer returns the number of paper names. Names are read from
		/// 64-byte ANSI slots, and the first whose leading characters equal paperName, compared
		/// case-sensitively over its length, gives the position. A second call with capability 2
		/// fills count 16-bit numbers, and the one at that position is returned; -1 means no names
		/// or no match.
		/// </summary>
		unsafe int GetPaperNumber(String paperName, String printerName)
		{
			int paperSize = -1;
			int count = DeviceCapabilities(printerName, "", DC_PAPERNAMES, IntPtr.Zero, IntPtr.Zero);//用紙名を取得するための用意をする
			if (count <= 0)
			{
				return paperSize;
			}
			IntPtr namebuffer = Marshal.AllocHGlobal(count * 64);//用紙名を取得するメモリ領域を確保
			DeviceCapabilities(printerName, "", DC_PAPERNAMES, namebuffer, IntPtr.Zero);//用紙名を取得
			long namePtr = (long)namebuffer;
			int i;
			for (i = 0; i < count; i++)
			{
				String name = Marshal.PtrToStringAnsi(new IntPtr(namePtr + i * 64));
				if (String.Compare(name, 0, paperName, 0, paperName.Length, false) == 0)
				{	// 探している用紙名と一致した時
					break;
				}
			}
			Marshal.FreeHGlobal(namebuffer);//確保したメモリ領域を解放
			// i equals count only when the loop ended without a match.
			if (i == count)
			{
				return paperSize;
			}

			IntPtr numbuffer = Marshal.AllocHGlobal(count * 2);//用紙番号を取得するメモリ領域を確保
			DeviceCapabilities(printerName, "", 2, numbuffer, IntPtr.Zero);//用紙番号を取得
			namePtr = (long)numbuffer;
			paperSize = Marshal.ReadInt16(new IntPtr(namePtr + i * 2));
			Marshal.FreeHGlobal(numbuffer);//確保したメモリ領域を解放
			return paperSize;
		}
	}
}
