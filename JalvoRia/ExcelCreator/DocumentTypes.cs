namespace JalvoRia.ExcelCreator {
	/// <summary>Kind of the workbook file: Excel97 (.xls) or Excel2007 (.xlsx).</summary>
	public enum ExcelFileType {
		Excel97 = 0,
		Excel2007 = 1,
	}

	/// <summary>How images are embedded in a PDF.</summary>
	public enum ImageType {
		Auto = 0,
		Jpeg = 1,
		Png = 2,
	}

	/// <summary>Kind of the report a Document holds.</summary>
	public enum ReportType {
		Excel = 0,
	}

	/// <summary>Horizontal text alignment of a drawing object's text.</summary>
	public enum TextH {
		Left = 0,
		Center = 1,
		Right = 2,
	}

	/// <summary>Vertical text alignment of a drawing object's text.</summary>
	public enum TextV {
		Top = 0,
		Center = 1,
		Bottom = 2,
	}

	/// <summary>Fill of a drawing object (ShapeFill.style).</summary>
	public enum FillType {
		None = 0,
		Solid = 1,
		Pattern = 2,
		Gradation = 3,
		Hatch = 4,
		HalfCls = 5,
	}
}
