/*
 * Parses cell references and applies cell styles, borders and merges to the current sheet of the
 * XLSX workbook held in xlsxBookInfo. A target string such as cellString may be an A1 address or
 * range, a defined name, or a keyword-prefixed variable name, optionally followed by a "_[x:y]"
 * offset and further comma-separated targets. CellToPosition turns one target into a zero-based
 * rectangle whose Width and Height hold end coordinates, and hands back the rest of the string
 * through nextCell. SetCellStyles, WriteLine and WriteBox loop over those targets, resolving
 * variable names through the sheet's variable definitions, and, unless an early check returns,
 * report one final code through SetError. SetCellStyle copies the font, fill or alignment of a
 * cell's current format, changes one attribute and passes the copy to the sheet data. Colour,
 * border and pattern values pack flags, a line type or a pattern number in the top byte and a
 * palette index or RGB value in the low 24 bits.
 */
using System;
using System.Drawing;
using JalvoRia.Xlsx;

namespace JalvoRia.ExcelCreator.Xlsx
{
  // XlsxCore
  public partial class XlsxCore : IDisposable
  {
    #region methods

    // セルの結合の先頭位置を取得する
    public Point GetMergeTop(int x, int y)
    {
      // The requested position is returned unchanged unless the book is loaded, a cell exists
      // there with a known format, and the position falls inside a merged range; in that case the
      // range's top-left corner is returned instead.
      Point rtn = new Point(x, y);
			if ( !IsValid() ) {
				return rtn;
			}
      // 指定位置の属性を取得
      CT_c c = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(x, y);
      if (c==null)
      {
        // 指定位置のセルがなければ終了
        return rtn;
      }
      XlsxCellValue v = new XlsxCellValue();
      c.GetCellValue(ref v);
      // The format index comes from the cell's value record; a format index with no entry means no
      // merge correction is attempted.
      CT_xf xf = xlsxBookInfo.xlsxBookData.GetXf(v.xfno);
      if (xf == null)
      {
        // 指定位置の属性がなければ終了
        return rtn;
      }

      // 指定位置がセル結合に食い込んでいる場合は、先頭位置に補正する
      Int32 maxCount = xlsxBookInfo.xlsxSheetData.GetMergeCellCount();
      // Merged ranges are tested in stored order against a one-cell rectangle at (x, y); the first
      // range that contains it wins.
      for (Int32 i = 0; i < maxCount; i++)
      {
        Int32 mergeX = -1;
        Int32 mergeY = -1;
        Int32 mergeEX = -1;
        Int32 mergeEY = -1;
        xlsxBookInfo.xlsxSheetData.GetMergeCell(i, ref mergeX, ref mergeY, ref mergeEX, ref mergeEY);
        if (XlsxShared.IntersectRect(mergeX, mergeY, mergeEX, mergeEY, x, y, x, y))
        {
          rtn.X = mergeX;
          rtn.Y = mergeY;
          return rtn;
        }
      }

      return rtn;
    }

    /// <summary>
    /// When clearError is set, errorNo goes back to AllocatedSheetInitialize, the same code the
    /// style and border loops below use to mean no failure so far.
    /// </summary>
    void Initialize(Boolean clearError)
    {
      PositionToCell(0, 0, 0, 0);

      if (clearError)
      {
        errorNo = ErrorNo.AllocatedSheetInitialize;
      }
    }
    /// <summary>
    /// Puts a book-info record back into the not-open state: no file or embed name, sheet 0, an
    /// 11-point default font, and no stream, archive, book or sheet data. Null input is ignored.
    /// </summary>
    void InitBookInfo(XlsxBookInfo bookInfo)
    {
      if (bookInfo == null)
      {
        return;
      }

      bookInfo.openMode = OpenMode.NotOpen;
      bookInfo.sheetNo = 0;
      bookInfo.fileName = "";
      bookInfo.embedName = "";
      bookInfo.defaultFontName = "ＭＳ Ｐゴシック";
      bookInfo.defaultFontPoint = 11;
      bookInfo.outStream = null;
      bookInfo.xlsxZip = null;
      bookInfo.xlsxBookData = null;
      bookInfo.xlsxSheetData = null;
      bookInfo.defaultColWidth = 0;
      bookInfo.defaultCharWidth = 0;
      bookInfo.initFormulaAnswer = false;
    }
    /// <summary>
    /// Disposes the archive and the book data if present and clears those references, so a second
    /// call skips them; the sheet data and output stream are not touched. A full garbage collection
    /// follows.
    /// </summary>
    void TermBookInfo(XlsxBookInfo bookInfo)
    {
      if (bookInfo == null)
      {
        return;
      }
      if (bookInfo.xlsxZip != null)
      {
        bookInfo.xlsxZip.Dispose();
        bookInfo.xlsxZip = null;
      }
      if (bookInfo.xlsxBookData != null)
      {
        bookInfo.xlsxBookData.Dispose();
        bookInfo.xlsxBookData = null;
      }
      System.GC.Collect();
      bookInfo = null;
    }
    /// <summary>
    /// GetMergeTop, WriteLine and WriteBox check this first; a false result has already recorded
    /// NotEnoughMemory, so callers just return.
    /// </summary>
    Boolean IsValid()
    {
      if (xlsxBookInfo == null || xlsxBookInfo.xlsxBookData == null)
      {
        SetError(ErrorNo.NotEnoughMemory);
        return false;
      }
      return true;
    }
    /// <summary>
    /// Builds the text that CellToOffset reads back: a nonzero offset is appended as "_[x:y]", so
    /// ("A1", 2, 3) gives "A1_[2:3]" while ("A1", 0, 0) leaves "A1".
    /// </summary>
    String SetCell(string cell, Int32 x, Int32 y)
    {
      string rtn = cell;
      if (x != 0 || y != 0)
      {
        rtn = String.Format("{0}_[{1}:{2}]", rtn, x, y);
      }
      return rtn;
    }

    /// <summary>
    /// Converts zero-based column and row numbers into A1 text; an ex of -1 yields a single cell,
    /// otherwise "start:end". Columns use up to three letters: 27 becomes "AB", 701 "ZZ" and 702
    /// "AAA". Rows print one-based, so (0,0,-1,-1) gives "A1" and (0,0,2,4) gives "A1:C5".
    /// </summary>
    String PositionToCell(Int32 sx, Int32 sy, Int32 ex, Int32 ey)
    {
      Int32 length = 0;
      char[] buf = new Char[256];

      // The leading letter appears only from column 702 on, and each further 676 columns advance
      // it by one, e.g. 1378 gives "BAA".
      if (sx >= 702)
      {
        buf[length++] = (Char)('A' + ((sx - 702) / 676));
      }
      // The middle letter counts whole blocks of 26 columns minus one, wrapped into A–Z, e.g. 702
      // gives (27 - 1) % 26 = 0, the letter A.
      if (sx >= 26)
      {
        buf[length++] = (Char)('A' + (((sx / 26) - 1) % 26));
      }
      buf[length++] = (Char)('A' + (sx % 26));

      string strValue = String.Format("{0}", sy + 1);
      strValue.CopyTo(0, buf, length, strValue.Length);
      length += strValue.Length;

      if (ex == -1)
      {
        return new string(buf, 0, length);
      }

      // The range end is encoded the same way after the colon.
      buf[length++] = ':';

      if (ex >= 702)
      {
        buf[length++] = (Char)('A' + ((ex - 702) / 676));
      }
      if (ex >= 26)
      {
        buf[length++] = (Char)('A' + (((ex / 26) - 1) % 26));
      }
      buf[length++] = (Char)('A' + (ex % 26));

      strValue = String.Format("{0}", ey + 1);
      strValue.CopyTo(0, buf, length, strValue.Length);
      length += strValue.Length;

      return new string(buf, 0, length);
    }
    
    /// <summary>
    /// Extracts the "_[x:y]" offset that SetCell appends, e.g. "B2_[3:4]" gives (3,4). Without the
    /// marker or the colon it returns (0,0); a missing "]" keeps X but leaves Y at 0, and a part
    /// that is not an integer stays 0.
    /// </summary>
    Point CellToOffset(string	cell)
    {
      Point rtn = new Point(0,0);
      if (String.IsNullOrEmpty(cell))
      {
        return rtn;
      }

	    Int32 index = cell.IndexOf("_[");
	    if(index < 0){
        return rtn;
	    }

	    // Only the text after the first "_[" is read, and anything after the closing "]" is
	    // ignored.
	    string strOffset = cell.Substring(index+2);
	    index = strOffset.IndexOf(":");
	    if(index < 0){
        return rtn;
	    }

	    string val = strOffset.Substring(0,index);
	    int num = 0;
      if (int.TryParse(val, out num))
      {
        rtn.X = num;
      }

	    val = strOffset.Substring(index+1);
	    index = val.IndexOf("]");
	    if(index < 0){
        return rtn;
	    }

	    val = val.Substring(0, index);
      num = 0;
      if (int.TryParse(val, out num))
      {
        rtn.Y = num;
      }

      return rtn;
    }

    //  ブック情報, A1形式文字列
    // ,  変数名アドレス文字列出力
    Rectangle CellToPosition(XlsxBookData bookData, string cell, ref string nextCell, ref string varCell)
    {
      // Turns one target into a rectangle whose X and Y are the zero-based start and whose Width
      // and Height hold the zero-based end column and row, or -1 for a plain address with no
      // range. nextCell receives the remainder from the first comma on, comma included, which
      // callers strip with Substring(1). varCell is set only for keyword-prefixed variable names.
      nextCell = string.Empty;
      varCell = string.Empty;

      // positionモードならば、指定セルを返却
      if (cellMode == CellMode.Pos)
      {
        // In position mode cellRectangle is returned without parsing, so nextCell stays empty and
        // the callers' target loops run once.
        return cellRectangle;
      }

      // 動的な位置の指定を抜き取る
      Point offset = CellToOffset(cell);
      // Width and Height start at -1, meaning no range end until a colon is seen.
      Rectangle rtn = new Rectangle(0, 0, -1, -1);
			Int32 index = 0;
      // キーワード指定であるかを判定
		  if(string.Compare(cell, 0, keyword, 0, keyword.Length) == 0) {
		    // キーワード指定行なら
		    index = cell.IndexOf(",");
		    // A keyword-prefixed target keeps its whole text up to the first comma, or when there
		    // is none up to "_[", as the variable name. Its rectangle carries only the offset, so
		    // a "_[1:2]" suffix gives X=1 and Y=2.
		    if(index >= 0) {
          nextCell = cell.Substring(index);
		    }
		    if(index < 0) {
          index = cell.IndexOf("_[");
		    }
		    if(index >= 0) {
          cell = cell.Substring(0,index);
		    }
		    varCell = cell;
        rtn.X = offset.X;
        rtn.Y = offset.Y;
        return rtn;
		  }

		  // The address is read case-insensitively, skipping spaces. Letters build a bijective
		  // base-26 column and digits a decimal row, both one-based, into X/Y before a colon and
		  // into Width/Height after it; "b3:d5" gives X=2, Y=3, Width=4, Height=5.
		  string formatCell = cell.ToUpper();
		  bool bRange = false;
		  // bError starts true, so an empty target, or one whose first non-space character is
		  // neither a letter nor a digit, goes to the defined-name search.
		  bool bError = true;
      int i;
      for (i = 0; i < cell.Length; i++)
      {
        if (formatCell[i] != ' ')
        {
          if (formatCell[i] >= 'A' && formatCell[i] <= 'Z')
          {
            bError = false;
            if (bRange)
            {
              rtn.Width = (rtn.Width * 26) + ((formatCell[i] - 'A') + 1);
            }
            else
            {
              rtn.X = (rtn.X * 26) + ((formatCell[i] - 'A') + 1);
            }
            // Once the column value passes 0x4000 (16384) the text is treated as a name, so an
            // all-letter name such as "TOTAL", whose base-26 value is far larger, falls through to
            // the defined-name search.
            if (rtn.X > 0x4000) {
              bError = true;
            }
          }
          if (formatCell[i] >= '0' && formatCell[i] <= '9')
          {
            bError = false;
            if (bRange)
            {
              rtn.Height = (rtn.Height * 10) + (formatCell[i] - '0');
            }
            else
            {
              rtn.Y = (rtn.Y * 10) + (formatCell[i] - '0');
            }
            // Likewise, a row number above 0x100000 (1048576) ends the parse as a name.
            if (rtn.Y > 0x100000) {
              bError = true;
            }
          }
          if (bError)
          {
            break;
          }
          // A colon switches accumulation to the end corner and replaces its -1 markers with 0.
          if (formatCell[i] == ':')
          {
            bRange = true;
            rtn.Width = rtn.Height = 0;
          }
          // A comma or "_[" ends this target: a comma leaves i on it for the nextCell split below,
          // and "_[" leaves the offset to CellToOffset.
          if (formatCell[i] == ',' || formatCell[i] == '_' && i + 1 < formatCell.Length && formatCell[i + 1] == '[')
          {
            break;
          }
          // Any other underscore, a backslash (0x5C) or a character above 255 forces the name
          // path.
          if (formatCell[i] == '_' || formatCell[i] == '\x005c' || formatCell[i] >= 256)
          {
            bError = true;
            break;
          }
        }
      }

		  if(bError){
			  // セル属性指定なら

			  // セル指定以降のアドレスの切れ目を捜す
			  index = cell.IndexOf(",");
			  // Unlike the keyword path, nextCell here is cut from the upper-cased copy, so later
			  // targets are passed on in upper case. The name looked up is also the upper-cased
			  // text up to the comma or "_[".
			  if(index >= 0) {
				  nextCell = formatCell.Substring(index);
			  }
			  if(index < 0) {
				  index = cell.IndexOf("_[");
			  }
			  if(index >= 0) {
				  formatCell = formatCell.Substring(0,index);
			  }

			  // シートの中から、定義された変数名を捜す
			  rtn.X = rtn.Y = -1;
			  // X and Y become -1, so a name that is not found, or that points at another sheet,
			  // reports no position; Width and Height are not reset here.
			  string varName = formatCell;
			  DefinedNameKey definedNameKey = new DefinedNameKey();
			  definedNameKey.name = varName;
			  definedNameKey.createMode = false;
			  definedNameKey.localSheetId = xlsxBookInfo.sheetNo;
			  // The name is looked up first among names local to the current sheet and then, with
			  // localSheetId -1, among book-wide names; the loop runs at most twice.
			  while(true)
			  {
          i = bookData.SearchDefinedNameNo(definedNameKey);
				  if(i >= 0) {
					  // 定義名に、変数が見つかった
					  CT_definedName definedName = bookData.GetDefinedName(i);
					  if(definedName != null){
						  Int32 sheetID = 1;
              Int32 x = -1;
              Int32 y = -1;
						  Int32 width = -1;
              Int32 height = -1;
              FormulaCtrl formula = new FormulaCtrl();
						  formula.AnalysString(definedName.nodeValue, null, xlsxBookInfo.xlsxBookData);
						  bool found = formula.GetFirstAddress(ref sheetID, ref x, ref y, ref width, ref height);
						  // The name's formula must resolve to a first address on the sheet whose
						  // sheetId matches the current sheet, otherwise the search moves on to
						  // book-wide names. A single-cell end defaults to the start, then the
						  // offset shifts everything: an address (4,2) with "_[1:0]" gives X=5,
						  // Y=2, Width=5, Height=2.
						  if(found && Int32.Parse(xlsxBookInfo.xlsxSheetData.sheet.sheetId.value) == sheetID){
							  rtn.X = x;
							  rtn.Y = y;
                rtn.Width = width;
                rtn.Height = height;
							  if(rtn.Width == -1) {
                  rtn.Width = rtn.X;
							  }
							  if(rtn.Height == -1) {
                  rtn.Height = rtn.Y;
							  }
							  rtn.X += offset.X;
							  rtn.Y += offset.Y;
							  rtn.Width += offset.X;
							  rtn.Height += offset.Y;
							  break;
						  }
					  }
				  }
				  if(definedNameKey.localSheetId == -1) { // included Book (book local)
					  break;
				  }
				  definedNameKey.localSheetId = -1;
			  }
		  }else{
			  // セル指定なら
			  rtn.X += (offset.X - 1) ; // XY形式に変換
			  rtn.Y += (offset.Y - 1) ; // XY形式に変換
			  if(bRange){
				  rtn.Width += (offset.X - 1); // XY形式に変換
				  rtn.Height += (offset.Y - 1); // XY形式に変換
			  }
			  // i rests on a comma only when the loop broke there; the text from that comma on, in
			  // its original case, becomes nextCell.
			  if(i < cell.Length && formatCell[i] == ',') {
          nextCell = cell.Substring(i);
		    }
		  }
		  return rtn;
    }

    /// <summary>
    /// For a variable name, the position is that of the first definition entry that is not a text
    /// box (txtBoxId 0 or no txBody), plus the offset in the rectangle. The result then tells
    /// whether the name was found, even if no entry qualified and x, y were left untouched. For an
    /// address, x and y get the start, and false is returned only when both are -1.
    /// </summary>
    Boolean GetCurrentPos(XlsxBookData bookData, ref Int32 x, ref Int32 y)
    {
		  if(xlsxBookInfo.xlsxSheetData == null) {
			  SetError(ErrorNo.NoData);
			  return false;
		  }

		  string pCell = cellString;

		  string nextCell = null;
		  string varCell = null;
		  Rectangle cellScope = CellToPosition(bookData, pCell, ref nextCell, ref varCell);
		  if(!String.IsNullOrEmpty(varCell)) {
        // 変数名指定なら
			  // 位置の特定を、変数名情報から行う
			  int varIndex = -1;
        int count = -1;
        bool found = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(varCell, ref varIndex, ref count);
		    if(found) {
          for (int i = 0; i < count; i++)
          {
            XlsxVarNameDef xlsxVarNameDef = xlsxBookInfo.xlsxSheetData.GetVarNameDef(varIndex + i);
					  if(xlsxVarNameDef.txtBoxId == 0 || xlsxVarNameDef.txBody == null) {
                x = xlsxVarNameDef.sx + cellScope.X;
						    y = xlsxVarNameDef.sy + cellScope.Y;
						    break;
					  }
				  }
			  }
			  return found;
		  }else {
        x = cellScope.X;
			  y = cellScope.Y;
			  if(cellScope.X == -1 && cellScope.Y == -1) {
				  return false;
			  }
			  return true;
		  }
    }

    /// <summary>
    /// Resolves cellString to a rectangle with every corner filled. A start with an unknown column
    /// or row is replaced by the current position from GetCurrentPos, and a missing end is set to
    /// the start, so a single cell yields X == Width and Y == Height.
    /// </summary>
    Rectangle GetCellScope()
    {
		  XlsxBookData bookData = xlsxBookInfo.xlsxBookData;
		  Rectangle cellScope = new Rectangle(-1, -1, -1, -1);

		  string pCell = cellString;

		  string nextCell = null;
		  string varCell = null;
		  cellScope = CellToPosition(bookData, pCell, ref nextCell, ref varCell);
		  if(cellScope.X == -1 || cellScope.Y == -1) {
			  Int32 curX = 0;
        Int32 curY = 0;
			  GetCurrentPos(ref curX, ref curY);
			  cellScope.X = curX;
			  cellScope.Y = curY;
		  }
		  if(cellScope.Width == -1) {
			  cellScope.Width = cellScope.X;
		  }
		  if(cellScope.Height == -1) {
			  cellScope.Height = cellScope.Y;
		  }
		  return cellScope;
    }

    /// <summary>
    /// Converts A1 text through XlsxShared.A1toXY, returning the column in Width and the row in
    /// Height; the sheet id it reports is not returned.
    /// </summary>
    Size GetCellPosition(string cell)
    {
		  Size size = new Size(-1, -1);
			Int32 x = -1;
      Int32 y = -1;
      Int32 sheetId = 0;
      XlsxShared.A1toXY(cell, ref x, ref y, ref sheetId);
      size.Width = x;
      size.Height = y;
      return size;
    }

    // 列セル属性を設定する
    void SetCellStyles(CellStyles cellStyles, String s, Double dbl, Int32 val)
    {
		  // Applies one style change to each target in cellString, one comma-separated target per
		  // pass. The loop ends after the last target or at the first pass that sets errorCode,
		  // whose no-failure value is AllocatedSheetInitialize. The format, stream and position
		  // checks return early after recording their own error. The same xfKey is handed to every
		  // SetCellStyle call.
		  if(xlsxBookInfo.xlsxSheetData == null) {
			  SetError(ErrorNo.NoData);
			  return;
		  }
		  string pCell = cellString;

		  string nextCell = "";
		  string varCell = "";
		  ErrorNo errorCode = ErrorNo.AllocatedSheetInitialize;
		  bool bSuccess = false;
      XFKey xfKey = new XFKey();
      do
      {
        // 動的な位置の指定を抜き取る
        Rectangle cellScope = CellToPosition(xlsxBookInfo.xlsxBookData, pCell, ref nextCell, ref varCell);
			  // Merging needs a real range: a missing end, or one whose two corners are the same
			  // cell, is a FormatError. This also rejects variable-name targets, whose rectangle
			  // carries no end.
			  if(cellStyles == CellStyles.MergeCells) {
				  if(cellScope.Width == -1 || (cellScope.X == cellScope.Width && cellScope.Y == cellScope.Height)) {
					  SetError(ErrorNo.FormatError);
					  return;
				  }
			  }

			  // 変数名指定なら
			  if(!String.IsNullOrEmpty(varCell)) {
				  // Variable-name targets are refused with TextError in forward-only stream mode.
				  if(streamMode == StreamMode.ForwardOnly) {
					  SetError(ErrorNo.TextError);
					  return;
				  }
				  int varIndex = -1;
				  int count = -1;
				  bSuccess = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(varCell, ref varIndex, ref count);
				  if(bSuccess){
            // Each non-text-box definition entry of the name is styled at its own position plus
            // the target's offset, and the first failure stops the loop; a name found with no
            // entries leaves bSuccess true.
            for (int i = 0; i < count; i++)
            {
              XlsxVarNameDef xlsxVarNameDef = xlsxBookInfo.xlsxSheetData.GetVarNameDef(varIndex + i);
						  if(xlsxVarNameDef.txtBoxId == 0 || xlsxVarNameDef.txBody == null){
							  bSuccess = SetCellStyle(xlsxBookInfo.xlsxSheetData, xlsxVarNameDef.sx + cellScope.X, xlsxVarNameDef.sy + cellScope.Y, -1, -1,
																				cellStyles, s, dbl, val, xfKey);
							  if(!bSuccess) {
								  break;
							  }
						  }
					  }
				  }
				  if(!bSuccess) {
					  errorCode = ErrorNo.UndefinedVariable;
				  }
			  }else { // セル指定なら
				  // Both coordinates at -1 means the target did not resolve to a position,
				  // reported as UndefinedCurPos.
				  if(cellScope.X == -1 && cellScope.Y == -1) {
					  SetError(ErrorNo.UndefinedCurPos);
					  return;
				  }
				  if(cellScope.Height == -1) {
					  cellScope.Height = cellScope.Y;
				  }
				  if(cellScope.Width == -1) {
					  cellScope.Width = cellScope.X;
				  }
				  // For merges, val == 0 is passed as SetMergeCell's flag. Every other style walks
				  // the inclusive rectangle row by row, left to right, stopping at the first cell
				  // SetCellStyle rejects.
				  if(cellStyles == CellStyles.MergeCells){
					  xlsxBookInfo.xlsxSheetData.SetMergeCell(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, val == 0);
				  }else{
					  for(int y=cellScope.Y; y<=cellScope.Height; y++){
              for (int x = cellScope.X; x <= cellScope.Width; x++)
              {
					      // 指定位置を編集する
						    bSuccess = SetCellStyle(xlsxBookInfo.xlsxSheetData, x, y, -1, -1,
									      cellStyles, s, dbl, val, xfKey);
						    if(!bSuccess) {
							    break;
						    }
					    }
              if (!bSuccess)
              {
						    break;
					    }
				    }
            if (!bSuccess)
            {
					    errorCode = ErrorNo.UndefinedCellPos;
				    }
			    }
		    }

        // nextCell still starts with its comma, which Substring(1) drops before the next pass.
        if (!String.IsNullOrEmpty(nextCell))
        {
          pCell = nextCell.Substring(1);
        }
      } while (!String.IsNullOrEmpty(nextCell) && (errorCode == ErrorNo.AllocatedSheetInitialize));

      SetError(errorCode);
    }
    // 現在指定されているセルの属性を変更する
    Boolean SetCellStyle(XlsxSheetData sheetData, Int32 sx, Int32 sy, Int32 ex, Int32 ey,
                        CellStyles cellStyles, String s, Double dbl, Int32 val, XFKey xfKey)
    {
		  // Changes one attribute for the rectangle from (sx, sy) to (ex, ey), where -1 means the
		  // start cell. The new font, fill or alignment starts as a copy of the one used by the
		  // format of (sx, sy), or format 0 for an absent cell, so other attributes are kept. It
		  // returns false only when that font or fill entry is missing.
		  if(ex == -1) {
			  ex = sx;
		  }
		  if(ey == -1) {
			  ey = sy;
		  }
		  FontKey font = null;
		  FillKey fill = null;
		  AlignmentKey alignment = null;

		  Int32 xfIndex = 0;
		  var c = xlsxBookInfo.xlsxSheetData.worksheet.sheetData.SelectCell(sx, sy);
		  if(c != null){
			  // The cell's internals value serves as the format index passed to GetXf.
			  xfIndex = c.internals;
		  }

		  CT_xf xf = xlsxBookInfo.xlsxBookData.GetXf(xfIndex);
		  Int32 fontId;
		  // What gets copied depends on cellStyles falling in the FontName–FontULine,
		  // Pattern–BackColor or HorizontalAlignment–ShrinkToFit ranges. Those members must stay
		  // contiguous in the enum, or the switch below finds font, fill or alignment unset.
		  if ((Int32)cellStyles >= (Int32)CellStyles.FontName && (Int32)cellStyles <= (Int32)CellStyles.FontULine) {
			  fontId = (xf != null) ? xf.xfKey.fontId : 0;
        CT_font srcFont = xlsxBookInfo.xlsxBookData.GetFont(fontId);
			  if(srcFont == null){
				  return false;
			  }
        font = new FontKey();
			  srcFont.fontKey.CopyTo(ref font);
				font.attr.scheme = -1;
		  }
			Int32 fillId;
			if((Int32)cellStyles >= (Int32)CellStyles.Pattern && (Int32)cellStyles<= (Int32)CellStyles.BackColor){
				fillId = (xf != null)? xf.xfKey.fillId : 0;
        CT_fill srcFill = xlsxBookInfo.xlsxBookData.GetFill(fillId);
				if(srcFill == null){
					return false;
				}
        fill = new FillKey();
				srcFill.fillKey.CopyTo(ref fill);
			}
      if ((Int32)cellStyles >= (Int32)CellStyles.HorizontalAlignment && (Int32)cellStyles <= (Int32)CellStyles.ShrinkToFit)
      {
				// 配置情報を持たないセルのため、初期値として中央揃えを入れる
        alignment = new AlignmentKey();
        alignment.vertical = ST_VerticalAlignment.GetIndex("center");
				// The centred default is replaced by the format's own alignment only when bit 0 of
				// its ApplyFlags is set.
				if(xf != null && (xf.xfKey.ApplyFlags & 1) != 0) {
					xf.xfKey.alignmentKey.CopyTo(ref alignment);
				}
		  }
      ColorDefine color = null;
			switch(cellStyles) {
			case CellStyles.FontName:
				font.name = s;
				xlsxBookInfo.xlsxSheetData.SetFont(sx, sy, ex, ey, font);
				break;
			case CellStyles.FontPoint:
				font.attr.sz = dbl;
				xlsxBookInfo.xlsxSheetData.SetFont(sx, sy, ex, ey, font);
				break;
			case CellStyles.FontColor:
        color = new ColorDefine();
				// val is a palette index when IsIndex sees any of bits 28–30, otherwise a raw RGB
				// value; palette entry 0 becomes an automatic colour.
				if(IsIndex(val)) {
          UInt32 palVal = GetColorPal(val);
				  if(palVal == 0) {
            color.Set_auto(palVal);
				  }else {
            color.Set_indexed(palVal);
				  }
			  }else{
          color.Set_rgb((UInt32)val);
			  }
				font.attr.col = color;
				xlsxBookInfo.xlsxSheetData.SetFont(sx, sy, ex, ey, font);
				break;
			case CellStyles.FontStyle:
			  // Each FontStyle flag present in val stores val itself into b, i or strike. When
			  // both Superscript and Subscript are set, Subscript is applied last and wins.
			  if((val & (Int32)FontStyle.Bold) != 0){
				  font.attr.b = val;
			  }
			  if((val & (Int32)FontStyle.Italic) != 0){
				  font.attr.i = val;
			  }
			  if((val & (Int32)FontStyle.CrossedOff) != 0){
				  font.attr.strike = val;
			  }
			  if((val & (Int32)FontStyle.Superscript) != 0){
          font.attr.vertAlign = ST_VerticalAlignRun.GetIndex("superscript");
			  }
			  if((val & (Int32)FontStyle.Subscript) != 0){
					font.attr.vertAlign = ST_VerticalAlignRun.GetIndex("subscript");
			  }
			  xlsxBookInfo.xlsxSheetData.SetFont(sx, sy, ex, ey, font);
				break;
			case CellStyles.FontULine:
				font.attr.u = val;
				xlsxBookInfo.xlsxSheetData.SetFont(sx, sy, ex, ey, font);
				break;
			case CellStyles.Format:
        NumFmtKey numFmtKey = new NumFmtKey();
				numFmtKey.formatCode = s;
				xlsxBookInfo.xlsxSheetData.SetNumFmt(sx, sy, ex, ey, numFmtKey);
				break;
			case CellStyles.Pattern:
			  // The pattern number is bits 24–30 of val, and anything outside 1–19 falls back to
			  // 1. Switching from another pattern to 1 first swaps the foreground and background
			  // colours.
			  int patternType = GetPattern(val);
			  if((patternType < 1) || (patternType > 19)) {
				  patternType = 1;
			  }
			  if((fill.attr.patternType != 1) && (patternType == 1)){
				  color = fill.attr.fgcol;
				  fill.attr.fgcol = fill.attr.bgcol;
				  fill.attr.bgcol = color;
			  }
			  fill.attr.patternType = patternType;
				xlsxBookInfo.xlsxSheetData.SetFill(sx, sy, ex, ey, fill);
				break;
				case CellStyles.ForeColor:
				  // Foreground colour is ignored while the pattern is 1. With pattern 2 the new
				  // colour goes to the background, and the foreground takes the old background, or
				  // indexed colour 65 when there was none or val's low 24 bits are zero. Other
				  // patterns just replace the foreground.
				  if(fill.attr.patternType != 1){
					  color = new ColorDefine();
					  if(IsIndex(val)) {
              UInt32 palVal = GetColorPal(val);
						  if(palVal == 0) {
                color.Set_auto(1);
						  }else {
              color.Set_indexed(palVal);
						  }
					  }else{
              color.Set_rgb((UInt32)val);
					  }
					  if(fill.attr.patternType == 2){
						  // しましまだったら、背景と逆転する
						  if(fill.attr.bgcol.validFlgs != 0 && GetColorPal(val) != 0){
							  fill.attr.fgcol = fill.attr.bgcol;
						  }else{
							  fill.attr.fgcol.Set_indexed(65);
						  }
						  fill.attr.bgcol = color;
					  }else{
						  fill.attr.fgcol = color;
					  }
					  xlsxBookInfo.xlsxSheetData.SetFill(sx, sy, ex, ey, fill);
				  }
				  break;
			  case CellStyles.BackColor:
					color = new ColorDefine();
          if (IsIndex(val))
          {
            UInt32 palVal = GetColorPal(val);
            if (palVal == 0)
            {
              color.Set_auto(1);
            }
            else
            {
              color.Set_indexed(palVal);
            }
          }
          else
          {
            color.Set_rgb((UInt32)val);
          }
				  // With a pattern of 2 or less the fill becomes solid, the old foreground moves
				  // to the background and the new colour becomes the foreground; higher pattern
				  // numbers only get a new background.
				  if(fill.attr.patternType <= 2){
					  fill.attr.patternType = ST_PatternType.GetIndex("solid");
					  fill.attr.bgcol = fill.attr.fgcol;
					  fill.attr.fgcol = color;
				  }else {
					  fill.attr.bgcol = color;
				  }
          xlsxBookInfo.xlsxSheetData.SetFill(sx, sy, ex, ey, fill);
				  break;
				case CellStyles.HorizontalAlignment:
				  // A val of 20 or more selects horizontal alignment index val - 19, so 20 gives
				  // 1; lower values mean left alignment with val as the indent level.
				  if(val >= 20) {
					  alignment.horizontal = val -20 + 1;
				  }else{
					  alignment.horizontal = ST_HorizontalAlignment.GetIndex("left");
					  alignment.indent = val;
				  }
				  xlsxBookInfo.xlsxSheetData.SetAlignment(sx, sy, ex, ey, alignment);
				  break;
				case CellStyles.VerticalAlignment:
					alignment.vertical = val;
					xlsxBookInfo.xlsxSheetData.SetAlignment(sx, sy, ex, ey, alignment);
					break;
				case CellStyles.Orientation:
          // Named orientations map to fixed rotations: 0, _MAX_FORMAT, 0x5A (90) and 0xB4 (180).
          // Other values are degrees: only -90..90 and 103 are kept, anything else becomes 0, and
          // a negative angle is stored as |val - 90|, so -30 becomes 120 and -90 becomes 180.
          switch ((Orientation)val)
          {
          case Orientation.Horizontal:
            alignment.textRotation = 0;
            break;
          case Orientation.Vertical:
            alignment.textRotation = _MAX_FORMAT;
            break;
          case Orientation.CounterClock90:
            alignment.textRotation = 0x5A;
            break;
          case Orientation.Clock90:
            alignment.textRotation = 0xB4;
            break;
          default:
            if (val < -90 || (90 < val && val < 103) || 103 < val)
            {
              val = 0;
            }
            if (val < 0)
            {
              val = Math.Abs(val - 90);
            }
            alignment.textRotation = val;
            break;
          }
          xlsxBookInfo.xlsxSheetData.SetAlignment(sx, sy, ex, ey, alignment);
          break;
				case CellStyles.WrapText:
          // Wrap and shrink flags are normalised to 0 or 1 whatever nonzero value is given.
          alignment.wrapText = (val != 0) ? 1 : 0;
					xlsxBookInfo.xlsxSheetData.SetAlignment(sx, sy, ex, ey, alignment);
					break;
				case CellStyles.ShrinkToFit:
          alignment.shrinkToFit = (val != 0) ? 1 : 0;
					xlsxBookInfo.xlsxSheetData.SetAlignment(sx, sy, ex, ey, alignment);
					break;
      }
      return true;
    }

    // 罫線を描く
    void WriteLine(CellStyles cellStyles, BorderStyle borderStyle, Int32 borderColor)
    {
		  // Draws one border edge, left, top, right, bottom or a diagonal, on each target in
		  // cellString, using the same comma-separated loop and error scheme as SetCellStyles. The
		  // colour is encoded once before the loop and reused for every target.
		  if(!IsValid()) {
			  return;
		  }
		  if(xlsxBookInfo.xlsxSheetData == null) {
			  SetError(ErrorNo.NoData);
			  return;
		  }
		  string pCell = cellString;

		  string nextCell = "";
		  string varCell = "";
      ErrorNo errorCode = ErrorNo.AllocatedSheetInitialize;
      bool bResult = false;

      BorderDefine borderDefine = new BorderDefine();
      if (IsIndex(borderColor))
      {
        UInt32 palVal = GetColorPal(borderColor);
        if (palVal == 0)
        {
          borderDefine.col.Set_auto(palVal);
        }
        else
        {
          borderDefine.col.Set_indexed(palVal);
        }
      }
      else
      {
        borderDefine.col.Set_rgb((UInt32)borderColor);
      }
		  // The style number is the top byte of borderStyle plus one, e.g. 0x02000000 gives 3.
		  borderDefine.styleNo = GetLineType((Int32)borderStyle) + 1;
      do
      {
			  // 動的な位置の指定を抜き取る
        Rectangle cellScope = CellToPosition(xlsxBookInfo.xlsxBookData, pCell, ref nextCell, ref varCell);
			  // A target without a range end is narrowed to its start cell before drawing.
			  if(cellScope.Height == -1) {
				  cellScope.Height = cellScope.Y;
			  }
			  if(cellScope.Width == -1) {
				  cellScope.Width = cellScope.X;
			  }
			  // 変数名指定なら
			  if(!String.IsNullOrEmpty(varCell)) {
				  Int32 varIndex = -1;
          Int32 count = -1;
          bResult = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(varCell, ref varIndex, ref count);
				  if(bResult){
            for (int i = 0; i < count; i++)
            {
              XlsxVarNameDef xlsxVarNameDef = xlsxBookInfo.xlsxSheetData.GetVarNameDef(varIndex + i);

						  if(xlsxVarNameDef.txtBoxId == 0 || xlsxVarNameDef.txBody == null){
                Int32 writeX = cellScope.X + xlsxVarNameDef.sx;
							  Int32 writeY = cellScope.Y + xlsxVarNameDef.sy;
							  // Each variable entry gets the edge on its own single cell; DiagLine
							  // is called with 2 for LineRightUp and 1 for LineLeftUp.
							  switch(cellStyles) {
							    case CellStyles.LineLeft:
								    bResult = xlsxBookInfo.xlsxSheetData.LeftLine(writeX, writeY, writeX, writeY, borderDefine);
								    break;
							    case CellStyles.LineTop:
								    bResult = xlsxBookInfo.xlsxSheetData.OverLine(writeX, writeY, writeX, writeY, borderDefine);
								    break;
							    case CellStyles.LineRight:
								    bResult = xlsxBookInfo.xlsxSheetData.RightLine(writeX, writeY, writeX, writeY, borderDefine);
								    break;
							    case CellStyles.LineBottom:
								    bResult = xlsxBookInfo.xlsxSheetData.UnderLine(writeX, writeY, writeX, writeY, borderDefine);
								    break;
							    case CellStyles.LineRightUp:
								    bResult = xlsxBookInfo.xlsxSheetData.DiagLine(writeX, writeY, writeX, writeY, borderDefine, 2);
								    break;
							    case CellStyles.LineLeftUp:
								    bResult = xlsxBookInfo.xlsxSheetData.DiagLine(writeX, writeY, writeX, writeY, borderDefine, 1);
								    break;
							    default:
								    break;
							  }
							  if(!bResult) {
								  break;
							  }
						  }
					  }
				  }
				  // A failure ends the target loop with UndefinedVariable for names, or
				  // UndefinedCellPos for addresses below.
				  if(!bResult) {
					  errorCode = ErrorNo.UndefinedVariable;
				  }
			  }else { // セル指定なら
				  // For an address, the whole rectangle is passed to the sheet data in one call
				  // per edge.
				  switch(cellStyles) {
				    case CellStyles.LineLeft:
					    bResult = xlsxBookInfo.xlsxSheetData.LeftLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine);
					    break;
				    case CellStyles.LineTop:
					    bResult = xlsxBookInfo.xlsxSheetData.OverLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine);
					    break;
				    case CellStyles.LineRight:
					    bResult = xlsxBookInfo.xlsxSheetData.RightLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine);
					    break;
				    case CellStyles.LineBottom:
					    bResult = xlsxBookInfo.xlsxSheetData.UnderLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine);
					    break;
				    case CellStyles.LineRightUp:
					    bResult = xlsxBookInfo.xlsxSheetData.DiagLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine, 2);
					    break;
				    case CellStyles.LineLeftUp:
					    bResult = xlsxBookInfo.xlsxSheetData.DiagLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine, 1);
					    break;
				    default:
					    break;
				  }
				  if(!bResult) {
					  errorCode = ErrorNo.UndefinedCellPos;
				  }
			  }

        if (!String.IsNullOrEmpty(nextCell))
        {
          pCell = nextCell.Substring(1);
        }
      } while (!String.IsNullOrEmpty(nextCell) && (errorCode == ErrorNo.AllocatedSheetInitialize));

      SetError(errorCode);
    }
    // 連続した矩形の罫線を描く
    void WriteBox(BorderStyle borderStyle, BoxType boxType, Int32 borderColor)
    {
		  // Draws box-style borders over each target in cellString, with the same target loop,
		  // colour encoding and error codes as WriteLine. boxType picks the sheet-data routine:
		  // Left uses LtcLine, Top OverLine, Bottom UnderLine, Right LeftLine, Middle RightLine,
		  // and any other value BoxLine.
		  if(!IsValid()) {
			  return;
		  }
		  if(xlsxBookInfo.xlsxSheetData == null) {
			  SetError(ErrorNo.NoData);
			  return;
		  }
		  string pCell = cellString;

		  string nextCell = "";
		  string varCell = "";
      ErrorNo errorCode = ErrorNo.AllocatedSheetInitialize;
		  bool bResult = false;

      BorderDefine borderDefine = new BorderDefine();
      if (IsIndex(borderColor))
      {
        UInt32 palVal = GetColorPal(borderColor);
        if (palVal == 0)
        {
          borderDefine.col.Set_auto(palVal);
        }
        else
        {
          borderDefine.col.Set_indexed(palVal);
        }
      }
      else
      {
        borderDefine.col.Set_rgb((UInt32)borderColor);
      }
      borderDefine.styleNo = GetLineType((Int32)borderStyle) + 1;
      do
      {
        Rectangle cellScope = CellToPosition(xlsxBookInfo.xlsxBookData, pCell, ref nextCell, ref varCell);
			  // 変数名指定なら
			  if(!String.IsNullOrEmpty(varCell)) {
				  Int32 varIndex = -1;
          Int32 count = -1;
          bResult = xlsxBookInfo.xlsxSheetData.GetVarIndexPosition(varCell, ref varIndex, ref count);
				  if(bResult){
            for (int i = 0; i < count; i++)
            {
              XlsxVarNameDef xlsxVarNameDef = xlsxBookInfo.xlsxSheetData.GetVarNameDef(varIndex + i);

						  if(xlsxVarNameDef.txtBoxId == 0 || xlsxVarNameDef.txBody == null) {
                Int32 writeX = cellScope.X + xlsxVarNameDef.sx;
							  Int32 writeY = cellScope.Y + xlsxVarNameDef.sy;
							  switch(boxType) {
							    case BoxType.Left:
								    bResult = xlsxBookInfo.xlsxSheetData.LtcLine(writeX, writeY, writeX, writeY, borderDefine);
								    break;
							    case BoxType.Top:
								    bResult = xlsxBookInfo.xlsxSheetData.OverLine(writeX, writeY, writeX, writeY, borderDefine);
								    break;
							    case BoxType.Bottom:
								    bResult = xlsxBookInfo.xlsxSheetData.UnderLine(writeX, writeY, writeX, writeY, borderDefine);
								    break;
							    case BoxType.Right:
								    bResult = xlsxBookInfo.xlsxSheetData.LeftLine(writeX, writeY, writeX, writeY, borderDefine);
								    break;
							    case BoxType.Middle:
								    bResult = xlsxBookInfo.xlsxSheetData.RightLine(writeX, writeY, writeX, writeY, borderDefine);
								    break;
							    default:
								    bResult = xlsxBookInfo.xlsxSheetData.BoxLine(writeX, writeY, writeX, writeY, borderDefine);
								    break;
							  }
							  if(!bResult) {
								  break;
							  }
						  }
					  }
				  }
				  if(!bResult) {
					  errorCode = ErrorNo.UndefinedVariable;
				  }
			  }else { // セル指定なら
				  // Here the end defaults to the start only for addresses, inside the address
				  // branch.
				  if(cellScope.Height == -1) {
					  cellScope.Height = cellScope.Y;
				  }
				  if(cellScope.Width == -1) {
					  cellScope.Width = cellScope.X;
				  }
				  switch(boxType) {
				    case BoxType.Left:
					    bResult = xlsxBookInfo.xlsxSheetData.LtcLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine);
					   break;
            case BoxType.Top:
					    bResult = xlsxBookInfo.xlsxSheetData.OverLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine);
					    break;
            case BoxType.Bottom:
					    bResult = xlsxBookInfo.xlsxSheetData.UnderLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine);
					    break;
            case BoxType.Right:
					    bResult = xlsxBookInfo.xlsxSheetData.LeftLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine);
					    break;
			      case BoxType.Middle:
					    bResult = xlsxBookInfo.xlsxSheetData.RightLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine);
					    break;
				    default:
					    bResult = xlsxBookInfo.xlsxSheetData.BoxLine(cellScope.X, cellScope.Y, cellScope.Width, cellScope.Height, borderDefine);
					    break;
				  }
				  if(!bResult) {
					  errorCode = ErrorNo.UndefinedCellPos;
				  }
			  }

        if (!String.IsNullOrEmpty(nextCell))
        {
          pCell = nextCell.Substring(1);
        }
      } while (!String.IsNullOrEmpty(nextCell) && (errorCode == ErrorNo.AllocatedSheetInitialize));

      SetError(errorCode);
    }

    //  罫線描画属性
    Int32 GetLineType(Int32 val)
    {
		  // Returns the packed value shifted down by 24 bits, its line type; 0x03000000 gives 3.
		  return val >> 24;
    }

    // 色パレット情報
    UInt32 GetColorPal(Int32 val)
    {
      // Keeps the low 24 bits, the palette index or RGB part, e.g. 0x10000005 gives 5.
      return (UInt32)val & 0x00ffffff;
    }

    // 描画属性
    Int32 GetPattern(Int32 val)
    {
      // Takes bits 24–30 as the pattern number; the unsigned shift and the 0x7F mask drop bit 31,
      // so 0x85000000 gives 5.
      return ((Int32)((UInt32)val >> 24) & 0x7F);
    }

    /// <summary>
    /// A packed colour counts as a palette index when any of bits 28–30 is set, so 0x10000005 is
    /// index 5, while 0x00FF0000 is taken as RGB.
    /// </summary>
    Boolean IsIndex(Int32 val)
    {
      if (((UInt32)val & 0x70000000) == 0)
      {
        return false;
      }
      return true;
    }

    #endregion

  }
}
