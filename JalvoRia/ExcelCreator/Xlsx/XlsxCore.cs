/*
 * Exposes a workbook through properties: each instance owns one XlsxBookInfo with book data and a
 * selected sheet, and most properties act through xlsxBookInfo.xlsxSheetData. Cell properties
 * parse the address in cellString with CellToPosition into a Rectangle whose X/Y are the start
 * column and row and whose Width/Height hold the end column and row or -1. They may then follow a
 * variable name to offsets stored in the sheet. Failures are not thrown; they are recorded with
 * SetError and read back through ErrorNo. A sheet must be selected before cell properties work,
 * and SheetNo changes which sheet that is.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Threading;
using JalvoRia.ExcelCreator;
using JalvoRia.Xlsx;

namespace JalvoRia.ExcelCreator.Xlsx
{
    /// <summary>
    /// XLSX互換コンポーネント
    /// </summary>
    public partial class XlsxCore : IDisposable
    {
        #region 定数フィールド
        /// <summary>
        /// Upper bound for the TemporaryPath setter, which rejects a longer string with
        /// ParameterError instead of truncating it.
        /// </summary>
        private const int _MAX_PATH = 260;
        private const int _MAX_FNAME = 256;
        private const int _SHEET_MAX = 3;
        private const int _ERROR_OPEN = -1;
        /// <summary>
        /// Upper bound for the Keyword setter; a keyword of 65 or more characters is rejected with
        /// ParameterError.
        /// </summary>
        private const int _MAX_KEYWORD = 64;
        /// <summary>
        /// Default for waitTimeout, in milliseconds, used until the WaitTimeout property replaces
        /// it.
        /// </summary>
        private const int _MUTEX_WAIT_MSEC = 5000;
        private const int _MAX_CELL_POSITION = 256;
                                                    // 制限値
        private const int _MAX_ROW = 1048575; // エクセル2007以降の行の位置最大値
        /// <summary>
        /// One less than the 16,384 columns of an Excel 2007 or later sheet, so the limit is a
        /// zero-based column index.
        /// </summary>
        private const int _MAX_COLUMN = 16383; // エクセル2007以降の列の位置最大値
        private const int _MAX_FORMAT = 255;   // 書式文字列の最大長

        // このコンポーネントを使用する時のキー
        private const int _COMPONENT_KEY = 800912677;
        private const int _MAX_PALETTE = 64;
        // ビルトイン書式数
        private const int _MAX_BUILTINFMT = 58;
        #region コンボボックス用取得要素
        /// <summary>
        /// Same value as the Win32 DC_PAPERNAMES capability code, for use as the capability
        /// argument of the DeviceCapabilities import below.
        /// </summary>
        private const int DC_PAPERNAMES = 0x10;
        /// <summary>
        /// Same value as the Win32 DC_PAPERS capability code, passed the same way as DC_PAPERNAMES.
        /// </summary>
        private const int DC_PAPERS = 0x02;
        #endregion
        #endregion
        #region パブリックフィールド
        /// <summary>
        /// セルポジション文字列
        /// </summary>
        private string cellString;

        /// <summary>
        /// セルポジション文字列の解析方法を保存するフィールド
        /// </summary>
        private CellMode cellMode;
        #endregion

        #region プライベートフィールド
        // Excel ブックへのポインタ
        private XlsxBookInfo xlsxBookInfo = null;

        /// <summary>
        /// The book info this instance created and owns; the constructor points xlsxBookInfo at the
        /// same object, and Dispose closes and terminates only this reference.
        /// </summary>
        private XlsxBookInfo workBookInfo = null;

        // 最終エラー値
        private ErrorNo errorNo;

        // 処理中テンポラリファイル操作ディレクトリ
        private string temporaryPath = null;

        // マルチスレッド排他用オブジェクト
        private static Mutex mutex;

        // 破棄済みフラグ
        protected bool disposed;

        /// <summary>静的コンストラクタ</summary>
        static XlsxCore()
        {
            // Receives the out flag from the security-aware Mutex constructor.
            bool createdNew = false;
            // The process id makes the name unique per process, so instances in one process share
            // the mutex while other processes get their own.
            string mutexName =
                string.Format("XlsxCore8C{0}",
                    System.Diagnostics.Process.GetCurrentProcess().Id);
            // Mutex に対する検索、変更、または削除アクセスを許可するよう
            // アクセス権を設定する。
            try
            {
                // Builds a security descriptor for the named mutex before creating it.
                System.Security.AccessControl.MutexSecurity ms =
                    new System.Security.AccessControl.MutexSecurity();

                // Grants the well-known World (Everyone) SID Modify and Synchronize, which is
                // enough to wait on and release the mutex.
                System.Security.AccessControl.MutexAccessRule mar =
                    new System.Security.AccessControl.MutexAccessRule(
                        new System.Security.Principal.SecurityIdentifier(
                            System.Security.Principal.WellKnownSidType.WorldSid, null),
                                System.Security.AccessControl.MutexRights.Modify |
                                System.Security.AccessControl.MutexRights.Synchronize,
                                System.Security.AccessControl.AccessControlType.Allow);
                ms.AddAccessRule(mar);

                // Created unowned, so the first caller that waits on it acquires it instead of the
                // static constructor holding it.
                mutex = new Mutex(false, mutexName, out createdNew, ms);
            }
            catch (System.NotSupportedException)
            {
                // Where access-control objects are not supported, the mutex is created by name
                // with default security instead.
                mutex = new Mutex(false, mutexName);
            }
            catch
                (System.UnauthorizedAccessException)
            {
            }
            catch
                (System.ApplicationException)
            {
            }
        }

        /// <summary>Win32 GlobalLock</summary>
        [DllImport("kernel32.dll", EntryPoint = "GlobalLock")]
        private static extern IntPtr GlobalLock(IntPtr hMem);
        /// <summary>Win32 GlobalUnlock</summary>
        [DllImport("kernel32.dll", EntryPoint = "GlobalUnlock")]
        private static extern bool GlobalUnlock(IntPtr hMem);
        /// <summary>Win32 GlobalFree</summary>
        [DllImport("kernel32.dll", EntryPoint = "GlobalFree")]
        private static extern IntPtr GlobalFree(IntPtr hMem);
        // コンポーネントインスタンス識別子
        private int componentKey;
        // 標準文字幅
        private int defaultColWidth;

        /// <summary>
        /// Cached width of a standard character, stored with defaultColWidth.
        /// </summary>
        private int defaultCharWidth;
        /// <summary>
        /// All four fields at -1 mean no cell range is held, the same marker that CellToPosition
        /// results are tested against.
        /// </summary>
        private Rectangle cellRectangle = new Rectangle(-1, -1, -1, -1);
        /// <summary>
        /// Default variable keyword; the Keyword setter replaces it and passes the new value to
        /// XlsxVarName.
        /// </summary>
        private string keyword = "**";  // キーワードを**がデフォルトです。
        /// <summary>
        /// Per-instance color palette; _MAX_PALETTE gives the palette size.
        /// </summary>
        private Color[] colorPalettes;
        /// <summary>
        /// Stored as uint because it is a wait length in milliseconds and can never be negative.
        /// </summary>
        private uint waitTimeout = (uint) _MUTEX_WAIT_MSEC;
        /// <summary>
        /// When this is TrueStreamMode, the cell properties refuse addresses that resolve to a
        /// variable name and set CantUseSStreamMode.
        /// </summary>
        private StreamMode streamMode;

        /// <summary>プリンタドライバのデバイスの能力を取得する取得要素</summary>
        [DllImport("winspool.drv", EntryPoint = "DeviceCapabilities")]
        private static extern Int32 DeviceCapabilities(string device, string port, int capability, IntPtr outputBuffer, IntPtr deviceMode);
        #endregion

        #region コンストラクタ・デストラクタ
        /// <summary>
        /// コンポーネントクラスのインスタンスを初期化します。
        /// </summary>
        /// <param name="setKey">コンポーネント制限解除キー</param>
        public XlsxCore(int setKey)
        {
            // With a wrong key the constructor returns at once, leaving componentKey at 0 and both
            // book-info references null.
            if (setKey != _COMPONENT_KEY)
            {
                return;
            }
            componentKey = setKey;

            // The new book info is initialized and then shared through xlsxBookInfo, which is the
            // reference every property uses.
            workBookInfo = new XlsxBookInfo();
            InitBookInfo(workBookInfo);
            xlsxBookInfo = workBookInfo;
        }

        /// <summary>
        /// このインスタンスが使用しているアンマネージド リソースを解放し、
        /// オプションでマネージド リソースも解放します。
        /// </summary>
        public void Dispose()
        {
            // Runs the managed cleanup and then suppresses finalization for this object.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// このインスタンスが使用しているアンマネージド リソースを解放し、
        /// オプションでマネージド リソースも解放します。
        /// </summary>
        /// <param name="disposing">マネージド リソースを解放する場合は true。</param>
        protected virtual void Dispose(bool disposing)
        {
            // The disposed flag makes a second Dispose call skip closing the book again.
            if (!this.disposed)
            {
                if (disposing)
                {
                    // Excel が開いていたら閉じる
                    if (workBookInfo != null)
                    {
                        // Only a book whose openMode is not NotOpen is closed, passing false to
                        // CloseBook, before its book info is terminated.
                        if (workBookInfo.openMode != OpenMode.NotOpen)
                        {
                            this.CloseBook(false, this.workBookInfo);
                        }

                        TermBookInfo(workBookInfo);
                        // Clearing the reference keeps later code from reaching a terminated book
                        // through this field.
                        workBookInfo = null;
                    }
                }
            }
            this.disposed = true;
        }
        #endregion

        #region プロパティ

        /// <summary>
        /// [-プロパティ] ブック排他制御用ミューテックスのタイムアウト値をミリ秒単位で指定します。
        /// </summary>
        public uint WaitTimeout { set { this.waitTimeout = value; } }

        /// <summary>
        /// [-プロパティ] コンポーネントの処理の中でストリームを使用するかどうかの動作モードを設定します。
        /// この動作モードの設定は、WriteSStreamData / ReadSStreamData / ToDataSet などに影響を与えます。
        /// </summary>
        public StreamMode StreamMode { set { this.streamMode = value; } }

        /// <summary>
        /// [+プロパティ] 最後に発生した内部エラー値を返します。
        /// </summary>
        public ErrorNo ErrorNo { get { return this.errorNo; } }

        /// <summary>
        /// [-プロパティ] ブック名を返します。
        /// </summary>
        public string OpenFileName
        {
            // A null current sheet is taken to mean no book is open: the getter sets BookIsNotOpen
            // and returns an empty string.
            get
            {
                if (this.xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return "";
                }
                return this.xlsxBookInfo.fileName;
            }
        }

        /// <summary>
        /// [-プロパティ] 変数キーワードを設定します
        /// </summary>
        public string Keyword
        {
            set
            {
                // A null or empty keyword is ignored without setting an error, so the previous
                // keyword stays in force.
                if (string.IsNullOrEmpty(value))
                {
                    return;
                }

                if (value.Length > _MAX_KEYWORD) { SetError(ErrorNo.ParameterError); return; }
                this.keyword = value;

                // The keyword is handed to XlsxVarName through a call on the type, not through
                // this instance's book data.
                XlsxVarName.SetKeyWord(this.keyword);
            }
        }

        /// <summary>
        /// [-プロパティ] 変数名からの表挿入モードを設定します。
        /// </summary>
        public VarInsertMode VarInsertMode { set { XlsxVarName.insertMode = (int)value; } }

        /// <summary>
        /// [-プロパティ] 式の再計算時の演算結果初期化フラグを設定します
        /// </summary>
        public bool InitFormulaAnswer
        {
            set
            {
                // The flag is stored on the book info and takes effect when formulas are
                // recalculated.
                if (!IsValid()) { return; }
                xlsxBookInfo.initFormulaAnswer = value;
            }
        }
        /// <summary>
        /// [-プロパティ] 画像デリートフラグを設定します
        /// </summary>
        public bool ImageFileNonDeleteMode
        {
            set
            {
                if (!IsValid()) { return; }
                // Forwarded to the book data, which keeps the image-file delete mode.
                xlsxBookInfo.xlsxBookData.SetImageFileNonDeleteMode(value);
            }
        }

        /// <summary>
        /// [-プロパティ] シートの可視状態を取得します
        /// </summary>
        public bool IsVisibleSheet
        {
            get
            {
                // An invalid instance reports the sheet as visible.
                if (!this.IsValid()) { return true; }

                // Excel シートないなら 超終了
                if (this.xlsxBookInfo.xlsxSheetData == null)
                {
                    this.SetError(ErrorNo.BookIsNotOpen);
                    return true;
                }
                // The sheet state text is visible, hidden or veryHidden; a missing state comes
                // back as null.
                string str = this.xlsxBookInfo.xlsxSheetData.GetSheetState();
                // visible（表示）, hidden（非表示）, veryHidden（一般の操作では再表示できない）
                if (str != null)
                {
                    // Only hidden, compared without case, returns false; veryHidden and a null
                    // state both fall through to true, so "VeryHidden" reports visible.
                    if (string.Compare("hidden", str, true) == 0)
                    {
                        return false;
                    }
                }
                return true;
            }
        }

        /// <summary>
        /// [-プロパティ] 一時ファイルパスを設定します。
        /// </summary>
        public string TemporaryPath
        {
            set
            {
                // An empty path is ignored and the previous temporary path is kept, with no error
                // set.
                if (string.IsNullOrEmpty(value))
                {
                    return;
                }

                if (value.Length > _MAX_PATH)
                {
                    SetError(ErrorNo.ParameterError);
                    return;
                }
                temporaryPath = value;
            }
        }

        /// <summary>
        /// [-プロパティ] シート番号を設定します
        /// </summary>
        public int SheetNo
        {
            set
            {
                if (!IsValid()) { return; }

                // Negative indexes are rejected here; an index past the last sheet is caught by
                // SelectSheet returning null.
                if (value < 0)
                {
                    SetError(ErrorNo.ParameterError);
                    return;
                }

                // シートデータ構造取得
                XlsxSheetData sheetData = xlsxBookInfo.xlsxBookData.SelectSheet(value);
                // A null sheet is reported as BookIsNotOpen, and neither sheetNo nor the current
                // sheet is changed.
                if (sheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return;
                }
                // sheetNo and xlsxSheetData are updated together, so the number and the sheet the
                // cell properties use stay in step.
                xlsxBookInfo.sheetNo = value;
                xlsxBookInfo.xlsxSheetData = sheetData;
            }
        }

        /// <summary>
        /// [-プロパティ] シートの名称を設定/取得します
        /// </summary>
        public string SheetName
        {
            set
            {
                if (!IsValid()) { return; }

                if (string.IsNullOrEmpty(value))
                {
                    return;
                }
                // Sheet names longer than 31 characters are rejected, matching Excel's sheet-name
                // length limit.
                if (value.Length > 31)
                {
                    SetError(ErrorNo.ParameterError);
                    return;
                }

                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return;
                }
                // Renames only the current sheet chosen through SheetNo.
                xlsxBookInfo.xlsxSheetData.SetSheetName(value);
            }

            get
            {
                if (!IsValid()) { return ""; }

                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return "";
                }
                // Returns the name of the current sheet, or an empty string when the instance is
                // invalid or no sheet is selected.
                return xlsxBookInfo.xlsxSheetData.GetSheetName();
            }
        }
        /// <summary>
        /// [-プロパティ] ブックのSheetの総数を取得します
        /// </summary>
        public int SheetCount { get { if (!IsValid()) { return -1; } return xlsxBookInfo.xlsxBookData.GetSheetCount(); } }

        /// <summary>
        /// [-プロパティ] ブックのSheetのOpen直後アクティブシート番号を設定/取得します
        /// </summary>
        public int ActiveSheet
        {
            get
            {
                if (!IsValid()) { return -1; }
                // Reads the sheet index that is active when the book is opened, from the book data
                // rather than the current sheet.
                return xlsxBookInfo.xlsxBookData.GetActiveSheet();
            }
            set
            {
                if (!IsValid()) { return; }
                // The value is passed through without a range check here; SetActiveSheet decides
                // what it accepts.
                xlsxBookInfo.xlsxBookData.SetActiveSheet(value);
            }
        }

        /// <summary>
        /// [-プロパティ] シートタブ選択状態を設定します。
        /// </summary>
        public bool TabSelected
        {
            set
            {
                if (!IsValid()) { return; }

                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return;
                }

                // シートタブ選択状態を設定
                bool flag = xlsxBookInfo.xlsxSheetData.SetTabSelected(value);
                // SetTabSelected returns false for a value it rejects, which is reported as
                // ParameterError.
                if (!flag)
                {
                    SetError(ErrorNo.ParameterError);
                }
            }
        }

        /// <summary>
        /// [-プロパティ] ブックの標準フォント名を設定します
        /// </summary>
        public string DefaultFontName
        {
            set
            {
                if (!IsValid()) { return; }

                if (string.IsNullOrEmpty(value))
                {
                    return;
                }
                // Names longer than 32 characters are rejected with ParameterError.
                if (value.Length > 32)
                {
                    SetError(ErrorNo.ParameterError);
                    return;
                }

                /// フォントIndexは0と等しくブックの標準フォントのはずです
                xlsxBookInfo.xlsxBookData.SetDefaultFont(value, 0);
                // Zeroing both cached widths marks them for recomputation, because column widths
                // depend on the standard font.
                xlsxBookInfo.defaultFontName = value;
                /// 標準文字サイズキャッシュをクリア
                xlsxBookInfo.defaultColWidth = xlsxBookInfo.defaultCharWidth = 0;
            }
        }

        /// <summary>
        /// [-プロパティ] ブックの標準フォントサイズを設定します
        /// </summary>
        public double DefaultFontPoint
        {
            set
            {
                if (!IsValid()) { return; }

                // 1～409
                if (value < 1 || value > 409)
                {
                    SetError(ErrorNo.ParameterError);
                    return;
                }

                // フォントIndexは0と等しくブックの標準フォントのはずです
                xlsxBookInfo.xlsxBookData.SetDefaultFont(null, value);
                xlsxBookInfo.defaultFontPoint = value;
                /// 標準文字サイズキャッシュをクリア
                xlsxBookInfo.defaultColWidth = xlsxBookInfo.defaultCharWidth = 0;

                // 標準文字サイズを計算
                SetDefaultWidth();
                // セルの高さを設定する
                double high = 0;
                // From 11 points up the size is turned into pixels at 96 dpi, rounded, scaled by
                // 1.2, truncated and turned back into points: 11 pt gives 14.67+0.5, so 15 px,
                // then 18 px, then 13.5 pt; 12 pt gives 16 px, then 19 px, then 14.25 pt.
                if (xlsxBookInfo.defaultFontPoint >= 11)
                {
                    high = (int)(xlsxBookInfo.defaultFontPoint * 96 / 72 + 0.5);
                    high = (int)(high * 1.2) * 0.75; /*一意な倍率*/
                }
                else
                {
                    // Below 11 points the height is the truncated size plus 6, times 0.75: 10 pt
                    // gives 16 × 0.75 = 12.
                    high = (int)(xlsxBookInfo.defaultFontPoint + 6) * 0.75;
                }
                // Row -1 sets the sheet's default row height; the RowHeight getter reads the same
                // -1 entry for rows with no height of their own.
                xlsxBookInfo.xlsxSheetData.SetRowHeight(-1, high);
            }
        }

        /// <summary>
        /// [-プロパティ] シートのグリッド線表示モードを設定します
        /// </summary>
        public bool ModeGrid
        {
            set
            {
                if (!IsValid()) { return; }

                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return;
                }
                // On success SetError is called with NoError, so an error left over from an
                // earlier call is cleared.
                ErrorNo error = ErrorNo.NoError;
                // グリッド線表示状態を設定
                if (!xlsxBookInfo.xlsxSheetData.SetShowGridLines(value))
                {
                    error = ErrorNo.ParameterError;
                }
                SetError(error);
            }
        }

        /// <summary>
        /// [-プロパティ] シートの表示倍率を設定します。
        /// </summary>
        public int Zoom
        {
            set
            {
                if (!IsValid()) { return; }

                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return;
                }
                // SetZoom validates the scale itself; a refused value becomes ParameterError, and
                // success clears the last error.
                ErrorNo error = ErrorNo.NoError;
                // 表示倍率設定を行います。
                if (!xlsxBookInfo.xlsxSheetData.SetZoom(value))
                {
                    error = ErrorNo.ParameterError;
                }
                SetError(error);
            }
        }

        /// <summary>
        /// [-プロパティ] ヘッダ・フッタの表示設定を行います。
        /// </summary>
        public HeaderFooterMode HeaderFooterMode
        {
            set
            {
                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return;
                }

                // ヘッダ・フッタの表示設定を行います。
                xlsxBookInfo.xlsxSheetData.SetHeaderFooterMode((int)value);
            }
        }

        /// <summary>
        /// [-プロパティ] シートのゼロ値表示モードを取得します
        /// </summary>
        public bool IsDspZeros
        {
            get
            {
                if (!IsValid()) { return true; }

                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return true;
                }
                // Returns the sheet's show-zeros setting; an invalid instance or a missing sheet
                // reports true.
                return xlsxBookInfo.xlsxSheetData.GetShowZeros();
            }
        }

        /// <summary>
        /// [-プロパティ] セルの幅を設定/取得を行います。
        /// </summary>
        public double ColWidth
        {
            set
            {
                if (!IsValid()) { return; }

                // Excel シートないなら 超終了
                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return;
                }

                // Works on a local copy so that the cellString field is left unchanged while the
                // ranges are applied.
                string cellString = this.cellString;
                string next = null;
                string varName = null;
                ErrorNo error = ErrorNo.NoError;
                // One pass handles one range, and the loop continues while CellToPosition leaves
                // text in next and no write has failed.
                do
                {
                    // セル文字列をセルポジションに変換します。
                    Rectangle pos = CellToPosition(xlsxBookInfo.xlsxBookData,
                        cellString, ref next, ref varName);

                    // A variable name moves the parsed position by the offsets of the name's first
                    // definition, and only when that definition is a cell, not a text box.
                    if (!string.IsNullOrEmpty(varName))
                    {
                        if (streamMode == StreamMode.TrueStreamMode)
                        {
                            // ストリームモードでは読み込みは実行できません。
                            SetError(ErrorNo.CantUseSStreamMode);
                            return;
                        }
                        int index = -1;
                        int cnt = -1;
                        bool get = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition
                            (varName, ref index, ref cnt);
                        if (get)
                        {
                            XlsxVarNameDef varNameDef =
                                xlsxBookInfo.xlsxSheetData.GetVarNameDef(index);
                            if (varNameDef.txtBoxId == 0 && varNameDef.txBody == null)
                            {
                                pos.X += varNameDef.sx;
                                pos.Y += varNameDef.sy;
                            }
                        }
                        // An unknown name, or one with no definitions, stops the call with
                        // CantDecideRange before anything is written.
                        if (!get || cnt == 0)
                        {
                            SetError(ErrorNo.CantDecideRange);
                            return;
                        }
                    }
                    // Both coordinates at -1 mean CellToPosition could not parse the address.
                    if (pos.X == -1 && pos.Y == -1)
                    {
                        SetError(ErrorNo.CellPositionError);
                        return;
                    }
                    // An end column of -1 means a single cell, so the loop runs from X to X.
                    if (pos.Width == -1)
                    {
                        pos.Width = pos.X;
                    }
                    /// pxを幅に変換
                    /// Excelの幅調整メカニズムは標準文字ごとに比率があるので
                    /// スクリーンピクセル比率を適応します
                    double width = value;
                    // The requested width is converted to the stored width: 10 becomes 10.625, and
                    // a width below 1 is multiplied by 1.625, so 0.5 becomes 0.8125. Zero and
                    // negative values are stored unchanged.
                    if (width >= 1)
                    {
                        width += 0.625;
                    }
                    else if (width > 0)
                    {
                        width += 0.625 * width;
                    }
                    /// 配置範囲を同じにする
                    for (int zz = pos.X; zz <= pos.Width; zz++)
                    {
                        // The first column that cannot be written ends the loop with NotWrite;
                        // columns already set keep their new width.
                        bool set = xlsxBookInfo.xlsxSheetData.SetColWidth(zz, width);
                        if (!set)
                        {
                            error = ErrorNo.NotWrite;
                            break;
                        }
                    }

                    // 次の範囲にカーソル位置を変更
                } while (!string.IsNullOrEmpty(next) && error == ErrorNo.NoError);

                SetError(error);
            }

            // Reads the width of the first column of the first range only; any further ranges in
            // the address are ignored.
            get
            {
                if (!IsValid()) { return 0; }

                // Excel シートないなら 超終了
                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return 0;
                }
                string cellString = this.cellString;
                string next = null;
                string varName = null;

                // セル文字列をセルポジションに変換します。
                Rectangle pos = CellToPosition(xlsxBookInfo.xlsxBookData,
                    cellString, ref next, ref varName);

                if (!string.IsNullOrEmpty(varName))
                {
                    if (streamMode == StreamMode.TrueStreamMode)
                    {
                        // ストリームモードでは読み込みは実行できません。
                        SetError(ErrorNo.CantUseSStreamMode);
                        return 0;
                    }
                    int index = -1;
                    int cnt = -1;
                    bool get = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition
                        (varName, ref index, ref cnt);
                    if (get)
                    {
                        XlsxVarNameDef varNameDef =
                            xlsxBookInfo.xlsxSheetData.GetVarNameDef(index);
                        if (varNameDef.txtBoxId == 0 && varNameDef.txBody == null)
                        {
                            pos.X += varNameDef.sx;
                            pos.Y += varNameDef.sy;
                        }
                    }
                    if (!get || cnt == 0)
                    {
                        SetError(ErrorNo.CantDecideRange);
                        return 0;
                    }
                }
                if (pos.X == -1 && pos.Y == -1)
                {
                    SetError(ErrorNo.CellPositionError);
                    return 0;
                }

                double pixcell = -1;
                // The width starts at -1, so if GetColWidth finds no width of its own for the
                // column the value stays negative and the sheet default (column -1) is read
                // instead.
                xlsxBookInfo.xlsxSheetData.GetColWidth(pos.X, ref pixcell);
                // A stored width of 0 is returned as is, without the offset conversion below.
                if (pixcell == 0) { return pixcell; }
                if (pixcell < 0)
                {
                    /// 列幅の指定の無い幅をもって来る
                    xlsxBookInfo.xlsxSheetData.GetColWidth(-1, ref pixcell);
                }
                double value = pixcell;
                /// pxを幅に変換
                /// ユーザの入力と合わせるためにオフセットを修正した。
                if (pixcell >= 1.625) { value = pixcell - 0.625; }
                else if (pixcell > 0) { value = pixcell / 1.625; }
                // 第二位で丸める
                long v1 = (long)(value * 100 + (pixcell < 0 ? -0.5 : 0.5));
                value = v1 / 100.0;
                return value;
            }
        }

        /// <summary>
        /// [-プロパティ] セルの高さを設定/取得を行います。
        /// </summary>
        public double RowHeight
        {
            set
            {
                if (!IsValid()) { return; }

                // Negative heights are rejected before any cell address is parsed.
                if (value < 0)
                {
                    SetError(ErrorNo.ParameterError);
                    return;
                }

                // Excel シートないなら 超終了
                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return;
                }
                // Local copy of the address, so the cellString field is left unchanged while the
                // ranges are applied.
                string cellString = this.cellString;
                string next = null;
                string varName = null;
                ErrorNo error = ErrorNo.NoError;
                do
                {
                    // セル文字列をセルポジションに変換します。
                    Rectangle pos = CellToPosition(xlsxBookInfo.xlsxBookData,
                        cellString, ref next, ref varName);

                    // Same variable-name handling as ColWidth: only the first definition's offsets
                    // are applied, and only for a cell definition.
                    if (!string.IsNullOrEmpty(varName))
                    {
                        if (streamMode == StreamMode.TrueStreamMode)
                        {
                            // ストリームモードでは読み込みは実行できません。
                            SetError(ErrorNo.CantUseSStreamMode);
                            return;
                        }
                        int index = -1;
                        int cnt = -1;
                        bool get = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition
                            (varName, ref index, ref cnt);
                        if (get)
                        {
                            XlsxVarNameDef varNameDef =
                                xlsxBookInfo.xlsxSheetData.GetVarNameDef(index);
                            if (varNameDef.txtBoxId == 0 && varNameDef.txBody == null)
                            {
                                pos.X += varNameDef.sx;
                                pos.Y += varNameDef.sy;
                            }
                        }
                        if (!get || cnt == 0)
                        {
                            SetError(ErrorNo.CantDecideRange);
                            return;
                        }
                    }
                    if (pos.X == -1 && pos.Y == -1)
                    {
                        SetError(ErrorNo.CellPositionError);
                        return;
                    }
                    // An end row of -1 means a single row, so only row Y is changed.
                    if (pos.Height == -1)
                    {
                        pos.Height = pos.Y;
                    }
                    /// 配置範囲を指定した行の高さを変更する
                    for (int z = pos.Y; z <= pos.Height; z++)
                    {
                        // The height is stored unconverted, unlike column widths; the first
                        // failing row ends the loop with NotWrite.
                        bool set = xlsxBookInfo.xlsxSheetData.SetRowHeight(z, value);
                        if (!set)
                        {
                            error = ErrorNo.NotWrite;
                            break;
                        }
                    }
                    // 次の範囲にカーソル位置を変更
                } while (!string.IsNullOrEmpty(next) && error == ErrorNo.NoError);
                SetError(error);
            }

            get
            {
                if (!IsValid()) { return 0; }

                // Excel シートないなら 超終了
                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return 0;
                }
                string cellString = this.cellString;
                string next = null;
                string varName = null;

                // セル文字列をセルポジションに変換します。
                Rectangle pos = CellToPosition(xlsxBookInfo.xlsxBookData,
                    cellString, ref next, ref varName);

                if (!string.IsNullOrEmpty(varName))
                {
                    if (streamMode == StreamMode.TrueStreamMode)
                    {
                        // ストリームモードでは読み込みは実行できません。
                        SetError(ErrorNo.CantUseSStreamMode);
                        return 0;
                    }
                    int index = -1;
                    int cnt = -1;
                    bool get = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition
                        (varName, ref index, ref cnt);
                    if (get)
                    {
                        XlsxVarNameDef varNameDef =
                            xlsxBookInfo.xlsxSheetData.GetVarNameDef(index);
                        if (varNameDef.txtBoxId == 0 && varNameDef.txBody == null)
                        {
                            pos.X += varNameDef.sx;
                            pos.Y += varNameDef.sy;
                        }
                    }
                    if (!get || cnt == 0)
                    {
                        SetError(ErrorNo.CantDecideRange);
                        return 0;
                    }
                }
                if (pos.X == -1 && pos.Y == -1)
                {
                    SetError(ErrorNo.CellPositionError);
                    return 0;
                }
                /// 行の高さを取得する
                double high = 0;
                // Reads the height of the first row of the first range only.
                xlsxBookInfo.xlsxSheetData.GetRowHeight(pos.Y, ref high);
                // A result of -1 means the row has no height of its own, so the sheet's default
                // row height (row -1) is returned instead.
                if (high == -1)
                {
                    // 高さの指定が無い行は既定の行の高さを取得します。
                    xlsxBookInfo.xlsxSheetData.GetRowHeight(-1, ref high);
                }
                return high;
            }
        }

        /// <summary>
        /// [-プロパティ] 書き込むセルの文字列を指定します。
        /// </summary>
        public string Str
        {
            set
            {
                if (!IsValid()) { return; }
                // A null or empty string writes nothing and sets no error, so it cannot be used to
                // clear a cell.
                if (string.IsNullOrEmpty(value))
                {
                    return;
                }

                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return;
                }

                // A leading apostrophe is dropped, following Excel's text-prefix convention:
                // "'0123" is stored as "0123".
                string buf = value[0] == '\'' ? value.Substring(1) : value;
                string cellString = this.cellString;
                string next = null;
                string varName = null;
                ErrorNo error = ErrorNo.NoError;

                // Each pass writes one range from the address; the loop continues while next has
                // text and no write has failed.
                do
                {
                    // セル文字列をセルポジションに変換します。
                    Rectangle pos = CellToPosition(xlsxBookInfo.xlsxBookData,
                        cellString, ref next, ref varName);

                    if (!string.IsNullOrEmpty(varName))
                    {
                        // Variable-name writes are refused in stream mode, and nothing is written
                        // for any range.
                        if (streamMode == StreamMode.TrueStreamMode)
                        {
                            // ストリームモードでは書き込みは実行できません。
                            SetError(ErrorNo.CantUseSStreamMode);
                            return;
                        }
                        int getindex = -1;
                        int getcnt = -1;

                        // 変数名グループIndexを取得
                        bool argterate = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition
                            (varName, ref getindex, ref getcnt);
                        if (argterate)
                        {
                            // Writes every definition of the name, from getindex to getindex +
                            // getcnt - 1, at its sx/sy offset added to the parsed position.
                            for (int z = 0; z < getcnt; z++)
                            {
                                XlsxVarNameDef varNameDef =
                                    xlsxBookInfo.xlsxSheetData.GetVarNameDef(getindex + z);
                                // A definition with both a text-box id and a body is a text box,
                                // so its text is replaced instead of a cell being written.
                                if (varNameDef.txtBoxId != 0 && varNameDef.txBody != null)
                                {
                                    /// text-box
                                    argterate = varNameDef.txBody.ChangeString(
                                        buf);
                                }
                                else
                                {
                                    // Multi-line text needs wrap enabled; vertical centering is
                                    // the default, used when the cell's style has no alignment of
                                    // its own.
                                    if (buf.Contains("\n"))
                                    {
                                        AlignmentKey key = new AlignmentKey();
                                        int styleIndex = 0;
                                        CT_c worksheetCell = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.
                                            SelectCell(varNameDef.sx + pos.X, varNameDef.sy + pos.Y);
                                        if (worksheetCell != null)
                                        {
                                            // The cell's style index is used to read its format,
                                            // so its existing alignment can be kept; a missing
                                            // cell uses style 0.
                                            styleIndex = worksheetCell.internals;
                                        }
                                        CT_xf xf = xlsxBookInfo.xlsxBookData.GetXf(styleIndex);
                                        key.vertical = ST_VerticalAlignment.GetIndex("center"/*中央揃え*/);
                                        if (xf != null)
                                        {
                                            // 0 番 目のビットが 1 のときのみ
                                            // Alignment は適用されていることになる
                                            if ((xf.xfKey.ApplyFlags & 1) != 0)
                                            {
                                                // When bit 0 of ApplyFlags is set, the style's own
                                                // alignment replaces the centering default entirely,
                                                // so only wrapping is forced on top of it.
                                                key = xf.xfKey.alignmentKey;
                                            }
                                        }
                                        key.wrapText = 1; /*自動改行*/
                                        this.xlsxBookInfo.xlsxSheetData.SetAlignment(
                                            varNameDef.sx + pos.X, varNameDef.sy + pos.Y,
                                            varNameDef.sx + pos.X, varNameDef.sy + pos.Y, key);
                                    }
                                    /// CellValueType.TypeString
                                    argterate = xlsxBookInfo.xlsxSheetData.WriteValue(
                                        varNameDef.sx + pos.X, varNameDef.sy + pos.Y,
                                        0, buf);
                                }
                                // Stops at the first definition that cannot be written; the
                                // remaining definitions are left untouched.
                                if (!argterate) { break; }
                            }
                        }
                        if (!argterate)
                        {
                            // Both an unknown name and a failed write under a name are reported as
                            // CantDecideRange.
                            error = ErrorNo.CantDecideRange;
                        }
                    }
                    else
                    {
                        if (pos.X == -1 && pos.Y == -1)
                        {
                            SetError(ErrorNo.CellPositionError);
                            return;
                        }
                        /// 配置範囲を同じにする
                        for (int z = pos.Y; z <= (pos.Height == -1 ? pos.Y : pos.Height); z++)
                        {
                            for (int zz = pos.X; zz <= (pos.Width == -1 ? pos.X : pos.Width); zz++)
                            {
                                /*文字列を改行しているなら縦中央揃え*/
                                if (buf.Contains("\n"))
                                {
                                    AlignmentKey key = new AlignmentKey();
                                    int styleIndex = 0;
                                    CT_c worksheetCell = xlsxBookInfo.xlsxSheetData.worksheet.
                                        sheetData.SelectCell(zz, z);
                                    if (worksheetCell != null)
                                    {
                                        styleIndex = worksheetCell.internals;
                                    }
                                    CT_xf xf = xlsxBookInfo.xlsxBookData.GetXf(styleIndex);
                                    key.vertical = ST_VerticalAlignment.GetIndex("center"/*中央揃え*/);
                                    if (xf != null)
                                    {
                                        // 0 番 目のビットが 1 のときのみ
                                        // Alignment は適用されていることになる
                                        if ((xf.xfKey.ApplyFlags & 1) != 0)
                                        {
                                            key = xf.xfKey.alignmentKey;
                                        }
                                    }
                                    key.wrapText = 1; /*自動改行*/
                                    this.xlsxBookInfo.xlsxSheetData.
                                        SetAlignment(zz, z, zz, z, key);
                                }
                                /// CellValueType.TypeString
                                if (!xlsxBookInfo.xlsxSheetData.WriteValue(zz, z,
                                    0, buf))
                                {
                                    error = ErrorNo.NotWrite;
                                    break;
                                }
                            }
                            // Passes the inner loop's failure on, so that no later rows are
                            // written once one cell fails.
                            if (error != ErrorNo.NoError)
                            {
                                break;
                            }
                        }
                    }
                    // 次の範囲にカーソル位置を変更
                } while (!string.IsNullOrEmpty(next) && error == ErrorNo.NoError);
                SetError(error);
            }
            get
            {
                if (!IsValid()) { return ""; }
                // Starts as null, so a missing sheet, an empty cell or an unhandled value type
                // returns null rather than an empty string.
                string value = null;

                // Excel シートないなら 超終了
                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return value;
                }
                string cellString = this.cellString;
                string next = null;
                string varName = null;

                // セル文字列をセルポジションに変換します。
                Rectangle pos = CellToPosition(xlsxBookInfo.xlsxBookData,
                    cellString, ref next, ref varName);

                /// セルを取得する
                CT_c worksheetCell = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(pos.X, pos.Y);
                if (worksheetCell == null)
                {
                    return value;
                }
                /// セルの値を確認
                XlsxCellValue cellValue = new XlsxCellValue();
                // GetCellValue fills a value holder whose valueType selects which field carries
                // the value.
                worksheetCell.GetCellValue(ref cellValue);
                /// 文字列に変換する
                try
                {
                    switch (cellValue.valueType)
                    {
                        case XlsxCellValueType.Int64:
                            value = System.Convert.ToString(cellValue.i64Val);
                            break;
                        case XlsxCellValueType.Long:
                            value = System.Convert.ToString(cellValue.lVal);
                            break;

                        case XlsxCellValueType.Double:
                            // Uses Convert.ToString with the current culture, so the decimal
                            // separator follows the thread's culture.
                            value = System.Convert.ToString(cellValue.dblVal);
                            break;
                        case XlsxCellValueType.Error:
                            // Booleans are stored with the error type: -1 gives TRUE and 0 gives
                            // FALSE, and 1 to 7 map to Excel's error texts. Any other code gives
                            // an empty string.
                            switch (cellValue.lVal)
                            {
                                case -1:
                                    value = "TRUE";
                                    break;
                                case 0:
                                    value = "FALSE";
                                    break;
                                case 1:
                                    value = "#NULL!";
                                    break;
                                case 2:
                                    value = "#DIV/0!";
                                    break;
                                case 3:
                                    value = "#VALUE!";
                                    break;
                                case 4:
                                    value = "#REF!";
                                    break;
                                case 5:
                                    value = "#NAME?";
                                    break;
                                case 6:
                                    value = "#NUM!";
                                    break;
                                case 7:
                                    value = "#N/A";
                                    break;
                                default:
                                    value = "";
                                    break;
                            }
                            break;
                        case XlsxCellValueType.String:
                            // Plain strings and formula string results come from different fields
                            // of the value holder.
                            value = cellValue.s;
                            break;
                        case XlsxCellValueType.FormulaS:
                            value = cellValue.strVal;
                            break;
                        default:
                            // Types with no text form return null without setting an error.
                            return value;
                    }
                }
                catch
                {
                    /// 変換失敗
                    SetError(ErrorNo.NotRead);
                }
                return value;
            }
        }

        /// <summary>
        /// [-プロパティ] 書き込むセルの10進数数値を指定します。
        /// </summary>
        public int Long
        {
            set
            {
                if (!IsValid()) { return; }

                // Excel シートないなら 超終了
                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return;
                }
                string cellString = this.cellString;
                string next = null;
                string varName = null;
                ErrorNo error = ErrorNo.NoError;

                // Each pass writes the integer to one range; the loop continues while next has
                // text and no write has failed.
                do
                {
                    // セル文字列をセルポジションに変換します。
                    Rectangle pos = CellToPosition(xlsxBookInfo.xlsxBookData,
                        cellString, ref next, ref varName);

                    if (!string.IsNullOrEmpty(varName))
                    {
                        if (streamMode == StreamMode.TrueStreamMode)
                        {
                            // ストリームモードでは書き込みは実行できません。
                            SetError(ErrorNo.CantUseSStreamMode);
                            return;
                        }

                        int getindex = -1;
                        int getcnt = -1;

                        // 変数名グループIndexを取得
                        bool argterate = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition
                            (varName, ref getindex, ref getcnt);
                        if (argterate)
                        {
                            // Every definition of the variable receives the number, at its offset
                            // added to the parsed position.
                            for (int z = 0; z < getcnt; z++)
                            {
                                XlsxVarNameDef varNameDef =
                                    xlsxBookInfo.xlsxSheetData.GetVarNameDef(getindex + z);
                                if (varNameDef.txtBoxId != 0 && varNameDef.txBody != null)
                                {
                                    /// text-box
                                    argterate = varNameDef.txBody.ChangeString(
                                        value.ToString());
                                }
                                else
                                {
                                    /// CellValueType.TypeNumeric
                                    argterate = xlsxBookInfo.xlsxSheetData.WriteValue(
                                        varNameDef.sx + pos.X, varNameDef.sy + pos.Y,
                                        value, null);
                                }
                                if (!argterate) { break; }
                            }
                        }
                        if (!argterate)
                        {
                            error = ErrorNo.CantDecideRange;
                        }
                    }
                    else
                    {
                        // Both coordinates at -1 mean the address could not be parsed; the call
                        // ends before any write.
                        if (pos.X == -1 && pos.Y == -1)
                        {
                            SetError(ErrorNo.CellPositionError);
                            return;
                        }
                        /// 配置範囲を同じにする
                        for (int z = pos.Y; z <= (pos.Height == -1 ? pos.Y : pos.Height); z++)
                        {
                            for (int zz = pos.X; zz <= (pos.Width == -1 ? pos.X : pos.Width); zz++)
                            {
                                /// CellValueType.TypeNumeric
                                if (!xlsxBookInfo.xlsxSheetData.WriteValue(zz, z,
                                    value, null))
                                {
                                    error = ErrorNo.NotWrite;
                                    break;
                                }
                            }
                            if (error != ErrorNo.NoError)
                            {
                                break;
                            }
                        }
                    }
                    // 次の range にカーソル位置を変更
                } while (!string.IsNullOrEmpty(next) && error == ErrorNo.NoError);
                SetError(error);
            }
            get
            {
                // Starts at 0, so a missing sheet, an empty cell or an unhandled type returns 0.
                int value = 0;
                if (!IsValid()) { return value; }

                // Excel シートないなら 超終了
                if (xlsxBookInfo.xlsxSheetData == null)
                {
                    SetError(ErrorNo.BookIsNotOpen);
                    return value;
                }
                string cellString = this.cellString;
                string next = null;
                string varName = null;

                // セル文字列をセルポジションに変換します。
                Rectangle pos = CellToPosition(xlsxBookInfo.xlsxBookData,
                    cellString, ref next, ref varName);

                /// セルを取得する
                CT_c worksheetCell = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(pos.X, pos.Y);
                if (worksheetCell == null)
                {
                    return value;
                }
                /// セルの値を確認
                XlsxCellValue cellValue = new XlsxCellValue();
                worksheetCell.GetCellValue(ref cellValue);
                /// 数値に変換する
                try
                {
                    switch (cellValue.valueType)
                    {
                        case XlsxCellValueType.Int64:
                            // Convert.ToInt32 throws OverflowException for a 64-bit value outside
                            // the int range; the catch turns that into NotRead and 0.
                            value = System.Convert.ToInt32(cellValue.i64Val);
                            break;
                        case XlsxCellValueType.Long:
                            value = cellValue.lVal;
                            break;
                        case XlsxCellValueType.Error:
                        case XlsxCellValueType.Double:
                            value = System.Convert.ToInt32(cellValue.dblVal);
                            break;
                        case XlsxCellValueType.String:
                            // Text is parsed with Convert.ToInt32, so "12" gives 12, while "1.5"
                            // or "abc" throw FormatException, leading to NotRead and a result of
                            // 0.
                            value = System.Convert.ToInt32(cellValue.s);
                            break;
                        case XlsxCellValueType.FormulaS:
                            value = System.Convert.ToInt32(cellValue.strVal);
                            break;
                        default:
                            return value;
                    }
                }
                catch
                {
                    /// 変換失敗
                    SetError(ErrorNo.NotRead);
                }
                return value;
            }
        }

        #endregion
    }
}
