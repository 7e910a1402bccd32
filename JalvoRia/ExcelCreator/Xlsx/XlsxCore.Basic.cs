/*
 * Implements the workbook-level operations of XlsxCore: opening a book from a template stream,
 * closing and switching books, page setup and margins, adding, deleting, copying and looking up
 * sheets, reading variable and defined-name positions, editing the areas of defined names, and
 * inserting, deleting and clearing rows. Most public methods first call IsValid and then work on
 * the shared xlsxBookInfo, reaching the book through xlsxBookData and the current sheet through
 * xlsxSheetData and sheetNo. Failures are reported through SetError plus a sentinel return such as
 * -1, null, an empty string or Point(-1, -1). The defined-name methods share one lookup: the name
 * scoped to the current sheet first, then at workbook scope with localSheetId -1, keeping only
 * formula areas whose sheet number equals the current sheet's parsed sheetId.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Drawing;
using Drawing = System.Drawing;
using JalvoRia.Xlsx;

namespace JalvoRia.ExcelCreator.Xlsx {
	/// <summary>
	///  xlsx形式のファイルを操作するためのクラスです。
	/// </summary>
	public partial class XlsxCore : IDisposable {

		/// <summary>
		/// ストリームからデータのリードのためのブックストリームデータセット
		/// ストリームのデータをオープン状態にする
		/// openBook + openBook2 = openBookStream
		/// </summary>
		/// <param name="outStream">出力ストリーム</param>
		/// <param name="templateStream">テンプレートファイルのストリーム</param>
		/// <param name="bookInfo">ブック情報を返却する変数</param>
		/// <returns>
		/// 正常終了なら０を、
		/// エラーが発生した場合は -1 以下のエラー番号を返します。
		/// </returns>
		public int OpenBookEmbedEx(Stream outStream, Stream templateStream, out object bookInfo) {
			// The out parameter is cleared first so every early error return hands the caller null
			// rather than a stale book.
			bookInfo = null;

			// A null template is rejected before any temporary file is created, so nothing has to
			// be cleaned up on this path.
			if (templateStream == null) {
				SetError(ErrorNo.NotSetTemplateData);
				return -1;
			}

			//テンプレートファイルを一時的に保存する
			string embedName = GetTemporaryFileName();

			// The whole template is copied from the stream's current position, and the position is
			// then restored so the caller's stream is left where it was.
			long position = templateStream.Position;
			// CopyTo reads from the current position to the end, so a template stream positioned
			// mid-way yields only its tail; the Seek afterwards needs a seekable stream.
			MemoryStream templateBuff = new MemoryStream();
			templateStream.CopyTo(templateBuff);
			templateStream.Seek(position, SeekOrigin.Begin);
			

			// Any exception while creating or writing the temporary file is turned into
			// NotCreateTempFile with return -1, and bookInfo stays null.
			try {
				using (FileStream embedFile = new FileStream(embedName, FileMode.Create)) {
					templateBuff.WriteTo(embedFile);
					embedFile.Close();
				}
			} catch (Exception) {
				SetError(ErrorNo.NotCreateTempFile);
				return -1;
			}

			//ダミーのアウトファイルファイルを作っておく
			string outName = GetTemporaryFileName();

			//ブック情報を初期化
			XlsxBookInfo work = new XlsxBookInfo();
			// InitBookInfo runs before embedName is assigned so the defaults it sets cannot
			// overwrite the template path.
			InitBookInfo(work);

			//必要な情報を代入
			work.embedName = embedName;

			//ブックデータセット
			int ret = OpenBook(outName, work.embedName, null, ref work);

			//ダミーの出力ストリームを追加
			work.outStream = outStream;

			//情報を正規のメンバに代入
			this.xlsxBookInfo = work;

			//ブック情報を外部に渡す
			bookInfo = work;

			// The result of OpenBook is returned as is, but xlsxBookInfo and bookInfo have already
			// been replaced with the new book even when ret is an error number, and outStream is
			// attached only after OpenBook has run.
			return ret;
		}

		/// <summary>
		/// 現在開いているExcelブックを閉じて、編集状態で開かれているXLSXデータの実態を解放します。
		/// </summary>
		/// <param name="closeMode">クローズ時にExcelを表示するか</param>
		/// <remarks>
		/// パラメータに"1"を指定した場合、アプリケーションが"エクセルを生成した（生成中の）画面"を表示します。
		/// ストリームモードでcloseBook()を呼ぶと、パラメータに関わらないでExcelを生成した（生成中の）画面を表示します。
		/// </remarks>
		public void CloseBook(bool closeMode) {
			// Closes the book held in workBookInfo, not the one currently selected in
			// xlsxBookInfo, so a book switched to with SelectBook is not what this overload
			// closes.
			CloseBook(closeMode, this.workBookInfo);
		}

		/// <summary>
		/// 現在開いているExcelブックを閉じて、編集状態で開かれているXLSXデータの実態を解放します。
		/// </summary>
		/// <param name="closeMode">クローズ時にExcelを表示するか</param>
		/// <param name="bookInfo">ブック情報</param>
		/// <remarks>
		/// パラメータに"1"を指定した場合、アプリケーションが"エクセルを生成した（生成中の）画面"を表示します。
		/// ストリームモードでcloseBook()を呼ぶと、パラメータに関わらないでExcelを生成した（生成中の）画面を表示します。
		/// </remarks>
		public void CloseBookEx(bool closeMode, object bookInfo) {
			// The object is cast directly, so a value that is not an XlsxBookInfo throws
			// InvalidCastException, while null is passed on to CloseBook unchanged.
			CloseBook(closeMode, (XlsxBookInfo)bookInfo);
		}

		/// <summary>
		/// 操作対象ブックを指定されたブックに切り替えます。
		/// </summary>
		/// <param name="bookInfo">ブック情報</param>
		public void SelectBook(object bookInfo) {
			// Null means return to the book stored in workBookInfo; if none is stored the
			// selection is left unchanged and NotOpenedEmbeddedData is recorded.
			if (bookInfo == null) {
				if (this.workBookInfo == null) {
					SetError(ErrorNo.NotOpenedEmbeddedData);
					return;
				}

				this.xlsxBookInfo = this.workBookInfo;
			} else {
				// A non-null argument becomes the current book by direct cast, with no check that
				// it came from OpenBookEmbedEx.
				this.xlsxBookInfo = (XlsxBookInfo)bookInfo;
			}

		}

		/// <summary>
		/// ページ設定を行います。
		/// </summary>
		/// <param name="pageMode">用紙サイズ A4セットなら９を設定</param>
		/// <param name="scale">倍率</param>
		/// <param name="orientation">１なら縦、0なら横。</param>
		/// <param name="headerMargin">ヘッダマージン</param>
		/// <param name="footerMargin">フッターマージン</param>
		public void PageMode(int pageMode, int scale, int orientation, int headerMargin, int footerMargin) {
			// Negative arguments mean use the default: paper code 9, scale 100 and 13 mm header
			// and footer margins; orientation has no default and is passed as given.
			if (!IsValid()) {
				return;
			}
			if (pageMode < 0) {
				pageMode = 9; //CPageData::PAGE_SIZE_A4;
			}

			if (scale < 0) {
				scale = 100;
			}

			if (headerMargin < 0) {
				headerMargin = 13;
			}

			if (footerMargin < 0) {
				footerMargin = 13;
			}

			// The current sheet is checked only after defaults are filled, so the defaults cost
			// nothing when no sheet is selected.
			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			// A false result from SetPageSetup is reported as NotAllocMemory and stops before the
			// margins are touched.
			bool ret = xlsxBookInfo.xlsxSheetData.SetPageSetup(pageMode, scale, orientation, 0);
			if (ret == false) {
				SetError(ErrorNo.NotAllocMemory);
				return;
			}

			// Millimetres are converted to inches by dividing by 25.4, so the default 13 mm
			// becomes about 0.512; only header and footer get values here, the four body margins
			// are passed as -1, mirroring SetMargin which passes -1 for header and footer.
			ret = xlsxBookInfo.xlsxSheetData.SetPageMargins(-1, -1, -1, -1, headerMargin / 25.4, footerMargin / 25.4);
			if (ret == false) {
				SetError(ErrorNo.NotAllocMemory);
			}
		}

		/// <summary>
		/// シートを追加します。
		/// </summary>
		/// <param name="sheetCount">追加するシート数</param>
		/// <param name="insertPosition">挿入する位置</param>
		public void AddSheet(int sheetCount, int insertPosition) {
			// Adds sheetCount new sheets, either all at -1 or at consecutive positions starting
			// from insertPosition.
			if (!IsValid()) {
				return;
			}

			if (sheetCount <= 0) {
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// Any negative position is normalised to -1, which is passed unchanged to
			// CreateNewSheet for every new sheet.
			if (insertPosition < 0) {
				insertPosition = -1;
			}

			// A position past the end is clamped to the sheet count; with 3 sheets and
			// insertPosition 5 the new sheets are created at 3, 4 and so on.
			if (xlsxBookInfo.xlsxBookData.GetSheetCount() < insertPosition) {
				insertPosition = xlsxBookInfo.xlsxBookData.GetSheetCount();
			}

			ErrorNo error = ErrorNo.NoError;
			bool ret = false;

			// Adding i to the position keeps the new sheets in creation order; the loop stops at
			// the first failure, leaving sheets already created in place.
			for (int i = 0; i <= sheetCount - 1; i++) {
				ret = xlsxBookInfo.xlsxBookData.CreateNewSheet(null, insertPosition == -1 ? insertPosition : insertPosition + i, null);
				if (ret == false) {
					break;
				}
			}

			if (ret == false) {
				error = ErrorNo.NotAllocMemory;
			}

			// SetError is called on success too, with NoError.
			SetError(error);
		}

		/// <summary>
		/// シートを削除します。
		/// </summary>
		/// <param name="sheetNo">削除を開始するシート番号</param>
		/// <param name="deleteCount">削除するシート数</param>
		public void DeleteSheet(int sheetNo, int deleteCount) {
			// Deletes deleteCount sheets starting at sheetNo and then repairs the current sheet
			// selection so it still points at an existing sheet.
			if (!IsValid()) {
				return;
			}

			int sheetCount = xlsxBookInfo.xlsxBookData.GetSheetCount();
			if (sheetNo < 0 || sheetNo >= sheetCount) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			// Deleting every sheet or running past the end is refused; this test uses deleteCount
			// before a non-positive value is turned into 1.
			if ((sheetCount == deleteCount) || ((sheetNo + deleteCount) > sheetCount)) {
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			if (deleteCount <= 0) {
				deleteCount = 1;
			}
			// Caps the count at the sheets remaining from sheetNo; with 5 sheets and sheetNo 3, at
			// most 2 can go.
			deleteCount = Math.Min(sheetCount - sheetNo, deleteCount);

			ErrorNo error = ErrorNo.NoError;
			// After each deletion the following sheets shift down, so sheetNo is reused; only when
			// SelectSheet returns null is the index advanced to skip that slot.
			for (int i = 0; i < deleteCount; i++) {
				XlsxSheetData xlsxSheetData = xlsxBookInfo.xlsxBookData.SelectSheet(sheetNo);
				if (xlsxSheetData == null) {
					sheetNo++;
					continue;
				} else {
					bool ret = xlsxBookInfo.xlsxBookData.DeleteSheet(sheetNo, 1);
					if (ret == false) {
						error = ErrorNo.InvalidSheetNo;
						break;
					}
				}
			}

			// If the current sheet index now lies past the new end it moves to the last remaining
			// sheet; with 5 sheets, 2 deleted and current index 4, it becomes 2, falling back to
			// sheet 0 if that cannot be selected.
			if (xlsxBookInfo.sheetNo >= sheetCount - deleteCount) {
				xlsxBookInfo.sheetNo = sheetCount - deleteCount - 1;

				XlsxSheetData xlsxSheetData = xlsxBookInfo.xlsxBookData.SelectSheet(xlsxBookInfo.sheetNo);
				if (xlsxSheetData == null) {
					xlsxBookInfo.sheetNo = 0;
					xlsxSheetData = xlsxBookInfo.xlsxBookData.SelectSheet(xlsxBookInfo.sheetNo);
				}

				xlsxBookInfo.xlsxSheetData = xlsxSheetData;
			} else {
				// Otherwise the same index is reselected, because the sheet object at that index
				// may have changed after earlier sheets were removed.
				xlsxBookInfo.xlsxSheetData = xlsxBookInfo.xlsxBookData.SelectSheet(xlsxBookInfo.sheetNo);
			}

			SetError(error);
		}

		/// <summary>
		/// シートの情報をコピーします。
		/// </summary>
		/// <param name="sheetNo">コピーする対象シート</param>
		/// <param name="insertPosition">コピー後のシート番号を指定</param>
		/// <param name="sheetName">コピー後のシート名</param>
		public void CopySheet(int sheetNo, int insertPosition, string sheetName) {
			if (!IsValid()) {
				return;
			}

			// Copying is refused in CellStream mode.
			if (this.streamMode == StreamMode.CellStream) {
				SetError(ErrorNo.IllegalStreamFunction);
				return;
			}

			if (sheetNo < 0) {
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			XlsxSheetData xlsxSheetData = xlsxBookInfo.xlsxBookData.SelectSheet(sheetNo);
			if (xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			ErrorNo error = ErrorNo.NoError;

			string srcSheetName = xlsxSheetData.GetSheetName();
			// With no new name, null is passed so the copy's name is left to the book's CopySheet;
			// any failure is reported as SheetNameOverwove.
			if (string.IsNullOrEmpty(sheetName)) {
				if (!xlsxBookInfo.xlsxBookData.CopySheet(srcSheetName, null, insertPosition)) {
					error = ErrorNo.SheetNameOverwove;
				}

				SetError(error);

				return;
			}

			// Names longer than 31 characters, the Excel sheet-name limit, are rejected before
			// copying.
			if (sheetName.Length > 31) {
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			if (!xlsxBookInfo.xlsxBookData.CopySheet(srcSheetName, sheetName, insertPosition)) {
				error = ErrorNo.SheetNameOverwove;
			}

			SetError(error);
		}

		/// <summary>
		/// シート名を取得します。
		/// </summary>
		/// <param name="sheetNo"></param>
		/// <returns></returns>
		public string SheetName2(int sheetNo) {
			// Returns an empty string both when the object is not valid and when sheetNo selects
			// no sheet; only the latter records an error.
			if (!IsValid()) {
				return "";
			}

			XlsxSheetData xlsxSheetData = xlsxBookInfo.xlsxBookData.SelectSheet(sheetNo);
			if (xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);

				return "";
			}

			string sheetName = xlsxSheetData.GetSheetName();
			return sheetName;
		}

		/// <summary>
		/// シート名を指定して、シート番号を取得します。
		/// </summary>
		/// <param name="sheetName"></param>
		/// <returns>
		/// シート番号を返します。
		/// 見つからない場合は -1 を返します。
		/// </returns>
		public int SheetNo2(string sheetName) {
			// Empty or over-long names return -1 without setting an error, since no sheet can
			// carry such a name.
			if (!IsValid()) {
				return -1;
			}

			if (string.IsNullOrEmpty(sheetName)) {
				return -1;
			}

			if (sheetName.Length > 31) {
				return -1;
			}

			int sheetCount = xlsxBookInfo.xlsxBookData.GetSheetCount();
			// Linear scan over all sheet indexes; string.Compare with ignoreCase true makes the
			// match case-insensitive and the first match wins.
			for (int sheetNo = 0; sheetNo < sheetCount; sheetNo++) {
				XlsxSheetData xlsxSheetData2 = xlsxBookInfo.xlsxBookData.SelectSheet(sheetNo);
				if (xlsxSheetData2 != null) {
					string sheetName2 = xlsxSheetData2.GetSheetName();
					if (string.Compare(sheetName2, sheetName, true) == 0) {
						return sheetNo;
					}
				}
			}

			return -1;
		}

		/// <summary>
		/// 現在使用しているページ領域の右下端座標を返します。
		/// </summary>
		/// <param name="maxEndPoint">計算方法</param>
		/// <returns></returns>
		public Point MaxData(MaxEndPoint maxEndPoint) {
			// Returns the bottom-right position used on the current sheet, or Point(-1, -1) with
			// an error when it cannot be determined.
			if (!IsValid()) {
				return new Point(-1, -1);
			}

			if (this.streamMode == StreamMode.CellStream) {
				SetError(ErrorNo.IllegalStreamFunction);
				return new Point(-1, -1);
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return new Point(-1, -1);
			}

			int sx = 0, sy = 0;

			// The first GetLastPos call is made with its last flag false; for OnlyDefaultfMode a
			// second call with the flag true overwrites sx and sy, and either call failing gives
			// NotUseData.
			if (!xlsxBookInfo.xlsxSheetData.GetLastPos(ref sx, ref sy, true, false)) {
				SetError(ErrorNo.NotUseData);
				return new Point(-1, -1);
			}

			if (maxEndPoint == MaxEndPoint.OnlyDefaultfMode) {
				if (!xlsxBookInfo.xlsxSheetData.GetLastPos(ref sx, ref sy, true, true)) {
					SetError(ErrorNo.NotUseData);
					return new Point(-1, -1);
				}
			}

			return new Point(sx, sy);
		}

		/// <summary>
		/// 指定した列数を計算できるように最大幅に変更した列数を返します。
		/// </summary>
		/// <param name="maxEndPoint">法方法</param>
		/// <returns></returns>
		public Point MaxArea(MaxEndPoint maxEndPoint) {
			// Same flow as MaxData except that GetLastPos receives false as its third argument in
			// both calls.
			if (!IsValid()) {
				return new Point(-1, -1);
			}

			if (this.streamMode == StreamMode.CellStream) {
				SetError(ErrorNo.IllegalStreamFunction);
				return new Point(-1, -1);
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return new Point(-1, -1);
			}

			int sx = 0, sy = 0;

			if (!xlsxBookInfo.xlsxSheetData.GetLastPos(ref sx, ref sy, false, false)) {
				SetError(ErrorNo.NotUseData);
				return new Point(-1, -1);
			}

			if (maxEndPoint == MaxEndPoint.OnlyDefaultfMode) {
				if (!xlsxBookInfo.xlsxSheetData.GetLastPos(ref sx, ref sy, false, true)) {
					SetError(ErrorNo.NotUseData);
					return new Point(-1, -1);
				}
			}

			return new Point(sx, sy);
		}

		/// <summary>
		/// 変数位置を取得します。
		/// </summary>
		/// <param name="varName">変数名</param>
		/// <param name="index">定義した変数の番号</param>
		/// <returns></returns>
		public Point VarNamePos(string varName, int index) {
			if (!IsValid()) {
				return new Point(-1, -1);
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return new Point(-1, -1);
			}

			// GetVarIndexPosition fills in the first table position for the variable name and how
			// many entries share that name.
			int searchPos = -1;
			int searchNum = -1;

			bool ret = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(varName, ref searchPos, ref searchNum);
			// index picks one of those entries and must satisfy 0 <= index < searchNum; with
			// searchPos 10 and searchNum 3, index 2 reads entry 12 and index 3 is rejected.
			if ((!ret) || (searchNum == 0) || (searchNum <= index) || (index < 0)) {
				SetError(ErrorNo.VarNotFound);
				return new Point(-1, -1);
			}

			XlsxVarNameDef vn = xlsxBookInfo.xlsxSheetData.GetVarNameDef(searchPos + index);
			if (vn == null) {
				SetError(ErrorNo.VarNotFound);
				return new Point(-1, -1);
			}
			return new Point(vn.sx, vn.sy);
		}

		/// <summary>
		/// セルネームのセル位置を返します。
		/// </summary>
		/// <param name="cellName">セルネーム</param>
		/// <returns></returns>
		public Point NamePos(string cellName) {
			// Returns the first cell of a defined name's formula when it refers to the current
			// sheet, else Point(-1, -1).
			if (!IsValid()) {
				return new Point(-1, -1);
			}

			if (string.IsNullOrEmpty(cellName)) {
				return new Point(-1, -1);
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return new Point(-1, -1);
			}

			DefinedNameKey definedNameKey = new DefinedNameKey();
			definedNameKey.name = cellName;
			definedNameKey.createMode = false;
			// The search starts with the name scoped to the current sheet index; the loop's second
			// pass retries at workbook scope with localSheetId -1.
			definedNameKey.localSheetId = xlsxBookInfo.sheetNo;
			while (true) {
				int pos = xlsxBookInfo.xlsxBookData.SearchDefinedNameNo(definedNameKey);
				if (pos >= 0) {
					CT_definedName definedName = xlsxBookInfo.xlsxBookData.GetDefinedName(pos);
					if (definedName != null) {
						int sheetNo = 1;
						Int32 sx = -1, sy = -1, ex = -1, ey = -1;
						FormulaCtrl tmpFormulaCtrl = new FormulaCtrl();
						// The name's formula text is parsed into a fresh FormulaCtrl so only the
						// first address is read from it; sheetNo starts at 1 in case the formula
						// carries no sheet.
						tmpFormulaCtrl.AnalysString(definedName.nodeValue, null, xlsxBookInfo.xlsxBookData);
						bool ret = tmpFormulaCtrl.GetFirstAddress(ref sheetNo, ref sx, ref sy, ref ex, ref ey);

						int sheetId = -1;
						// The current sheet's sheetId attribute is parsed as an integer; if
						// parsing fails sheetId becomes 0, which matches no formula sheet number
						// in the usual case.
						Int32.TryParse(xlsxBookInfo.xlsxSheetData.sheet.sheetId.value, out sheetId);
						if (ret && (sheetId == sheetNo)) {
							return new Point(sx, sy);
						}
					}
				}

				// After the workbook-scope pass has run the loop ends; otherwise the scope is
				// widened to -1 and the search repeats once.
				if (definedNameKey.localSheetId == -1) {
					break;
				}
				definedNameKey.localSheetId = -1;
			}

			return new Point(-1, -1);
		}

		/// <summary>
		/// 変数の存在チェックを行います。
		/// </summary>
		/// <param name="varName">変数名</param>
		/// <returns></returns>
		public bool VarCheck(string varName) {
			if (!IsValid()) {
				return false;
			}

			if (string.IsNullOrEmpty(varName)) {
				return false;
			}

			// Checks only existence: the name must yield at least one entry in the current sheet's
			// variable table.
			if (this.streamMode == StreamMode.CellStream) {
				SetError(ErrorNo.IllegalStreamFunction);
				return false;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return false;
			}

			int searchPos = -1;
			int searchNum = -1;

			bool ret = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(varName, ref searchPos, ref searchNum);
			if ((!ret) || (searchNum == 0)) {
				return false;
			}

			return true;
		}

		/// <summary>
		/// 変数の数を返します。
		/// </summary>
		/// <returns></returns>
		public int VarNameCount() {
			// Uses the current sheet index held in xlsxBookInfo.
			return VarNameCount(xlsxBookInfo.sheetNo);
		}

		/// <summary>
		/// 変数の数を返します。
		/// </summary>
		/// <param name="sheetNo"></param>
		/// <returns></returns>
		public int VarNameCount(int sheetNo) {
			if (!IsValid()) {
				return 0;
			}

			if (this.streamMode == StreamMode.CellStream) {
				SetError(ErrorNo.IllegalStreamFunction);
				return 0;
			}

			XlsxSheetData xlsxSheetData = xlsxBookInfo.xlsxBookData.SelectSheet(sheetNo);
			if (xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return 0;
			}

			// The count is the number of entries in the sheet's search table, so a variable
			// defined in several cells counts once per cell.
			return xlsxSheetData.varName.searchTable.Count;
		}

		/// <summary>
		/// このシートにある変数の一覧を返します。
		/// </summary>
		/// <returns></returns>
		/// <remarks>返り値が空の場合は、返り値自体をNULLとする。</remarks>
		public CellPosition[] GetVarNames() {
			return GetVarNames(xlsxBookInfo.sheetNo);
		}

		/// <summary>
		/// 対象シートにある変数の一覧を返します。
		/// </summary>
		/// <param name="sheetNo"></param>
		/// <returns>返り値が空の場合は、返り値自体をNULLとする。</returns>
		public CellPosition[] GetVarNames(int sheetNo) {
			if (!IsValid()) {
				return null;
			}

			if (this.streamMode == StreamMode.CellStream) {
				SetError(ErrorNo.IllegalStreamFunction);
				return null;
			}

			XlsxSheetData xlsxSheetData = xlsxBookInfo.xlsxBookData.SelectSheet(sheetNo);
			if (xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return null;
			}

			// An empty table returns null rather than an empty array, as the remarks promise.
			int varNameCount = xlsxSheetData.varName.searchTable.Count;
			if (varNameCount == 0) {
				return null;
			}

			List<CellPosition> cellPositions = new List<CellPosition>();

			// Each entry becomes a CellPosition carrying its coordinates and variable name, in
			// table order.
			for (int i = 0; i < varNameCount; i++) {
				XlsxVarNameDef varNameDef = xlsxSheetData.varName.searchTable[i];
				CellPosition cellPosition = new CellPosition(varNameDef.sx, varNameDef.sy);
				cellPosition.VarName = varNameDef.name;
				cellPositions.Add(cellPosition);
			}

			return cellPositions.ToArray();
		}

		/// <summary>
		/// 定義されているセルネーム一覧を抽出します。
		/// </summary>
		/// <returns>
		/// 定義されているセルネーム一覧を格納する配列アドレスを返します。
		/// 定義されているセルネームが無い場合は、返り値は NULL を返します。
		/// </returns>
		public string[] RangeNames() {
			if (!IsValid()) {
				return null;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return null;
			}

			// Collects the defined names that relate to the current sheet: names scoped to it,
			// plus workbook-scope names with an area on it.
			int cnt = 0;
			CT_workbook workbook = xlsxBookInfo.xlsxBookData.workbook;
			if (workbook != null && workbook.definedNames != null) {
				cnt = workbook.definedNames.GetMainChildCount();
			}

			if (cnt == 0) {
				return null;
			}

			// The result has one slot per defined name in the workbook, so names that do not
			// relate to the current sheet leave null entries at their indexes.
			string[] ret = new string[cnt];

			for (int i = 0; i < cnt; i++) {
				CT_definedName definedName = (CT_definedName)workbook.definedNames.mainNodeList[i];
				int sheetId = 0;
				Int32.TryParse(xlsxBookInfo.xlsxSheetData.sheet.sheetId.value, out sheetId);

				// internalLocalSheetId is compared after adding 1 to the parsed sheetId, so a
				// local id of 0 matches sheetId 1.
				if (sheetId == (definedName.internalLocalSheetId + 1)) {
					ret[i] = definedName.name.value;
					continue;
				}

				// Names scoped to another sheet are skipped; only workbook-scope names, with id
				// -1, go on to have their areas checked.
				if (definedName.internalLocalSheetId != -1) {
					continue;
				}

				CT_definedName tDefinedName = xlsxBookInfo.xlsxBookData.GetDefinedName(i);
				if (definedName == null) {
					continue;
				}

				int sheetNo = 1;
				Int32 sx = -1, sy = -1, ex = -1, ey = -1;
				FormulaCtrl tFormulaCtrl = new FormulaCtrl();
				tFormulaCtrl.AnalysString(tDefinedName.nodeValue, null, xlsxBookInfo.xlsxBookData);

				int cnt2 = 0;
				int areaIndex = 0;
				// The first GetAreaAddress call also returns the area count in cnt2; a failure or
				// zero count skips the name.
				bool ret2 = tFormulaCtrl.GetAreaAddress(areaIndex, ref cnt2, ref sheetNo, ref sx, ref sy, ref ex, ref ey);
				if (!ret2 || cnt2 <= 0) {
					continue;
				}

				// Area 0 was already read above, so later areas are fetched inside the loop; the
				// first area on the current sheet records the name and stops.
				for (areaIndex = 0; areaIndex < cnt2; areaIndex++) {
					if (areaIndex > 0) {
						ret2 = tFormulaCtrl.GetAreaAddress(areaIndex, ref cnt2, ref sheetNo, ref sx, ref sy, ref ex, ref ey);
					}

					sheetId = 0;
					Int32.TryParse(xlsxBookInfo.xlsxSheetData.sheet.sheetId.value, out sheetId);
					if (ret2 && sheetId == sheetNo) {
						ret[i] = definedName.name.value;
						break;
					}
				}
			}
			return ret;
		}

		/// <summary>
		/// 単一のCT_definedNameに対して、名前重複した場合の位置（表示範囲）一覧を返します。
		/// </summary>
		/// <param name="cellName"></param>
		/// <returns>
		/// x, y 座標は1を起点とする Excel の座標系をつかう。
		/// </returns>
		public Rectangle[] NameRangePos(string cellName) {
			// Returns every area of the name, using the Rectangle with X and Y as the start and
			// Width and Height as the end column and row, not as sizes.
			if (!IsValid()) {
				return null;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return null;
			}

			DefinedNameKey definedNameKey = new DefinedNameKey();
			definedNameKey.name = cellName;
			definedNameKey.createMode = false;
			definedNameKey.localSheetId = xlsxBookInfo.sheetNo;
			while (true) {
				int pos = xlsxBookInfo.xlsxBookData.SearchDefinedNameNo(definedNameKey);
				if (pos >= 0) {
					CT_definedName definedName = xlsxBookInfo.xlsxBookData.GetDefinedName(pos);
					if (definedName != null) {
						int sheetNo = 1;
						Int32 sx = -1, sy = -1, ex = -1, ey = -1;
						FormulaCtrl tmpFormulaCtrl = new FormulaCtrl();
						tmpFormulaCtrl.AnalysString(definedName.nodeValue, null, xlsxBookInfo.xlsxBookData);

						int cnt = 0;
						int areaNo = 0;
						int count = 0;
						bool ret = tmpFormulaCtrl.GetAreaAddress(areaNo, ref cnt, ref sheetNo, ref sx, ref sy, ref ex, ref ey);
						// One rectangle is added per area in area order, with (-1, -1, -1, -1) for
						// areas on other sheets, so array indexes line up with area numbers.
						if (ret && cnt > 0) {
							List<Rectangle> pos_List = new List<Rectangle>();
							for (areaNo = 0; areaNo < cnt; areaNo++) {
								if (areaNo > 0) {
									ret = tmpFormulaCtrl.GetAreaAddress(areaNo, ref cnt, ref sheetNo, ref sx, ref sy, ref ex, ref ey);
								}
								int sheetId = 0;
								Int32.TryParse(xlsxBookInfo.xlsxSheetData.sheet.sheetId.value, out sheetId);
								if (ret && sheetId == sheetNo) {
									Rectangle rangePos = new Rectangle(sx, sy, ex, ey);
									pos_List.Add(rangePos);
									count++;
								} else {
									Rectangle rangePos = new Rectangle(-1, -1, -1, -1);
									pos_List.Add(rangePos);
								}
							}
							// The list is returned only if at least one area is on the current
							// sheet; otherwise the workbook-scope pass is tried, and null is
							// returned if that finds nothing either.
							if (count > 0) {
								return pos_List.ToArray();
							}
						}
					}
				}

				if (definedNameKey.localSheetId == -1) {
					break;
				}
				definedNameKey.localSheetId = -1;
			}

			return null;
		}

		/// <summary>
		/// セルネームの範囲を変更する。
		/// </summary>
		/// <param name="cellName">セルネーム</param>
		/// <param name="oldArea">古い範囲</param>
		/// <param name="newArea">新しい範囲</param>
		/// <remarks>
		/// oldArea に指定した範囲と、GetRangePos() で取得できる(1).範囲が一致するものを対象とする。
		/// </remarks>
		public void ModifyRange(string cellName, Rectangle oldArea, Rectangle newArea) {
			// Replaces the first area of the name that equals oldArea on the current sheet, using
			// the same start and end convention as NameRangePos.
			if (!IsValid()) {
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			// Rejects a new area whose Width and Height are both negative or whose end values
			// exceed _MAX_COLUMN or _MAX_ROW.
			if ((newArea.Width < 0 && newArea.Height < 0) || (newArea.Width > _MAX_COLUMN || newArea.Height > _MAX_ROW)) {
				SetError(ErrorNo.PosOutOfRange);
				return;
			}

			// A start of -1 is turned into 0 when the matching end is non-negative, so an open
			// start begins at the first column or row.
			if (newArea.X == -1 && newArea.Width >= 0) {
				newArea.X = 0;
			}

			if (newArea.Y == -1 && newArea.Height >= 0) {
				newArea.Y = 0;
			}

			DefinedNameKey definedNameKey = new DefinedNameKey();
			definedNameKey.name = cellName;
			definedNameKey.createMode = false;
			definedNameKey.localSheetId = xlsxBookInfo.sheetNo;
			while (true) {
				int pos = xlsxBookInfo.xlsxBookData.SearchDefinedNameNo(definedNameKey);
				if (pos >= 0) {
					CT_definedName definedName = xlsxBookInfo.xlsxBookData.GetDefinedName(pos);
					if (definedName != null) {
						int sheetNo = 1;
						Int32 sx = -1, sy = -1, ex = -1, ey = -1;
						FormulaCtrl tmpFormulaCtrl = new FormulaCtrl();
						tmpFormulaCtrl.AnalysString(definedName.nodeValue, null, xlsxBookInfo.xlsxBookData);

						int cnt = 0;
						int areaNo = 0;
						// The loop has no upper bound of its own; it ends when GetAreaAddress
						// fails or reports a count of 0.
						for (areaNo = 0; ; areaNo++) {
							bool ret = tmpFormulaCtrl.GetAreaAddress(areaNo, ref cnt, ref sheetNo, ref sx, ref sy, ref ex, ref ey);
							if (!ret || cnt == 0) {
								break;
							}

							int sheetId = 0;
							Int32.TryParse(xlsxBookInfo.xlsxSheetData.sheet.sheetId.value, out sheetId);
							if (sheetId == sheetNo) {
								Rectangle rangePos = new Rectangle(sx, sy, ex, ey);
								if (rangePos == oldArea) {
									// Areas are read from the temporary parser, but the change is
									// written to the name's own formulaCtrl, rendered back into
									// nodeValue by FlashString, reparsed, and the name marked
									// modified.
									ret = definedName.formulaCtrl.SetAreaAddress(areaNo, sheetNo, newArea.X, newArea.Y, newArea.Width, newArea.Height);
									definedName.formulaCtrl.FlashString(ref definedName.nodeValue);
									definedName.formulaCtrl.AnalysString(definedName.nodeValue, null, ((CT_workbook)definedName.parent.parent).xlsxBookData);
									definedName.SetModify();
									return;
								}
							}
						}
					}
				}

				if (definedNameKey.localSheetId == -1) {
					break;
				}
				definedNameKey.localSheetId = -1;
			}

			// Reached when no area matched in either scope.
			SetError(ErrorNo.PosOutOfRange);
		}

		/// <summary>
		/// セルネームに指定した範囲を追加する。
		/// </summary>
		/// <param name="cellName">セルネーム</param>
		/// <param name="rc">範囲</param>
		public void AppendRange(string cellName, Rectangle rc) {
			// Adds an area to a name only if that name already has an area on the current sheet;
			// if nothing matches in either scope the method returns without recording an error.
			if (!IsValid()) {
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			DefinedNameKey definedNameKey = new DefinedNameKey();
			definedNameKey.name = cellName;
			definedNameKey.createMode = false;
			definedNameKey.localSheetId = xlsxBookInfo.sheetNo;
			while (true) {
				int pos = xlsxBookInfo.xlsxBookData.SearchDefinedNameNo(definedNameKey);
				if (pos >= 0) {
					CT_definedName definedName = xlsxBookInfo.xlsxBookData.GetDefinedName(pos);
					if (definedName != null) {
						int sheetNo = 1;
						Int32 sx = -1, sy = -1, ex = -1, ey = -1;
						FormulaCtrl tmpFormulaCtrl = new FormulaCtrl();
						tmpFormulaCtrl.AnalysString(definedName.nodeValue, null, xlsxBookInfo.xlsxBookData);

						int cnt = 0;
						int areaNo = 0;
						for (areaNo = 0; ; areaNo++) {
							bool ret = tmpFormulaCtrl.GetAreaAddress(areaNo, ref cnt, ref sheetNo, ref sx, ref sy, ref ex, ref ey);
							if (!ret || cnt == 0) {
								break;
							}

							int sheetId = 0;
							Int32.TryParse(xlsxBookInfo.xlsxSheetData.sheet.sheetId.value, out sheetId);
							if (sheetId == sheetNo) {
								// -1 is passed as the area number, whereas ModifyRange passes the
								// index of the area it replaces; the formula is then written back,
								// reparsed and marked modified in the same way.
								ret = definedName.formulaCtrl.SetAreaAddress(-1, sheetNo, rc.X, rc.Y, rc.Width, rc.Height);
								definedName.formulaCtrl.FlashString(ref definedName.nodeValue);
								definedName.formulaCtrl.AnalysString(definedName.nodeValue, null, ((CT_workbook)definedName.parent.parent).xlsxBookData);
								definedName.SetModify();
								return;
							}
						}
					}
				}

				if (definedNameKey.localSheetId == -1) {
					return;
				}
				definedNameKey.localSheetId = -1;
			}
		}

		/// <summary>
		/// セルネームに定義された指定範囲を削除する。
		/// </summary>
		/// <param name="cellName">セルネーム</param>
		/// <param name="rc">範囲</param>
		public void DeleteRange(string cellName, Rectangle rc) {
			// Removes every area of the name on the current sheet that exactly matches rc, with
			// Width and Height holding the end column and row.
			if (!IsValid()) {
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			DefinedNameKey definedNameKey = new DefinedNameKey();
			definedNameKey.name = cellName;
			definedNameKey.createMode = false;
			definedNameKey.localSheetId = xlsxBookInfo.sheetNo;
			while (true) {
				int pos = xlsxBookInfo.xlsxBookData.SearchDefinedNameNo(definedNameKey);
				if (pos >= 0) {
					CT_definedName definedName = xlsxBookInfo.xlsxBookData.GetDefinedName(pos);
					if (definedName != null) {
						int sheetNo = 1;
						Int32 sx = -1, sy = -1, ex = -1, ey = -1;
						FormulaCtrl tmpFormulaCtrl = new FormulaCtrl();
						tmpFormulaCtrl.AnalysString(definedName.nodeValue, null, xlsxBookInfo.xlsxBookData);

						int cnt = 0;
						int areaNo = 0;
						for (areaNo = 0; ; areaNo++) {
							bool ret = tmpFormulaCtrl.GetAreaAddress(areaNo, ref cnt, ref sheetNo, ref sx, ref sy, ref ex, ref ey);
							if (!ret || cnt == 0) {
								break;
							}

							int sheetId = 0;
							Int32.TryParse(xlsxBookInfo.xlsxSheetData.sheet.sheetId.value, out sheetId);
							// Sheet, start and end must all equal rc; a partial overlap is not
							// removed.
							if (sheetId == sheetNo && sx == rc.X && sy == rc.Y && ex == rc.Width && ey == rc.Height) {
								// When the matching area is the name's only one, the whole name is
								// removed through DeleteName with the scope being searched, either
								// the current sheet index or -1.
								if (cnt == 1) {
									DeleteName(cellName, definedNameKey.localSheetId);
									return;
								}

								// The area is removed from the name's own formulaCtrl, written
								// back to nodeValue and reparsed before the book is marked
								// modified.
								ret = definedName.formulaCtrl.DelAreaAddress(areaNo);
								definedName.formulaCtrl.FlashString(ref definedName.nodeValue);

								definedName.formulaCtrl.AnalysString(definedName.nodeValue, null, ((CT_workbook)definedName.parent.parent).xlsxBookData);

								definedName.SetModify();
								xlsxBookInfo.xlsxBookData.SetElementData();
									// The temporary parser is refreshed from the new text so later
									// area numbers describe the shortened list.
									tmpFormulaCtrl.AnalysString(definedName.nodeValue, null, xlsxBookInfo.xlsxBookData);
								// Stepping back one compensates for the shift; with areas 0, 1, 2
								// and area 1 removed, old area 2 becomes 1 and the loop's
								// increment lands on it.
								areaNo--;
							}
						}
					}
				}

				if (definedNameKey.localSheetId == -1) {
					return;
				}

				definedNameKey.localSheetId = -1;
			}
		}

		/// <summary>
		/// 指定した名前を削除する。名前が存在しなくても正常終了扱いとする。
		/// </summary>
		/// <param name="cellName">セルネーム</param>
		/// <param name="index">番号</param>
		public void DeleteName(string cellName, int index) {
			// Deletes defined names; a name that is not found is treated as success and records no
			// error.
			if (!IsValid()) {
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			// index -2 removes every defined name with this name in any scope, compared
			// case-insensitively.
			if (index == -2) {
				CT_workbook workbook = xlsxBookInfo.xlsxBookData.workbook;
				int nodeNum = (workbook.definedNames != null) ? workbook.definedNames.mainNodeList.Count : 0;
				for (int i = 0; i < nodeNum; i++) {
					CT_definedName definedName = (CT_definedName)workbook.definedNames.mainNodeList[i];
					string name = definedName.name.value;
					if (string.Compare(cellName, name, true) == 0) {
						definedName = null;
						workbook.definedNames.mainNodeList.RemoveAt(i);
						workbook.definedNames.SetModify();
						// After RemoveAt the next node moves into slot i, so both the bound and i
						// step back to visit it.
						nodeNum--;
						i--;
					}
				}
			} else {
				DefinedNameKey definedNameKey = new DefinedNameKey();
				definedNameKey.name = cellName;
				definedNameKey.createMode = false;
				// Any other index is used as the localSheetId scope, so -1 addresses the
				// workbook-scope name and a sheet index a name local to that sheet.
				definedNameKey.localSheetId = index;
				int pos = xlsxBookInfo.xlsxBookData.SearchDefinedNameNo(definedNameKey);
				if (pos >= 0) {
					CT_definedName definedName = xlsxBookInfo.xlsxBookData.GetDefinedName(pos);
					if (definedName != null) {
						string name = definedName.name.value;
						// The found name is compared case-insensitively once more before the node
						// at pos is removed.
						if (string.Compare(cellName, name, true) == 0) {
							CT_workbook workbook = xlsxBookInfo.xlsxBookData.workbook;
							definedName = null;
							workbook.definedNames.mainNodeList.RemoveAt(pos);
							workbook.definedNames.SetModify();
						}
					}
				}
			}
			// SetElementData runs on every path past the checks, including when nothing was
			// removed.
			xlsxBookInfo.xlsxBookData.SetElementData();
		}

		/// <summary>
		/// マージンを設定します。
		/// </summary>
		/// <param name="left">左マージン</param>
		/// <param name="right">右マージン</param>
		/// <param name="top">上マージン</param>
		/// <param name="bottom">下マージン</param>
		public void SetMargin(int left, int right, int top, int bottom) {
			if (!IsValid()) {
				return;
			}

			// Negative margins take defaults of 20 mm left and right and 25 mm top and bottom.
			if (left < 0) {
				left = 20;
			}

			if (right < 0) {
				right = 20;
			}

			if (top < 0) {
				top = 25;
			}

			if (bottom < 0) {
				bottom = 25;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			// Millimetres are converted to inches, so 20 mm becomes about 0.787; header and footer
			// are passed as -1 and are set by PageMode.
			bool ret = xlsxBookInfo.xlsxSheetData.SetPageMargins(left / 25.4, right / 25.4, top / 25.4, bottom / 25.4, -1, -1);
			if (ret == false) {
				SetError(ErrorNo.NotAllocMemory);
			}
		}

		/// <summary>
		/// 指定した列から、数パラメータで指定した行数を削除して詰める。
		/// </summary>
		/// <param name="sy">開始行位置</param>
		/// <param name="count">削除する行数</param>
		public void RowDelete(int sy, int count) {
			if (!IsValid()) {
				return;
			}

			if (this.streamMode == StreamMode.CellStream) {
				SetError(ErrorNo.IllegalStreamFunction);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			// sy must lie in 0.._MAX_ROW.
			if (sy < 0 || sy > _MAX_ROW) {
				SetError(ErrorNo.PosOutOfRange);
				return;
			}

			// count must be positive and sy + count may not exceed _MAX_ROW + 1, keeping the last
			// affected row sy + count - 1 within range; at sy = _MAX_ROW only count 1 passes.
			if (count <= 0 || (sy + count) > (_MAX_ROW + 1)) {
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// RowDelete is called with true here, while RowClear makes the same call with false.
			xlsxBookInfo.xlsxSheetData.RowDelete(sy, count, true);
		}

		/// <summary>
		/// 指定した表の数量欄を削除して詰める。
		/// </summary>
		/// <param name="sy">削除位置（１始まり）</param>
		/// <param name="count">削除行数</param>
		public void TableRowDelete(int sy, int count) {
			if (!IsValid()) {
				return;
			}

			if (this.streamMode == StreamMode.CellStream) {
				SetError(ErrorNo.IllegalStreamFunction);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			// Uses the same row-range and count checks as RowDelete.
			if (sy < 0 || sy > _MAX_ROW) {
				SetError(ErrorNo.PosOutOfRange);
				return;
			}

			if (count <= 0 || (sy + count) > (_MAX_ROW + 1)) {
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// The work is done by the sheet's TableRowDelete, which receives the validated row and
			// count.
			xlsxBookInfo.xlsxSheetData.TableRowDelete(sy, count);
		}

		/// <summary>
		/// 指定した列から、数パラメータで指定した行数を数式、表示値を含めて最低限の色罫線情報しか残らない様に削除して詰めず
		/// 空白にする。
		/// </summary>
		/// <param name="sy">指定行</param>
		/// <param name="count">削除行数</param>
		public void RowClear(int sy, int count) {
			if (!IsValid()) {
				return;
			}

			if (this.streamMode == StreamMode.CellStream) {
				SetError(ErrorNo.IllegalStreamFunction);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			// Same checks as RowDelete, so the range rules for clearing and deleting stay
			// identical.
			if (sy < 0 || sy > _MAX_ROW) {
				SetError(ErrorNo.PosOutOfRange);
				return;
			}

			if (count <= 0 || (sy + count) > (_MAX_ROW + 1)) {
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// Same call as RowDelete but with the last argument false, keeping the rows in place
			// instead of shifting them up.
			xlsxBookInfo.xlsxSheetData.RowDelete(sy, count, false);
		}

		/// <summary>
		/// 指定した列から、数パラメータで指定した行数の空白行を挿入する。
		/// </summary>
		/// <param name="sy">指定行</param>
		/// <param name="count">挿入行数</param>
		public void RowInsert(int sy, int count) {
			if (!IsValid()) {
				return;
			}

			if (this.streamMode == StreamMode.CellStream) {
				SetError(ErrorNo.IllegalStreamFunction);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			// Same row-range and count checks as the deletion methods.
			if (sy < 0 || sy > _MAX_ROW) {
				SetError(ErrorNo.PosOutOfRange);
				return;
			}

			if (count <= 0 || (sy + count) > (_MAX_ROW + 1)) {
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// The sheet's RowInsert receives the validated start row and count.
			xlsxBookInfo.xlsxSheetData.RowInsert(sy, count);
		}

		/// <summary>
		/// 指定した表の数量欄を挿入する。罫線は挿入された行の数だけ引かれます。
		/// </summary>
		/// <param name="sy">挿入位置（１始まり）</param>
		/// <param name="count">挿入行数</param>
		public void TableRowInsert(int sy, int count) {
			if (!IsValid()) {
				return;
			}

			if (this.streamMode == StreamMode.CellStream) {
				SetError(ErrorNo.IllegalStreamFunction);
				return;
			}

			if (xlsxBookInfo.xlsxSheetData == null) {
				SetError(ErrorNo.NotSetCurrentSheet);
				return;
			}

			// Same row-range and count checks as RowInsert.
			if (sy < 0 || sy > _MAX_ROW) {
				SetError(ErrorNo.PosOutOfRange);
				return;
			}

			if (count <= 0 || (sy + count) > (_MAX_ROW + 1)) {
				SetError(ErrorNo.InvalidSheetNo);
				return;
			}

			// The sheet's TableRowInsert receives the validated start row and count.
			xlsxBookInfo.xlsxSheetData.TableRowInsert(sy, count);
		}
	}
}
