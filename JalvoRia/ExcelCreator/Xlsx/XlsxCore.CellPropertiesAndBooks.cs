/*
 * Provides the cell value and style properties and the book create, read and open methods of
 * XlsxCore. Every cell property works on the current book in xlsxBookInfo and on the position text
 * in cellString. Value getters resolve that text with CellToPosition, fetch one cell through
 * SelectCell and convert its XlsxCellValue. Value setters wrap the value in an XlsxCellValue and
 * write it over a rectangle of cells or over each definition of a named variable, while style
 * setters pass a CellStyles kind with a string, double or int argument to SetCellStyles. Failures
 * go through SetError, and the create and open methods decide which XlsxBookInfo becomes current.
 */
using System;
using System.IO;

using System.Drawing;

using JalvoRia.Xlsx;


namespace JalvoRia.ExcelCreator.Xlsx
{
	/// <summary>
	/// Excelデータを書き込むエンジン
	/// </summary>
	public partial class XlsxCore : IDisposable
	{
		#region プロパティ

		/// <summary>
		/// セルの文字列値を倍精度浮動小数点型(double 型)に変換して設定または取得する
		/// </summary>
		/// <value>文字列値</value>
		public double Double
		{
			// Reads only the cell at X, Y of the resolved position and converts it to double.
			// Width, Height and any variable name from CellToPosition are ignored here, and an
			// unlisted value type returns 0 without setting an error.
			get
			{
				double value = 0;

				if (IsValid() == false) { return value; }

				// Without a selected sheet there is no cell to read, so NotSheetId is set and 0 is
				// returned.
				if (xlsxBookInfo.xlsxSheetData == null)
				{
					SetError(ErrorNo.NotSheetId);
					return value;
				}

				string xlsxPosition = cellString;

				string systemName = null;
				string varName = null;
				Rectangle xlsxRect = CellToPosition(xlsxBookInfo.xlsxBookData, xlsxPosition, ref systemName, ref varName);

				CT_c srcCell;

				srcCell = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(xlsxRect.X, xlsxRect.Y);
				// A cell that was never written is not an error: the getter returns 0 and leaves
				// the error state as it was.
				if (srcCell == null)
				{
					return value;
				}

				XlsxCellValue srcCellValue = new XlsxCellValue();
				srcCell.GetCellValue(ref srcCellValue);

				try
				{
					switch (srcCellValue.valueType)
					{
						// Int64 is converted explicitly, Long is widened implicitly, and Error
						// cells are read through dblVal exactly like Double cells.
						case XlsxCellValueType.Int64:
							value = Convert.ToDouble(srcCellValue.i64Val);
							break;

						case XlsxCellValueType.Long:
							value = srcCellValue.lVal;
							break;

						case XlsxCellValueType.Error:
						case XlsxCellValueType.Double:
							value = srcCellValue.dblVal;
							break;

						case XlsxCellValueType.String:
							value = Convert.ToDouble(srcCellValue.s);
							break;

						case XlsxCellValueType.FormulaS:
							// For a FormulaS value the text held in strVal is parsed by the same
							// rules as a String cell.
							value = Convert.ToDouble(srcCellValue.strVal);
							break;

						default:
							return value;
					}
				}
				catch
				{
					// 入力に失敗した場合、0 を設定する
					this.SetError(ErrorNo.InputFailure);
				}

				return value;

			}

			// Writes value as a Double cell to every cell the position covers, or to each cell or
			// text box of a named variable. The body repeats while CellToPosition leaves a
			// non-empty sheetName and no error has been recorded.
			set
			{
				if (IsValid() == false) { return; }

				if (xlsxBookInfo.xlsxSheetData == null)
				{
					SetError(ErrorNo.NotSheetId);
					return;
				}

				// NaN and infinities are rejected before any write, so no cell in the range is
				// changed and InputFailure is set.
				if ((double.IsNaN(value) == true) || (double.IsInfinity(value) == true))
				{
					SetError(ErrorNo.InputFailure);
					return;
				}

				string xlsxPosition = cellString;

				string sheetName = null;
				string varName = null;
				ErrorNo nErr = ErrorNo.NoError;
				bool ret = false;

				// A single XlsxCellValue is built once and reused for every target cell and every
				// pass of the loop.
				XlsxCellValue newCellValue = new XlsxCellValue();

				newCellValue.valueType = XlsxCellValueType.Double;
				newCellValue.dblVal = (double)value;

				do
				{
					Rectangle xlsxRect = CellToPosition(xlsxBookInfo.xlsxBookData, xlsxPosition, ref sheetName, ref varName);

					if (!string.IsNullOrEmpty(varName))
					{
						// 変数名で指定されている場合
						if (streamMode == StreamMode.StreamOut)
						{
							// 変数名を使用した出力は、StreamFlushのモードでは禁止される
							SetError(ErrorNo.UsingVariable);
							return;
						}

						int startIdx = -1;
						int count = -1;
						// GetVarIndexPosition yields the first definition index and the number of
						// definitions for the name. Each definition is written at its own sx, sy
						// offset added to the resolved X and Y; a count of 0 writes nothing and
						// still counts as success.
						ret = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(varName, ref startIdx, ref count);
						if (ret == true)
						{
							for (int i = 0; i < count; i++)
							{
								XlsxVarNameDef varNameDef = xlsxBookInfo.xlsxSheetData.GetVarNameDef(startIdx + i);
								// A definition that belongs to a text box receives
								// value.ToString() as text instead of a numeric cell, so 1.5
								// becomes the string "1.5" formatted under the current culture.
								if ((varNameDef.txtBoxId != 0) && (varNameDef.txBody != null))
								{
									// スプレッドシート・テキストボックスは、名前付きセルで含まれる
									ret = varNameDef.txBody.ChangeString(value.ToString());
								}
								else
								{
									ret = xlsxBookInfo.xlsxSheetData.WriteValue(varNameDef.sx + xlsxRect.X, varNameDef.sy + xlsxRect.Y, newCellValue);
								}
								// The first failed write stops the loop, and its false result
								// becomes VariableInvalid below; an unknown name reaches the same
								// error through GetVarIndexPosition returning false.
								if (ret == false) { break; }
							}
						}
						if (ret == false)
						{
							nErr = ErrorNo.VariableInvalid;
						}
					}
					else
					{
						// 変数名以外で指定されている場合
						if ((xlsxRect.X == -1) && (xlsxRect.Y == -1))
						{
							// Both coordinates at -1 means the position could not be resolved, so
							// BookPositionInvalid is set and the setter returns before touching
							// any cell.
							SetError(ErrorNo.BookPositionInvalid);
							return;
						}

						// Width and Height hold the last column and row, inclusive, with -1
						// meaning a single cell: X=2, Y=3, Width=4, Height=-1 writes (2,3), (3,3)
						// and (4,3).
						for (int j = xlsxRect.Y; j <= (xlsxRect.Height == -1 ? xlsxRect.Y : xlsxRect.Height); j++)
						{
							for (int i = xlsxRect.X; i <= (xlsxRect.Width == -1 ? xlsxRect.X : xlsxRect.Width); i++)
							{
								// The first failed write sets CellWriteFailure and breaks both
								// loops; cells already written before it keep their new value.
								if (xlsxBookInfo.xlsxSheetData.WriteValue(i, j, newCellValue) == false)
								{
									nErr = ErrorNo.CellWriteFailure;
									break;
								}
							}
							if (nErr != ErrorNo.NoError)
							{
								break;
							}
						}
					}

				} while ((string.IsNullOrEmpty(sheetName) == false) && (nErr == ErrorNo.NoError));

				// The final nErr is passed to SetError even when it is NoError.
				SetError(nErr);
			}
		}

		/// <summary>
		/// セルの文字列値を64bit整数型に変換して設定または取得する
		/// </summary>
		/// <value>文字列値</value>
		public Int64 Int64
		{
			// Same lookup as the Double getter, converting to Int64 instead; Int64 and Long values
			// are taken without conversion.
			get
			{
				Int64 value = 0;

				if (IsValid() == false) { return value; }

				if (xlsxBookInfo.xlsxSheetData == null)
				{
					SetError(ErrorNo.NotSheetId);
					return value;
				}

				string xlsxPosition = cellString;

				string systemName = null;
				string varName = null;
				Rectangle xlsxRect = CellToPosition(xlsxBookInfo.xlsxBookData, xlsxPosition, ref systemName, ref varName);

				CT_c srcCell;

				srcCell = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(xlsxRect.X, xlsxRect.Y);
				if (srcCell == null)
				{
					return value;
				}

				XlsxCellValue srcCellValue = new XlsxCellValue();
				srcCell.GetCellValue(ref srcCellValue);

				try
				{
					switch (srcCellValue.valueType)
					{
						case XlsxCellValueType.Int64:
							value = srcCellValue.i64Val;
							break;

						case XlsxCellValueType.Long:
							value = srcCellValue.lVal;
							break;

						case XlsxCellValueType.Error:
						case XlsxCellValueType.Double:
							// Convert.ToInt64 rounds a double to the nearest integer with ties to
							// even, so 2.5 gives 2 and 3.5 gives 4; a value outside the long range
							// throws OverflowException and ends as InputFailure with 0.
							value = Convert.ToInt64(srcCellValue.dblVal);
							break;

						case XlsxCellValueType.String:
							// The text must be an integer: "42" gives 42, but "1.5" throws
							// FormatException and becomes InputFailure with 0.
							value = Convert.ToInt64(srcCellValue.s);
							break;

						case XlsxCellValueType.FormulaS:
							value = Convert.ToInt64(srcCellValue.strVal);
							break;

						default:
							return value;
					}
				}
				catch
				{
					// 入力に失敗した場合、0 を設定する
					this.SetError(ErrorNo.InputFailure);
				}

				return value;
			}

			// Mirrors the Double setter with an Int64 cell value; there is no NaN or infinity
			// check because every long value is finite.
			set
			{
				if (IsValid() == false) { return; }

				if (xlsxBookInfo.xlsxSheetData == null)
				{
					SetError(ErrorNo.NotSheetId);
					return;
				}

				string xlsxPosition = cellString;

				string sheetName = null;
				string varName = null;
				ErrorNo nErr = ErrorNo.NoError;
				bool ret = false;

				XlsxCellValue newCellValue = new XlsxCellValue();

				newCellValue.valueType = XlsxCellValueType.Int64;
				newCellValue.i64Val = value;

				do
				{
					Rectangle xlsxRect = CellToPosition(xlsxBookInfo.xlsxBookData, xlsxPosition, ref sheetName, ref varName);

					if (!string.IsNullOrEmpty(varName))
					{
						// 変数名で指定されている場合
						if (streamMode == StreamMode.StreamOut)
						{
							// 変数名を使用した出力は、StreamFlushのモードでは禁止される
							SetError(ErrorNo.UsingVariable);
							return;
						}

						int startIdx = -1;
						int count = -1;
						ret = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(varName, ref startIdx, ref count);
						if (ret == true)
						{
							for (int i = 0; i < count; i++)
							{
								XlsxVarNameDef varNameDef = xlsxBookInfo.xlsxSheetData.GetVarNameDef(startIdx + i);
								// Text boxes get the number's decimal text, so 42 is written as
								// "42".
								if ((varNameDef.txtBoxId != 0) && (varNameDef.txBody != null))
								{
									// スプレッドシート・テキストボックスは、名前付きセルで含まれる
									ret = varNameDef.txBody.ChangeString(value.ToString());
								}
								else
								{
									ret = xlsxBookInfo.xlsxSheetData.WriteValue(varNameDef.sx + xlsxRect.X, varNameDef.sy + xlsxRect.Y, newCellValue);
								}
								if (ret == false) { break; }
							}
						}
						if (ret == false)
						{
							// Any false result, from an unknown name or from a failed write,
							// becomes VariableInvalid.
							nErr = ErrorNo.VariableInvalid;
						}
					}
					else
					{
						// 変数名以外で指定されている場合
						if ((xlsxRect.X == -1) && (xlsxRect.Y == -1))
						{
							SetError(ErrorNo.BookPositionInvalid);
							return;
						}

						// Same inclusive range walk as the Double setter, with -1 in Width or
						// Height meaning one column or one row.
						for (int j = xlsxRect.Y; j <= (xlsxRect.Height == -1 ? xlsxRect.Y : xlsxRect.Height); j++)
						{
							for (int i = xlsxRect.X; i <= (xlsxRect.Width == -1 ? xlsxRect.X : xlsxRect.Width); i++)
							{
								if (xlsxBookInfo.xlsxSheetData.WriteValue(i, j, newCellValue) == false)
								{
									nErr = ErrorNo.CellWriteFailure;
									break;
								}
							}
							if (nErr != ErrorNo.NoError)
							{
								break;
							}
						}
					}

				} while ((string.IsNullOrEmpty(sheetName) == false) && (nErr == ErrorNo.NoError));

				SetError(nErr);
			}
		}

		/// <summary>
		/// セルの値を object 型で設定または取得する
		/// </summary>
		/// <value>セルの値</value>
		public Object Value
		{
			// Returns the stored value boxed without conversion: i64Val for Int64, lVal for Long,
			// dblVal for Double and Error, the text for String and FormulaS, and null for an empty
			// cell or any other type.
			get
			{
				Object value = null;

				if (IsValid() == false) { return value; }

				if (xlsxBookInfo.xlsxSheetData == null)
				{
					SetError(ErrorNo.NotSheetId);
					return value;
				}

				string xlsxPosition = cellString;

				string systemName = null;
				string varName = null;
				Rectangle xlsxRect = CellToPosition(xlsxBookInfo.xlsxBookData, xlsxPosition, ref systemName, ref varName);

				CT_c srcCell;

				srcCell = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(xlsxRect.X, xlsxRect.Y);
				if (srcCell == null)
				{
					return value;
				}

				XlsxCellValue srcCellValue = new XlsxCellValue();
				srcCell.GetCellValue(ref srcCellValue);

				try
				{
					switch (srcCellValue.valueType)
					{
						case XlsxCellValueType.Int64:
							value = srcCellValue.i64Val;
							break;

						case XlsxCellValueType.Long:
							value = srcCellValue.lVal;
							break;

						case XlsxCellValueType.Error:
						case XlsxCellValueType.Double:
							value = srcCellValue.dblVal;
							break;

						case XlsxCellValueType.String:
							value = srcCellValue.s;
							break;

						case XlsxCellValueType.FormulaS:
							value = srcCellValue.strVal;
							break;

						default:
							return value;
					}
				}
				catch
				{
					// 入力に失敗した場合、0 を設定する
					this.SetError(ErrorNo.InputFailure);
				}

				return value;
			}

			// Dispatches on the runtime TypeCode to the typed setters, so writing, ranges and
			// variable handling follow Long, Double, Int64, Func or Str. A null value returns
			// without setting any error.
			set
			{
				if (IsValid() == false) { return; }

				if (value == null) { return; }

				double dVal = 0;
				string strVal = null;

                TypeCode valueTypeCode = Type.GetTypeCode(value.GetType());

				try
				{
					switch (valueTypeCode)
					{
						// Bytes and signed bytes always fit an int and are written through Long.
						case TypeCode.SByte:
						case TypeCode.Byte:
							this.Long = (int)Convert.ToInt32(value);
							break;

						// The NaN and infinity check is repeated here so a bad value returns
						// before the Double setter is called.
						case TypeCode.Double:
							dVal = Convert.ToDouble(value);
							if ((double.IsNaN(dVal) == true) || (double.IsInfinity(dVal) == true))
							{
								SetError(ErrorNo.InputFailure);
								return;
							}
							this.Double = dVal;
							break;

						case TypeCode.Single:
							// A float converts to double exactly, so a float NaN or infinity is
							// caught by the same check.
							dVal = Convert.ToDouble(value);
							if ((double.IsNaN(dVal) == true) || (double.IsInfinity(dVal) == true))
							{
								SetError(ErrorNo.InputFailure);
								return;
							}
							this.Double = dVal;
							break;

						case TypeCode.DateTime:
							// Dates become their OLE Automation day number through ToOADate, so
							// the cell holds a plain double and needs a date format to show as a
							// date.
							DateTime Date = Convert.ToDateTime(value);
							dVal = Date.ToOADate();
							if ((double.IsNaN(dVal) == true) || (double.IsInfinity(dVal) == true))
							{
								SetError(ErrorNo.InputFailure);
								return;
							}
							this.Double = dVal;
							break;

						case TypeCode.Decimal:
							// Any decimal lies inside the double range, so this check cannot fail;
							// digits beyond a double's precision are lost.
							dVal = Convert.ToDouble(value);
							if ((double.IsNaN(dVal) == true) || (double.IsInfinity(dVal) == true))
							{
								SetError(ErrorNo.InputFailure);
								return;
							}
							this.Double = dVal;
							break;

						case TypeCode.Int16:
						case TypeCode.UInt16:
							this.Long = Convert.ToInt32(value);
							break;

						// Convert.ToInt32 on a UInt32 above 2147483647 throws OverflowException,
						// which the catch reports as InputFailure, so such a value is not written
						// at all.
						case TypeCode.Int32:
						case TypeCode.UInt32:
							this.Long = Convert.ToInt32(value);
							break;

						case TypeCode.Int64:
						// Likewise a UInt64 above long.MaxValue overflows and ends as
						// InputFailure.
						case TypeCode.UInt64:
                            this.Int64 = Convert.ToInt64(value);
							break;

						default:
							// 文字列形式、最初が '=' で始まる場合、数式と判定する
							strVal = value.ToString();
							// A text needs at least two characters to be treated as a formula:
							// "=A1+1" goes to Func, while "=" alone is written as text through
							// Str.
							if ((strVal.Length > 1) && (strVal[0] == '='))
							{
								this.Func = strVal;
							}
							else
							{
								this.Str = strVal;
							}
							break;
					}
				}
				catch
				{
					// 入力に失敗した場合、0 を設定する
					this.SetError(ErrorNo.InputFailure);
				}
			}
		}

		/// <summary>
		/// 数式を文字列型で設定または取得する
		/// </summary>
		public string Func
		{
			// A formula without its answer: Func2 writes it with no cached value.
			set { Func2(value, null); }
		}

		/// <summary>
		/// セルの書式を string 型で設定または取得する
		/// </summary>
		/// <value>書式</value>
		public string Format
		{
			set
			{
				// Empty or null text is ignored without an error; text longer than _MAX_FORMAT
				// characters sets InvalidParameter.
				if (IsValid() == false) { return; }

				if (string.IsNullOrEmpty(value)) { return; }

				if (value.Length > _MAX_FORMAT)
				{
					SetError(ErrorNo.InvalidParameter);
					return;
				}

				// 無効とする文字を削除する
				value = value.Replace("G/標準", "");
				// The general-format token is removed in both its upper and lower case forms, and
				// the Japanese colour words below become English names: "[赤]#,##0" becomes
				// "[Red]#,##0" and "[色10]" becomes "[Color10]".
				value = value.Replace("g/標準", "");

				value = value.Replace("赤", "Red");
				value = value.Replace("色", "Color");
				value = value.Replace("青", "Blue");
				value = value.Replace("緑", "Green");
				value = value.Replace("黄", "Yellow");
				value = value.Replace("白", "White");
				value = value.Replace("黒", "Black");
				value = value.Replace("水", "Cyan");
				value = value.Replace("紫", "Magenta");

				// The format travels in the string argument; the double and int arguments are 0
				// because a format needs neither.
				SetCellStyles(CellStyles.Format, value, 0, 0);
        
			}
		}

		/// <summary>
		/// セルのフォント名を string 型で設定または取得する
		/// </summary>
		/// <value>フォント名</value>
		public string FontName
		{
			set
			{
				if (IsValid() == false) { return; }

				if (string.IsNullOrEmpty(value)) { return; }

				// Names longer than 32 characters are rejected; an empty or null name is ignored
				// without an error.
				if (value.Length > 32)
				{
					SetError(ErrorNo.InvalidParameter);
					return;
				}

				SetCellStyles(CellStyles.FontName, value, 0, 0);
			}
		}

		/// <summary>
		/// セルのフォントサイズをdouble型で設定または取得する
		/// </summary>
		/// <value>ポイント数</value>
		public double FontPoint
		{
			set
			{
				if (IsValid() == false) { return; }

				// Sizes from 1 to 409 points inclusive are accepted; 0.5 or 410 sets
				// InvalidParameter and changes nothing.
				if ((value < 1) || (value > 409))
				{
					SetError(ErrorNo.InvalidParameter);
					return;
				}

				SetCellStyles(CellStyles.FontPoint, "", value, 0);
			}
		}

		/// <summary>
		/// セルのフォント色を標準色で設定する
		/// </summary>
		/// <value>設定する色</value>
		public Color FontColor
		{
			set
			{
				if (IsValid() == false) { return; }

				// ToArgb packs alpha into the top byte, and masking with 0x00ffffff keeps only the
				// RGB part, so Color.Red (0xFFFF0000) is passed as 0xFF0000.
				SetCellStyles(CellStyles.FontColor, "", 0, value.ToArgb() & 0x00ffffff);
			}
		}

		/// <summary>
		/// セルのフォント色をExcel色で設定する
		/// </summary>
		/// <value>設定する色</value>
		public xlColor FontColor2
		{
			set
			{
				if (IsValid() == false) { return; }

				// The xlColor value is cast to int and sent under the same CellStyles.FontColor
				// kind as the Color overload, unmasked.
				SetCellStyles(CellStyles.FontColor, "", 0, (int)value);
			}
		}

		/// <summary>
		/// セルのフォントスタイルを設定する
		/// </summary>
		/// <value>設定するスタイル</value>
		public FontStyle FontStyle
		{
			set
			{
				if (IsValid() == false) { return; }

				// The enum's integer value is the only argument that carries information; the
				// string is empty and the double is 0.
				SetCellStyles(CellStyles.FontStyle, "", 0, (int)value);
			}
		}

		/// <summary>
		/// セルのアンダーラインの状態を設定する
		/// </summary>
		/// <value>設定する状態</value>
		public FontULine FontULine
		{
			set
			{
				if (IsValid() == false) { return; }

				SetCellStyles(CellStyles.FontULine, "", 0, (int)value);
			}
		}

		/// <summary>
		/// セルのパターンを数値で設定または取得する
		/// </summary>
		/// <value>パターン</value>
		public Pattern Pattern
		{
			set
			{
				if (IsValid() == false) { return; }

				SetCellStyles(CellStyles.Pattern, "", 0, (int)value);
			}
		}

		/// <summary>
		/// セルの背景色を標準色で設定する
		/// </summary>
		/// <value>設定する色</value>
		public Color ForeColor
		{
			set
			{
				if (IsValid() == false) { return; }

				// Same alpha masking as FontColor, sent under the ForeColor kind; ForeColor2 sends
				// the xlColor value unmasked.
				SetCellStyles(CellStyles.ForeColor, "", 0, value.ToArgb() & 0x00ffffff);
			}
		}

		/// <summary>
		/// セルの背景色をExcel色で設定する
		/// </summary>
		/// <value>設定する色</value>
		public xlColor ForeColor2
		{
			set
			{
				if (IsValid() == false) { return; }

				SetCellStyles(CellStyles.ForeColor, "", 0, (int)value);
			}
		}

		/// <summary>
		/// セルの背景色を標準色で設定する
		/// </summary>
		/// <value>設定する色</value>
		public Color BackColor
		{
			set
			{
				if (IsValid() == false) { return; }

				// Same alpha masking as ForeColor, sent under the BackColor kind.
				SetCellStyles(CellStyles.BackColor, "", 0, value.ToArgb() & 0x00ffffff);
			}
		}

		/// <summary>
		/// セルの背景色をExcel色で設定する
		/// </summary>
		/// <value>設定する色</value>
		public xlColor BackColor2
		{
			set
			{
				if (IsValid() == false) { return; }

				SetCellStyles(CellStyles.BackColor, "", 0, (int)value);
			}
		}

		/// <summary>
		/// セルの水平位置を設定する
		/// </summary>
		/// <value>設定する値</value>
		public HorizontalAlignment HorizontalAlignment
		{
			set
			{
				if (IsValid() == false) { return; }

				// Like the other enum-valued style setters, the value travels as its integer in
				// the int argument.
				SetCellStyles(CellStyles.HorizontalAlignment, "", 0, (int)value);
			}
		}

		/// <summary>
		/// セルの垂直位置を設定する
		/// </summary>
		/// <value>設定する値</value>
		public VerticalAlignment VerticalAlignment
		{
			set
			{
				if (IsValid() == false) { return; }

				SetCellStyles(CellStyles.VerticalAlignment, "", 0, (int)value);
			}
		}

		/// <summary>
		/// セルの配置角度を設定する
		/// </summary>
		/// <value>配置</value>
		public Orientation Orientation
		{
			set
			{
				if (IsValid() == false) { return; }

				SetCellStyles(CellStyles.Orientation, "", 0, (int)value);
			}
		}

		/// <summary>
		/// セル内で自動改行するかどうかを設定する
		/// </summary>
		/// <value>設定する値</value>
		public bool WrapText
		{
			set
			{
				if (IsValid() == false) { return; }

				// The flag is sent as 1 for true and 0 for false; ShrinkToFit and MergeCells use
				// the same encoding.
				SetCellStyles(CellStyles.WrapText, "", 0, value ? 1 : 0);
			}
		}

		/// <summary>
		/// セルの内容が全て表示されるように縮小するか設定する
		/// </summary>
		/// <value>設定する値</value>
		public bool ShrinkToFit
		{
			set
			{
				if (IsValid() == false) { return; }

				SetCellStyles(CellStyles.ShrinkToFit, "", 0, value ? 1 : 0);
			}
		}

		/// <summary>
		/// セルを結合する
		/// </summary>
		/// <value>設定する値</value>
		public bool MergeCells
		{
			set
			{
				if (IsValid() == false) { return; }

				SetCellStyles(CellStyles.MergeCells, "", 0, value ? 1 : 0);
			}
		}

		/// <summary>
		/// セルのページ区切りを設定する
		/// </summary>
		/// <value>ページ区切りを設定するかどうか</value>
		public bool Break
		{
			set
			{
				if (IsValid() == false) { return; }

				if (xlsxBookInfo.xlsxSheetData == null)
				{
					SetError(ErrorNo.NotSheetId);
					return;
				}

				int currentXPos = -1;
				int currentYPos = -1;
				// The current column and row come from GetCurrentPos rather than from cellString;
				// a coordinate that comes back as -1 skips that sheet call, and both calls receive
				// the negated flag.
				GetCurrentPos(xlsxBookInfo.xlsxBookData, ref currentXPos, ref currentYPos);

				if (currentXPos != -1)
				{
					xlsxBookInfo.xlsxSheetData.SetColBreak(currentXPos, !value);
				}
				if (currentYPos != -1)
				{
					xlsxBookInfo.xlsxSheetData.SetRowBreak(currentYPos, !value);
				}
			}
		}

		/// <summary>
		/// セルの属性番号を設定または取得する
		/// </summary>
		/// <value>属性番号</value>
		public int AttrNo
		{
			// Returns the internals value of the cell at X, Y, or -1 when the book is not valid,
			// no sheet is selected, the position names a variable, or no cell exists there.
			get
			{
				int attrNo = -1;

				if (IsValid() == false) { return attrNo; }

				if (xlsxBookInfo.xlsxSheetData == null)
				{
					SetError(ErrorNo.NotSheetId);
					return attrNo;
				}

				string xlsxPosition = cellString;

				string systemName = null;
                string varName = null;
				Rectangle xlsxRect = CellToPosition(xlsxBookInfo.xlsxBookData, xlsxPosition, ref systemName, ref varName);
				// A position that names a variable is refused with BookPositionInvalid, since this
				// getter reads a single cell.
				if (varName != null)
				{
					SetError(ErrorNo.BookPositionInvalid);
					return attrNo;
				}

				CT_c srcCell;

				srcCell = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(xlsxRect.X, xlsxRect.Y);
				if (srcCell == null)
				{
					// Unlike the value getters, a missing cell counts as an error here:
					// CellReadFailure is set and -1 returned.
					SetError(ErrorNo.CellReadFailure);
					return attrNo;
				}

				return srcCell.internals;

			}

			// Writes an XFNO cell value carrying the attribute number over the same targets as the
			// value setters; the loop repeats while systemName is non-empty and no error is
			// recorded.
			set
			{
				if (IsValid() == false) { return; }
        
				if (xlsxBookInfo.xlsxSheetData == null)
				{
					SetError(ErrorNo.NotSheetId);
					return;
				}

				XlsxCellValue newCellValue = new XlsxCellValue();

				newCellValue.valueType = XlsxCellValueType.XFNO;
				newCellValue.xfno = value;

				string xlsxPosition = cellString;

				// These start empty rather than null and are filled by CellToPosition through ref.
				string systemName = "";
				string varName = "";
				ErrorNo nErr = ErrorNo.NoError;

				do
				{
					Rectangle xlsxRect = CellToPosition(xlsxBookInfo.xlsxBookData, xlsxPosition, ref systemName, ref varName);

					if (!string.IsNullOrEmpty(varName))
					{
						// 変数名で指定されている場合
						int varStartIdx = -1;
						int varCount = -1;
						bool ret = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(varName, ref varStartIdx, ref varCount);

						if (ret == true)
						{
							for (int i = 0; i < varCount; i++)
							{
								XlsxVarNameDef varNameDef = xlsxBookInfo.xlsxSheetData.GetVarNameDef(varStartIdx + i);

								// Text box definitions are skipped, so they keep their text and
								// add no failure; if every definition is a text box, ret stays
								// true from the lookup.
								if ((varNameDef.txtBoxId == 0) || (varNameDef.txBody == null))
								{
									// スプレッドシート・テキストボックスは、名前付きセルで含まれる(属性を持たない)
									ret = xlsxBookInfo.xlsxSheetData.WriteValue(varNameDef.sx + xlsxRect.X, varNameDef.sy + xlsxRect.Y, newCellValue);
									if (ret == false) { break; }
								}
							}
						}

						if (ret == false)
						{
							// An unknown name and a failed write both map to CellWriteFailure
							// here, not to VariableInvalid as in the value setters.
							nErr = ErrorNo.CellWriteFailure;
						}
					}
					else
					{
						// 変数名以外で指定されている場合
						if ((xlsxRect.X == -1) && (xlsxRect.Y == -1))
						{
							SetError(ErrorNo.BookPositionInvalid);
							return;
						}

						for (int j = xlsxRect.Y; j <= (xlsxRect.Height == -1 ? xlsxRect.Y : xlsxRect.Height); j++)
						{
							for (int i = xlsxRect.X; i <= (xlsxRect.Width == -1 ? xlsxRect.X : xlsxRect.Width); i++)
							{
								if (xlsxBookInfo.xlsxSheetData.WriteValue(i, j, newCellValue) == false)
								{
									nErr = ErrorNo.CellWriteFailure;
									break;
								}
							}
							if (nErr != ErrorNo.NoError)
							{
								break;
							}
						}
					}

				} while ((string.IsNullOrEmpty(systemName) == false) && (nErr == ErrorNo.NoError));

				SetError(nErr);
			}
		}
		#endregion


		#region メソッド

		/// <summary>
		/// カレント列、行番号を X Y へ取得する
		/// </summary>
		public void GetCurrentPos(ref int x, ref int y)
		{
			// When IsValid fails, x and y keep the values the caller passed in.
			if (IsValid() == false) { return; }

			int xx = 0;
			int yy = 0;

			if (GetCurrentPos(xlsxBookInfo.xlsxBookData, ref xx, ref yy) == false)
			{
				// On failure both outputs are set to -1, the same marker the Break setter checks
				// for.
				x = y = -1;
				return;
			}

			x = xx;
			y = yy;
			return;
		}

		/// <summary>
		/// 新規ブックを作成する
		/// </summary>
		public int CreateBook(string fileName, int sheetMax, xlsxVersion fileVersion)
		{
			// Only one book may be held in workBookInfo; calling again while it still has book
			// data returns -1 with AlreadyOpenBook.
			if (workBookInfo.xlsxBookData != null)
			{
				SetError(ErrorNo.AlreadyOpenBook);
				return -1;
			}

			InitBookInfo(workBookInfo);
			// InitBookInfo prepares the shared info before CreateBook fills it by ref; the result
			// is returned unchanged and the info becomes current even when creation failed.
			int ret = CreateBook(fileName, sheetMax, fileVersion, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			return ret;
		}

		/// <summary>
		/// 新規ブックを作成する
		/// </summary>
		public int CreateBook(Stream outStream, int sheetMax, xlsxVersion fileVersion)
		{
			if (workBookInfo.xlsxBookData != null)
			{
				SetError(ErrorNo.AlreadyOpenBook);
				return -1;
			}

			// The book is built against a temporary file name, and outStream is only stored on the
			// info here, not written to.
			string outTempFileName = GetTemporaryFileName();

			InitBookInfo(workBookInfo);
			int ret = CreateBook(outTempFileName, sheetMax, fileVersion, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			xlsxBookInfo.outStream = outStream;
			return ret;
		}

		/// <summary>
		/// 新規ブックを作成する
		/// </summary>
		public int CreateBookEx(string fileName, int sheetMax, xlsxVersion fileVersion, out object bookInfo)
		{
			// Ex variants allocate their own XlsxBookInfo, which hides the field, skip the
			// AlreadyOpenBook check, make it current and hand it back as object, so more than one
			// book can exist next to workBookInfo.
			XlsxBookInfo workBookInfo = new XlsxBookInfo();

			InitBookInfo(workBookInfo);
			int ret = CreateBook(fileName, sheetMax, fileVersion, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			bookInfo = workBookInfo;
			return ret;
		}

		/// <summary>
		/// 新規ブックを作成する
		/// </summary>
		public int CreateBookEx(Stream outStream, int sheetMax, xlsxVersion fileVersion, out object bookInfo)
		{
			// Same as the file form of CreateBookEx, with a temporary output name and outStream
			// recorded on the new info before it becomes current.
			string outTempFileName = GetTemporaryFileName();

			XlsxBookInfo workBookInfo = new XlsxBookInfo();

			InitBookInfo(workBookInfo);
			int ret = CreateBook(outTempFileName, sheetMax, fileVersion, ref workBookInfo);
			workBookInfo.outStream = outStream;
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			bookInfo = workBookInfo;
			return ret;
		}

		/// <summary>
		/// Excelのブックファイルから、シート数をクリアして新規に使用する。
		/// </summary>
		/// <param name="fileName">新規作成するファイル名</param>
		/// <returns>正常に終了した場合はシート数、読み込みに失敗した場合は -1、が戻る。</returns>
		public int ReadBook(string fileName)
		{
			// The same single-book guard as CreateBook protects the shared workBookInfo.
			if (workBookInfo.xlsxBookData != null)
			{
				SetError(ErrorNo.AlreadyOpenBook);
				return -1;
			}

			InitBookInfo(workBookInfo);
			// ReadBook's result, the sheet count or -1, passes straight through to the caller.
			int ret = ReadBook(fileName, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			return ret;
		}

		/// <summary>
		/// Excelのブックファイルから、シート数をクリアして新規に使用する。
		/// </summary>
		/// <param name="fileName">新規作成するファイル名</param>
		/// <returns>正常に終了した場合はシート数、読み込みに失敗した場合は -1、が戻る。</returns>
		public int ReadBookEx(string fileName, out object bookInfo)
		{
			// A private info is used, so this call does not check or disturb workBookInfo; the
			// returned object is the same instance that becomes current.
			XlsxBookInfo workBookInfo = new XlsxBookInfo();

			InitBookInfo(workBookInfo);
			int ret = ReadBook(fileName, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			bookInfo = workBookInfo;
			return ret;
		}

		public int OpenBook(string fileName, string templateName)
		{
			// A null password is passed on to the full overload.
			return OpenBook(fileName, templateName, null);
		}

		public int OpenBook(string fileName, string templateName, string password)
		{
			if (workBookInfo.xlsxBookData != null)
			{
				SetError(ErrorNo.AlreadyOpenBook);
				return -1;
			}

			InitBookInfo(workBookInfo);
			// The shared info is initialised and filled by the ref overload, then made current
			// regardless of the returned value.
			int ret = OpenBook(fileName, templateName, password, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			return ret;
		}

		public int OpenBook(Stream outStream, string templateName)
		{
			return OpenBook(outStream, templateName, null);
		}

		public int OpenBook(Stream outStream, string templateName, string password)
		{
			if (workBookInfo.xlsxBookData != null)
			{
				SetError(ErrorNo.AlreadyOpenBook);
				return -1;
			}

			string outTempFileName = GetTemporaryFileName();

			InitBookInfo(workBookInfo);
			// The output path is a temporary file name; outStream is attached to the info after
			// opening.
			int ret = OpenBook(outTempFileName, templateName, password, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			xlsxBookInfo.outStream = outStream;
			return ret;
		}

		public int OpenBookEx(string fileName, string templateName, out object bookInfo)
		{
			return OpenBookEx(fileName, templateName, null, out bookInfo);
		}

		public int OpenBookEx(string fileName, string templateName, string password, out object bookInfo)
		{
			XlsxBookInfo workBookInfo = new XlsxBookInfo();

			InitBookInfo(workBookInfo);
			// Each call creates a separate info, so several opened books can be kept by the caller
			// through bookInfo.
			int ret = OpenBook(fileName, templateName, password, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			bookInfo = workBookInfo;
			return ret;
		}

		public int OpenBookEx(Stream outStream, string templateName, out object bookInfo)
		{
			return OpenBookEx(outStream, templateName, null, out bookInfo);
		}

		public int OpenBookEx(Stream outStream, string templateName, string password, out object bookInfo)
		{
			string outTempFileName = GetTemporaryFileName();

			XlsxBookInfo workBookInfo = new XlsxBookInfo();

			InitBookInfo(workBookInfo);
			int ret = OpenBook(outTempFileName, templateName, password, ref workBookInfo);
			workBookInfo.outStream = outStream;
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			bookInfo = workBookInfo;
			return ret;
		}

		public int OpenBookEmbed(string fileName, byte[] bytes)
		{
			if (workBookInfo.xlsxBookData != null)
			{
				SetError(ErrorNo.AlreadyOpenBook);
				return -1;
			}

			// A null array is InvalidTemplate; an empty array still produces an empty temporary
			// template file.
			if (bytes == null)
			{
				SetError(ErrorNo.InvalidTemplate);
				return -1;
			}

			string embedName = GetTemporaryFileName();

			try
			{
				// FileMode.Create overwrites any file of that name; any exception while writing is
				// reported as Unknown and returns -1 before the book info is touched.
				using (FileStream fileStream = new FileStream(embedName, FileMode.Create))
				{
					fileStream.Write(bytes, 0, bytes.Length);
					fileStream.Close();
				}
			}
			catch (Exception)
			{
				SetError(ErrorNo.Unknown);
				return -1;
			}

			InitBookInfo(workBookInfo);
			// InitBookInfo runs first, then embedName is recorded on the initialised info and
			// passed to OpenBook as the template name, with no password.
			workBookInfo.embedName = embedName;
			int ret = OpenBook(fileName, workBookInfo.embedName, null, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			return ret;
		}

		public int OpenBookEmbed(string fileName, Stream templateStream)
		{
			if (workBookInfo.xlsxBookData != null)
			{
				SetError(ErrorNo.AlreadyOpenBook);
				return -1;
			}

			if (templateStream == null)
			{
				SetError(ErrorNo.InvalidTemplate);
				return -1;
			}

			string embedName = GetTemporaryFileName();

			// The whole stream is copied from its start, so it must be seekable. Its original
			// Position is restored afterwards.
			long num = templateStream.Position;
			// The copy goes through a MemoryStream, so the whole template is held in memory before
			// WriteTo puts it in the temporary file.
			MemoryStream bytes = new MemoryStream();
			templateStream.Seek(0, SeekOrigin.Begin);
			templateStream.CopyTo(bytes);
			templateStream.Seek(num, SeekOrigin.Begin);

			try
			{
				using (FileStream fileStream = new FileStream(embedName, FileMode.Create))
				{
					bytes.WriteTo(fileStream);
					fileStream.Close();
				}
			}
			catch (Exception)
			{
				SetError(ErrorNo.Unknown);
				return -1;
			}

			InitBookInfo(workBookInfo);
			workBookInfo.embedName = embedName;
			int ret = OpenBook(fileName, workBookInfo.embedName, null, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			return ret;
		}
	
		/// <summary>
		/// Both the template and the output use temporary file names here, and outStream is
		/// attached only after opening.
		/// </summary>
		public int OpenBookEmbed(Stream outStream, byte[] bytes)
		{
			if (workBookInfo.xlsxBookData != null)
			{
				SetError(ErrorNo.AlreadyOpenBook);
				return -1;
			}

			if (bytes == null)
			{
				SetError(ErrorNo.InvalidTemplate);
				return -1;
			}

			string embedName = GetTemporaryFileName();

			try
			{
				using (FileStream fileStream = new FileStream(embedName, FileMode.Create))
				{
					fileStream.Write(bytes, 0, bytes.Length);
					fileStream.Close();
				}
			}
			catch (Exception)
			{
				SetError(ErrorNo.Unknown);
				return -1;
			}

			string outTempFileName = GetTemporaryFileName();

			InitBookInfo(workBookInfo);
			workBookInfo.embedName = embedName;
			int ret = OpenBook(outTempFileName, workBookInfo.embedName, null, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			xlsxBookInfo.outStream = outStream;
			return ret;
		}

		public int OpenBookEmbed(Stream outStream, Stream templateStream)
		{
			if (workBookInfo.xlsxBookData != null)
			{
				SetError(ErrorNo.AlreadyOpenBook);
				return -1;
			}

			if (templateStream == null)
			{
				SetError(ErrorNo.InvalidTemplate);
				return -1;
			}

			string embedName = GetTemporaryFileName();

			long num = templateStream.Position;
			// The buffer is sized from Length and filled by one Read starting at the current
			// Position, after which the saved Position is restored.
			byte[] bytes = new byte[(int)templateStream.Length];
			templateStream.Read(bytes, 0, (int)templateStream.Length);
			templateStream.Seek(num, SeekOrigin.Begin);

			try
			{
				using (FileStream fileStream = new FileStream(embedName, FileMode.Create))
				{
					fileStream.Write(bytes, 0, bytes.Length);
					fileStream.Close();
				}
			}
			catch (Exception)
			{
				SetError(ErrorNo.Unknown);
				return -1;
			}

			// A second temporary name is taken for the output, separate from the template file.
			string outTempFileName = GetTemporaryFileName();

			InitBookInfo(workBookInfo);
			workBookInfo.embedName = embedName;
			int ret = OpenBook(outTempFileName, workBookInfo.embedName, null, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			xlsxBookInfo.outStream = outStream;
			return ret;
		}

		public int OpenBookEmbedEx(string fileName, byte[] bytes, out object bookInfo)
		{
			// bookInfo is assigned null first because an out parameter must be set on every path;
			// null marks an early failure.
			bookInfo = null;
			if (bytes == null)
			{
				SetError(ErrorNo.InvalidTemplate);
				return -1;
			}

			string embedName = GetTemporaryFileName();

			try
			{
				using (FileStream fileStream = new FileStream(embedName, FileMode.Create))
				{
					fileStream.Write(bytes, 0, bytes.Length);
					fileStream.Close();
				}
			}
			catch (Exception)
			{
				SetError(ErrorNo.Unknown);
				return -1;
			}

			// The template file is written before any book info exists, so a write failure leaves
			// no info behind.
			XlsxBookInfo workBookInfo = new XlsxBookInfo();

			InitBookInfo(workBookInfo);
			workBookInfo.embedName = embedName;
			int ret = OpenBook(fileName, workBookInfo.embedName, null, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			bookInfo = workBookInfo;
			return ret;
		}

		public int OpenBookEmbedEx(string fileName, Stream templateStream, out object bookInfo)
		{
			bookInfo = null;
			if (templateStream == null)
			{
				SetError(ErrorNo.InvalidTemplate);
				return -1;
			}

			string embedName = GetTemporaryFileName();

			// Position is saved and restored around the read, so the caller's stream position is
			// unchanged afterwards.
			long num = templateStream.Position;
			byte[] bytes = new byte[(int)templateStream.Length];
			templateStream.Read(bytes, 0, (int)templateStream.Length);
			templateStream.Seek(num, SeekOrigin.Begin);

			try
			{
				using (FileStream fileStream = new FileStream(embedName, FileMode.Create))
				{
					fileStream.Write(bytes, 0, bytes.Length);
					fileStream.Close();
				}
			}
			catch (Exception)
			{
				SetError(ErrorNo.Unknown);
				return -1;
			}

			XlsxBookInfo workBookInfo = new XlsxBookInfo();

			InitBookInfo(workBookInfo);
			workBookInfo.embedName = embedName;
			int ret = OpenBook(fileName, workBookInfo.embedName, null, ref workBookInfo);
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			bookInfo = workBookInfo;
			return ret;
		}

		public int OpenBookEmbedEx(Stream outStream, byte[] bytes, out object bookInfo)
		{
			bookInfo = null;
			if (bytes == null)
			{
				SetError(ErrorNo.InvalidTemplate);
				return -1;
			}

			string embedName = GetTemporaryFileName();

			try
			{
				using (FileStream fileStream = new FileStream(embedName, FileMode.Create))
				{
					fileStream.Write(bytes, 0, bytes.Length);
					fileStream.Close();
				}
			}
			catch (Exception)
			{
				SetError(ErrorNo.Unknown);
				return -1;
			}

			string outTempFileName = GetTemporaryFileName();

			XlsxBookInfo workBookInfo = new XlsxBookInfo();

			InitBookInfo(workBookInfo);
			workBookInfo.embedName = embedName;
			int ret = OpenBook(outTempFileName, workBookInfo.embedName, null, ref workBookInfo);

			// outStream is recorded on the new info before it becomes current and is returned
			// through bookInfo.
			workBookInfo.outStream = outStream;
			xlsxBookInfo = workBookInfo;	// 現在 open 中の workbook
			bookInfo = workBookInfo;
			return ret;
		}

		#endregion

	}
}
