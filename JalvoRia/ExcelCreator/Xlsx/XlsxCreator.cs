namespace JalvoRia.ExcelCreator.Xlsx
{
    /// <summary>
    /// The public face of XlsxCore that programs create with New: OpenBook(file, template),
    /// Pos(col, row).Double = v, CloseBook(true), Dispose() and the rest are XlsxCore's own.
    /// </summary>
    public class XlsxCreator : XlsxCore
    {
        /// <summary>A component ready to create, open and read books.</summary>
        public XlsxCreator()
            : base(800912677)
        {
        }
    }
}
