/*
 * Runs the library's main jobs in turn, each step writing its books into one output folder and
 * printing the ErrorNo left by its calls. Create writes create.xlsx, which Read, Edit and
 * ThemeAndPassword then read, so Create must run first. Names and Drawings make their own books;
 * Names and ThemeAndPassword also rewrite parts of a template's zip package directly before
 * opening it as a template. Cells are addressed either by zero-based (column, row), as in Pos, or
 * by an address or name string, as in Cell.
 */
using System;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml.Linq;
using JalvoRia.ExcelCreator;
using JalvoRia.ExcelCreator.Xlsx;
using FontStyle = JalvoRia.ExcelCreator.FontStyle;

// The xlsx library's jobs, each as a caller uses them.
// Usage: XlsxExample [output folder (./out)] [password-protected template [its password (password)]]
class Program
{
    /// <summary>
    /// Set once in Main and used by every step as the folder for its files.
    /// </summary>
    static string dir;

    /// <summary>
    /// Reads the error state that the last call left on x rather than a return value, so it has to
    /// come right after the call it reports.
    /// </summary>
    static void Check(XlsxCore x, string what)
    {
        Console.WriteLine("  {0,-34} {1}", what, x.ErrorNo);
    }

    static int Main(string[] args)
    {
        dir = Path.GetFullPath(args.Length > 0 ? args[0] : "out");
        Directory.CreateDirectory(dir);
        Create();
        Read();
        Edit();
        Names();
        Drawings();
        // The protected template is the second argument; without it that part of the step is
        // skipped, and the password defaults to "password" when no third argument is given.
        ThemeAndPassword(args.Length > 1 ? args[1] : null, args.Length > 2 ? args[2] : "password");
        return 0;
    }

    // 1. Create a book: two sheets, values of each kind, styles, widths/heights, page setup, header/footer.
    static void Create()
    {
        Console.WriteLine("1. create -> create.xlsx");
        using (var x = new XlsxCreator())
        {
            x.CreateBook(Path.Combine(dir, "create.xlsx"), 2, xlsxVersion.ver2010);
            x.SheetNo = 0;
            x.SheetName = "Data";
            x.Cell("A1").Str = "Name";
            x.Cell("B1").Str = "Value";
            // Pos(x, y) is column x, row y from zero, so Pos(1, 1) is B2, next to the "Long" label
            // in A2.
            x.Pos(0, 1).Str = "Long";    x.Pos(1, 1).Long = 42;
            x.Pos(0, 2).Str = "Double";  x.Pos(1, 2).Double = 3.14159;
            x.Pos(0, 3).Str = "Int64";   x.Pos(1, 3).Int64 = 1234567890123L;
            x.Pos(0, 4).Str = "Date";    x.Pos(1, 4).Value = new DateTime(2019, 5, 1);
            // Func2 stores the formula together with a result: 42 + 3.14159 = 45.14159, the sum of
            // B2:B3.
            x.Pos(0, 5).Str = "Sum";     x.Pos(1, 5).Func2("SUM(B2:B3)", 45.14159);
            // The range B3:B4 holds the Double and Int64 values.
            x.Pos(1, 2, 1, 3).Format = "#,##0.00";
            x.Pos(1, 4).Format = "[$-411]ggge\"年\"m\"月\"d\"日\"";
            x.Pos(0, 0, 1, 0).FontName = "IPAGothic";
            x.Pos(0, 0, 1, 0).FontStyle = FontStyle.Bold;
            x.Pos(0, 0, 1, 0).FontColor2 = xlColor.White;
            x.Pos(0, 0, 1, 0).BackColor2 = xlColor.DarkBlue;
            x.Pos(0, 0, 1, 0).HorizontalAlignment = HorizontalAlignment.Center;
            x.Pos(0, 0, 1, 5).Box(BorderStyle.Thin, BoxType.Box, xlColor.Black);
            x.Pos(0, 1, 1, 1).LineTop(BorderStyle.Double, xlColor.Red);
            x.Pos(0, 0).ColWidth = 14;
            x.Pos(1, 0).ColWidth = 20;
            x.Pos(0, 0).RowHeight = 24;
            x.PageMode(9, 90, 0, 10, 10);
            x.SetMargin(20, 20, 25, 25);
            x.Header("&A", "Example", "");
            x.Footer("", "&P / &N", "");
            Check(x, "cells, styles, page setup");
            // SheetNo picks the sheet that the following calls work on.
            x.SheetNo = 1;
            x.SheetName = "Second";
            x.Cell("A1").Str = "日本語のテキスト";
            x.CloseBook(true);
            Check(x, "CloseBook");
        }
    }

    // 2. Read the book back: values, data types, formats and formatted text, merged cells, data area.
    static void Read()
    {
        Console.WriteLine("2. read create.xlsx");
        using (var x = new XlsxCreator())
        {
            x.ReadBook(Path.Combine(dir, "create.xlsx"));
            x.SheetNo = 0;
            Console.WriteLine("  sheets {0}: {1}, {2}; max data {3}", x.SheetCount, x.SheetName2(0), x.SheetName2(1), x.MaxData(MaxEndPoint.Normal));
            int cx = 0, cy = 0, xf = 0, type = 0, i = 0, next = 0;
            string s = null;
            double d = 0;
            // GetReadBin reads the cell at offset and sets next to the offset of the following
            // one; a call that sets next to -1 is not printed and ends the loop.
            for (int offset = 0; next != -1; offset = next)
            {
                // Reset so that a string from the previous cell is not passed in again for a cell
                // without one.
                s = null;
                x.GetReadBin(ref cx, ref cy, ref xf, ref s, ref type, ref d, ref i, offset, ref next);
                if (next == -1) break;
                int color = -1;
                string fmt = x.GetFormat(cx, cy);
                // A type 3 cell passes its integer value i, every other type its double d; color
                // receives the colour the format chooses.
                string text = x.FormatCellData(type, s, type == 3 ? i : d, fmt, x.GetFormatNo(cx, cy), false, ref color);
                Console.WriteLine("  ({0},{1}) type {2} xf {3} fmt [{4}] -> [{5}]", cx, cy, type, xf, fmt, text);
            }
            Console.WriteLine("  B3 Double {0}, B4 Int64 {1}, B5 Value {2}", x.Pos(1, 2).Double, x.Pos(1, 3).Int64, x.Pos(1, 4).Value);
            Console.WriteLine("  col A width {0}, row 1 height {1}", x.GetColWidth(0), x.GetRowHeight(0));
            string h = null, f = null;
            x.GetHeaderFooter2(ref h, ref f);
            Console.WriteLine("  header [{0}] footer [{1}]", h, f);
            // false closes the book without writing it back.
            x.CloseBook(false);
        }
    }

    // 3. Edit structure: rows, columns, copy/paste, clear, sheets; merged cells follow.
    static void Edit()
    {
        Console.WriteLine("3. edit create.xlsx -> edit.xlsx");
        using (var x = new XlsxCreator())
        {
            // The book is read from create.xlsx and, on CloseBook(true), written to edit.xlsx.
            x.OpenBook(Path.Combine(dir, "edit.xlsx"), Path.Combine(dir, "create.xlsx"));
            x.SheetNo = 0;
            x.Pos(3, 0, 4, 0).MergeCells = true;
            x.Pos(3, 0).Str = "merged D1:E1";
            x.Pos(3, 2).Func2("B3*2", 6.28318);
            x.RowInsert(1, 2);                 // two empty rows before row 2
            Check(x, "RowInsert");
            // With the two rows just inserted at index 1, deleting one row there leaves a single
            // empty row before the original row 2.
            x.RowDelete(1, 1);
            Check(x, "RowDelete");
            x.RowCopy(0, 10);                  // header copied to row 11
            Check(x, "RowCopy");
            x.ColumnInsert(0, 1);              // empty column A; data moves right
            Check(x, "ColumnInsert");
            // After the column insert the data sits in B and C, so B1:C7 is the moved table.
            x.Pos(1, 0, 2, 6).Copy("G1");      // block copied to G1
            Check(x, "Copy");
            x.Pos(6, 2, 7, 2).Clear();         // the copied "Long" row G3:H3
            Check(x, "Clear");
            x.CopySheet(0, 2, "Copy of Data");
            Check(x, "CopySheet");
            x.AddSheet(1, 3);
            x.DeleteSheet(1, 1);               // drop "Second"
            Check(x, "AddSheet/DeleteSheet");
            Console.WriteLine("  sheets: {0}", string.Join(", ", SheetNames(x)));
            x.CloseBook(true);
            Check(x, "CloseBook");
        }
    }

    /// <summary>
    /// Collects SheetName2 for each index below SheetCount, in sheet order.
    /// </summary>
    static string[] SheetNames(XlsxCore x)
    {
        var names = new string[x.SheetCount];
        for (int i = 0; i < names.Length; i++) names[i] = x.SheetName2(i);
        return names;
    }

    // 4. Names and variable names ("**name" cells) of a template.
    static void Names()
    {
        Console.WriteLine("4. names: template names_template.xlsx -> names.xlsx");
        string template = Path.Combine(dir, "names_template.xlsx");
        using (var x = new XlsxCreator())
        {
            // "**value" is written into two cells, so that variable has two places.
            x.CreateBook(template, 1, xlsxVersion.ver2010);
            x.SheetName = "Data";
            x.Cell("A1").Str = "**title";
            x.Cell("B3").Str = "**value";
            x.Cell("B4").Str = "**value";
            x.Cell("A6").Str = "Total";
            x.CloseBook(true);
        }
        // Defined names as a spreadsheet program saves them.
        AddDefinedNames(template, ("Total", "Data!$B$6"), ("Area", "Data!$A$1:$B$2,Data!$D$1:$D$3"), ("Spare", "Data!$F$1"));

        using (var x = new XlsxCreator())
        {
            // The template keeps its variable cells and the defined names that AddDefinedNames
            // wrote into it.
            x.OpenBook(Path.Combine(dir, "names.xlsx"), template);
            x.SheetNo = 0;
            // Each place of each variable is listed with its column and row.
            Console.WriteLine("  variables: {0}", string.Join(", ", x.GetVarNames().Select(v => v.VarName + "@" + v.X + "," + v.Y)));
            Console.WriteLine("  VarCheck **title {0}, **none {1}; **value #2 at {2}", x.VarCheck("**title"), x.VarCheck("**none"), x.VarNamePos("**value", 1));
            x.Cell("**title").Str = "Report";
            x.Cell("**value").Double = 7.5;             // every place of the variable
            x.Cell("Total").Func2("SUM(B3:B4)", 15.0);   // a defined name as the address
            Check(x, "written by name");
            // RangeNames can hold null entries, which are left out of the list.
            Console.WriteLine("  names: {0}; Total at {1}", string.Join(", ", x.RangeNames().Where(n => n != null)), x.NamePos("Total"));
            Console.WriteLine("  Area: {0}", string.Join(" ", x.NameRangePos("Area")));
            // These rectangles carry the start column and row in X and Y and the end column and
            // row in Width and Height: (3, 0, 3, 2) is D1:D3, the second area of Area, which
            // becomes D1:E5.
            x.ModifyRange("Area", new Rectangle(3, 0, 3, 2), new Rectangle(3, 0, 4, 4));
            // Adds H8:I9 as a further area of Area.
            x.AppendRange("Area", new Rectangle(7, 7, 8, 8));
            // Removes A1:B2, the first area of Area.
            x.DeleteRange("Area", new Rectangle(0, 0, 1, 1));
            Check(x, "Modify/Append/DeleteRange");
            Console.WriteLine("  Area now: {0}", string.Join(" ", x.NameRangePos("Area")));
            x.DeleteName("Spare", -1);
            Console.WriteLine("  names after DeleteName: {0}", string.Join(", ", x.RangeNames().Where(n => n != null)));
            x.CloseBook(true);
            Check(x, "CloseBook");
        }
    }

    /// <summary>
    /// Adds one definedNames element after the sheets element of the workbook part, holding one
    /// definedName per pair with the name as an attribute and the reference as its text.
    /// </summary>
    static void AddDefinedNames(string xlsx, params (string name, string refersTo)[] names)
    {
        XNamespace m = "http://schemas.openxmlformats.org/spreadsheetml/2006/main";
        EditPart(xlsx, "xl/workbook.xml", doc => doc.Root.Element(m + "sheets").AddAfterSelf(new XElement(m + "definedNames",
            names.Select(n => new XElement(m + "definedName", new XAttribute("name", n.name), n.refersTo)))));
    }

    /// <summary>Changes one part of a package, as a spreadsheet program would have saved it.</summary>
    static void EditPart(string xlsx, string name, Action<XDocument> edit)
    {
        // In Update mode the entry is read whole into an XDocument and its stream is closed before
        // the entry is deleted and created again under the same name, so the saved document
        // replaces the old content entirely. A name that is not in the package leaves entry null,
        // and Open then throws.
        using (var zip = ZipFile.Open(xlsx, ZipArchiveMode.Update))
        {
            var entry = zip.GetEntry(name);
            XDocument doc;
            using (var s = entry.Open()) doc = XDocument.Load(s);
            edit(doc);
            entry.Delete();
            using (var s = zip.CreateEntry(name).Open()) doc.Save(s);
        }
    }

    // 5. Drawings: a picture, a line, a shape and a text box, then the drawing read back.
    static void Drawings()
    {
        Console.WriteLine("5. drawings -> drawing.xlsx");
        // A 64 x 32 picture filled with one colour is saved first, as AddImage takes a file path.
        string png = Path.Combine(dir, "picture.png");
        using (var bmp = new Bitmap(64, 32))
        using (var g = Graphics.FromImage(bmp))
        {
            g.Clear(Color.SteelBlue);
            bmp.Save(png, System.Drawing.Imaging.ImageFormat.Png);
        }
        // One DrawValue supplies the line, fill and font settings for all four drawings below.
        var dv = new DrawValue { lineColor = 0x0000FF, lineWeight = 12700, lineStyle = 1, fillColor = 0xCCFFFF,
                                 fontName = "IPAGothic", fontPoint = 1100, fontColor = 0x000000, textAlign = 1, textAnchor = 1 };
        using (var x = new XlsxCreator())
        {
            x.CreateBook(Path.Combine(dir, "drawing.xlsx"), 1, xlsxVersion.ver2010);
            // Each drawing is anchored to a cell range; Pos(1, 1, 3, 4) is B2:D5.
            x.Pos(1, 1, 3, 4).AddImage(png, 0, 0, 0, 0, -1, -1, dv, 0);
            x.Pos(5, 1, 7, 4).AddLine(1, 0, 0, 0, 0, -1, -1, dv, 0);
            x.Pos(1, 6, 3, 9).AddShape(35, 0, 0, 0, 0, -1, -1, dv, 0);
            x.Pos(5, 6, 8, 9).AddTextBox(5, "テキストボックス", 0, 0, 0, 0, -1, -1, dv, 0);
            Check(x, "AddImage/Line/Shape/TextBox");
            x.CloseBook(true);
        }
        using (var x = new XlsxCreator())
        {
            x.ReadBook(Path.Combine(dir, "drawing.xlsx"));
            x.SheetNo = 0;
            int count = 0, pos = 0, type = 0;
            x.GetShapeCount(ref count, ref pos);
            Console.WriteLine("  shapes read back: {0}", count);
            for (int i = 0; i < count; i++)
            {
                // pos is passed by reference, so it is set to the index again before each
                // GetShapeType call.
                pos = i;
                x.GetShapeType(ref type, ref pos);
                var data = new ShapeData();
                var place = new ShapePosition();
                x.GetShapeData(i, ref data, ref place);
                var info = new TextBoxInfo();
                // The text is read only for drawings that GetTextBoxInfo reports as text boxes.
                bool isText = x.GetTextBoxInfo(i, ref info);
                Console.WriteLine("  #{0} type {1} drawType {2} shapeType {3} text box {4}", i, type, data.drawType, data.shapeType, isText);
                if (isText)
                {
                    var text = new TextBoxData();
                    x.GetTextBoxData(i, 0, 0, ref text);
                    Console.WriteLine("     text [{0}] {1}pt", text.text, text.fontPoint);
                }
            }
            x.CloseBook(false);
        }
    }

    // 6. A template whose theme colours are used, and a password-protected template.
    static void ThemeAndPassword(string protectedTemplate, string password)
    {
        Console.WriteLine("6. theme: theme_template.xlsx -> theme.xlsx; password template -> password.xlsx");
        // The template's font 0 is coloured by the theme's accent1 (theme="4"), which its theme sets to 1F3A93.
        string template = Path.Combine(dir, "theme_template.xlsx");
        // Overwriting lets the step run again over an existing template.
        File.Copy(Path.Combine(dir, "create.xlsx"), template, true);
        XNamespace a = "http://schemas.openxmlformats.org/drawingml/2006/main", m = "http://schemas.openxmlformats.org/spreadsheetml/2006/main";
        // Single throws unless the theme has exactly one accent1 element; its colour content is
        // replaced by a plain RGB colour.
        EditPart(template, "xl/theme/theme1.xml", doc => doc.Descendants(a + "accent1").Single().ReplaceNodes(new XElement(a + "srgbClr", new XAttribute("val", "1F3A93"))));
        // SetAttributeValue adds or replaces the theme attribute; a first font without a color
        // element makes Element return null and the call throws.
        EditPart(template, "xl/styles.xml", doc => doc.Descendants(m + "font").First().Element(m + "color").SetAttributeValue("theme", "4"));
        using (var x = new XlsxCreator())
        {
            x.OpenBook(Path.Combine(dir, "theme.xlsx"), template);
            string font = null; double point = 0; int color = 0, style = 0, uline = 0;
            x.GetFont(0, ref font, ref point, ref color, ref style, ref uline);
            // When the colour is taken from the theme, 1F3A93 in this byte order prints as 933A1F.
            Console.WriteLine("  font 0: {0} {1}pt, colour from the theme 0x{2:X6} (0xBBGGRR)", font, point, color);
            x.Cell("A10").Str = "theme kept";
            x.CloseBook(true);
            Check(x, "template with theme");
        }
        // Without a protected template argument the step ends after the theme part.
        if (protectedTemplate == null) return;
        using (var x = new XlsxCreator())
        {
            // This overload of OpenBook takes the password that opens the template.
            x.OpenBook(Path.Combine(dir, "password.xlsx"), protectedTemplate, password);
            Check(x, "OpenBook(file, template, password)");
            x.Cell("A1").Str = "opened with its password";
            x.CloseBook(true);
            Check(x, "CloseBook");
        }
    }
}
