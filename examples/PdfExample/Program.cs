/*
 * Writes an xlsx workbook with a title row, a header row and 80 numbered data rows, then opens the
 * saved file with PDFCreator and writes it out as a PDF. The workbook is closed, and so written,
 * in the first using block before PDFCreator reads it. The PDF step prints each page as it is
 * saved. Main returns 0 only when SaveAs reports ErrorNo.OK.
 */
using System;
using System.IO;
using JalvoRia.ExcelCreator;
using JalvoRia.ExcelCreator.Xlsx;

// Writes a workbook (numbers, Japanese text, borders, two pages' worth of rows) and converts it
// to a PDF with PDFCreator. Usage: PdfExample [output folder]  ->  table.xlsx, table.pdf
class Program
{
    static int Main(string[] args)
    {
        // A relative folder such as the default "out" is resolved against the current directory;
        // CreateDirectory does nothing when the folder already exists.
        string dir = Path.GetFullPath(args.Length > 0 ? args[0] : "out");
        Directory.CreateDirectory(dir);
        string xlsx = Path.Combine(dir, "table.xlsx");
        string pdf = Path.Combine(dir, "table.pdf");

        const int rows = 80;
        using (var x = new XlsxCreator())
        {
            x.CreateBook(xlsx, 1, xlsxVersion.ver2010);
            x.SheetNo = 0;
            x.SheetName = "観測記録";
            x.Pos(0, 0).Str = "L1地震動補正　観測記録一覧";
            x.Pos(0, 1).Str = "番号";
            x.Pos(1, 1).Str = "観測点";
            x.Pos(2, 1).Str = "周期（秒）";
            x.Pos(3, 1).Str = "最大加速度（gal）";
            // Row 0 holds the title and row 1 the headers, so data starts at row 2; with rows = 80
            // the last data row is 81, which is the rows + 1 that the range calls below end on.
            // For i = 0 the row holds 1, the site suffix 'A', 0.02 and 1234.5.
            for (int i = 0; i < rows; i++)
            {
                x.Pos(0, i + 2).Long = i + 1;
                // i % 5 cycles through the five letters, so i = 7 picks 'C'.
                x.Pos(1, i + 2).Str = "観測点" + "ABCDE"[i % 5];
                x.Pos(2, i + 2).Double = 0.02 * (i + 1);
                x.Pos(3, i + 2).Double = 1234.5 / (i + 1);
            }
            x.Pos(2, 2, 2, rows + 1).Format = "0.00";
            x.Pos(3, 2, 3, rows + 1).Format = "#,##0.0";
            x.Pos(0, 1, 3, 1).HorizontalAlignment = HorizontalAlignment.Center;
            // Each row from the header to the last data row gets its own box.
            for (int r = 1; r <= rows + 1; r++)
            {
                x.Pos(0, r, 3, r).Box(BorderStyle.Thin, BoxType.Box, xlColor.Black);
            }
            x.Pos(0, 1, 3, rows + 1).Box(BorderStyle.Thin, BoxType.Middle, xlColor.Black);
            x.Pos(0, 1, 3, 1).LineBottom(BorderStyle.Double, xlColor.Black);
            x.Pos(0, 0).ColWidth = 8;
            x.Pos(1, 0).ColWidth = 16;
            x.Pos(2, 0).ColWidth = 14;
            x.Pos(3, 0).ColWidth = 20;
            x.PageMode(9, 100, 1, 10, 10);
            x.CloseBook(true);
            Console.WriteLine("workbook {0}: {1}", xlsx, x.ErrorNo);
        }

        using (var creator = new PDFCreator(xlsx))
        {
            creator.PDFTitle = "観測記録一覧";
            creator.Progress += (sender, e) => Console.WriteLine("  page {0} / {1}", e.PageNumber, e.TotalPage);
            ErrorNo result = creator.SaveAs(pdf);
            Console.WriteLine("pdf {0}: {1}", pdf, result);
            // The exit code reports only the PDF step; the workbook's ErrorNo is printed but does
            // not change the result.
            return result == ErrorNo.OK ? 0 : 1;
        }
    }
}
