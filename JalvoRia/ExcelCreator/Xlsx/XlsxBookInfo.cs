using System.IO;
using JalvoRia.Xlsx;

namespace JalvoRia.ExcelCreator.Xlsx {
	//
	// XlsxBookInfoのクラスです
	//
	internal class XlsxBookInfo {
		//
		// xlsxZipのmemberです
		//
		internal XlsxZip xlsxZip;
		//
		// xlsxBookDataのmemberです
		//
		internal XlsxBookData xlsxBookData;
		//
		// xlsxSheetDataのmemberです
		//
		internal XlsxSheetData xlsxSheetData;
		//
		// openModeのmemberです
		//
		internal OpenMode openMode;
		//
		// sheetNoのmemberです
		//
		internal int sheetNo;
		//
		// fileNameのmemberです
		//
		internal string fileName;
		//
		// embedNameのmemberです
		//
		internal string embedName;
		//
		// defaultFontNameのmemberです
		//
		internal string defaultFontName;
		//
		// defaultFontPointのmemberです
		//
		internal double defaultFontPoint;
		//
		// defaultColWidthのmemberです
		//
		internal int defaultColWidth;
		//
		// defaultCharWidthのmemberです
		//
		internal int defaultCharWidth;
		//
		// outStreamのmemberです
		//
		internal Stream outStream;
		//
		// initFormulaAnswerのmemberです
		//
		internal bool initFormulaAnswer;
	}
}
