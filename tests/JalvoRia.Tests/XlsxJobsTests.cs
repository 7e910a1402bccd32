/*
 * Drives XlsxCreator end to end. Each test writes books into its own temporary folder, then
 * reopens the packages as zip parts through the Ooxml helpers (Part, Cell, EditPart and the
 * namespace M). It checks both the raw XML and what the library reads back. MakeBook builds a
 * fixture book, which the read, edit and style tests patch at the XML level before reopening it
 * with ReadBook or OpenBook. Shared and Num decode a cell's v element, either as an index into
 * sharedStrings or as an invariant-culture number. The format cases call FormatCellData directly
 * on a freshly created book that is closed with CloseBook(false).
 */
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml.Linq;
using JalvoRia.ExcelCreator;
using JalvoRia.ExcelCreator.Xlsx;
using Xunit;
using static JalvoRia.Tests.Ooxml;
using FontStyle = JalvoRia.ExcelCreator.FontStyle;

namespace JalvoRia.Tests
{
    /// <summary>
    /// The library's own jobs through XlsxCreator/XlsxCore (create, read, edit, names) and the
    /// rules they rest on (column-style fallback, number formats).
    /// </summary>
    public class XlsxJobsTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance of the class for each test, so each test writes into its own
        /// uniquely named temp folder, which Dispose removes with all its contents.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "xlsxjobs_" + Guid.NewGuid().ToString("N"));

        public XlsxJobsTests() { Directory.CreateDirectory(dir); }
        public void Dispose() { Directory.Delete(dir, true); }

        string PathOf(string name) { return Path.Combine(dir, name); }

        static string Shared(string xlsx, XElement cell)
        {
            // A shared-string cell's v holds a zero-based index into the si list of
            // sharedStrings.xml, so v "0" picks the first si. Only a plain t child is read, so the
            // cell must not hold rich-text runs.
            var si = Part(xlsx, "xl/sharedStrings.xml").Root.Elements(M + "si").ElementAt(int.Parse(cell.Element(M + "v").Value));
            return si.Element(M + "t").Value;
        }

        static double Num(XElement cell)
        {
            // Parsed with the invariant culture because the file stores a decimal point; the de-DE
            // check further down relies on this.
            return double.Parse(cell.Element(M + "v").Value, CultureInfo.InvariantCulture);
        }

        /// <summary>A book with a header, a Long, a Double, a date and a formula on sheet "Data".</summary>
        string MakeBook(string name)
        {
            string file = PathOf(name);
            using (var x = new XlsxCreator())
            {
                // CreateBook returns 0 on success; the 2 gives the book two sheets, of which only
                // sheet 0 is filled here.
                Assert.Equal(0, x.CreateBook(file, 2, xlsxVersion.ver2010));
                x.SheetNo = 0;
                x.SheetName = "Data";
                x.Cell("A1").Str = "Name";
                // Pos takes the column first, then the row, both zero-based, so Pos(1, 1) is B2
                // and Pos(1, 3) is B4.
                x.Pos(1, 1).Long = 42;
                x.Pos(1, 2).Double = 1234.5678;
                x.Pos(1, 1, 1, 2).Format = "#,##0.00";    // a range: B2:B3
                x.Pos(1, 3).Value = new DateTime(2019, 5, 1);
                x.Pos(1, 3).Format = "ggge\"年\"m\"月\"d\"日\"";
                // Func2 writes the formula with its cached result, here B3 times two, so a reader
                // that does not recalculate still sees 2469.1356 in C3.
                x.Pos(2, 2).Func2("B3*2", 2469.1356);
                // The read test expects D1:E1 as the book's single merge, and the edit test
                // expects it to vanish when row 1 is deleted.
                x.Pos(3, 0, 4, 0).MergeCells = true;
                x.CloseBook(true);
                Assert.Equal(ErrorNo.NoError, x.ErrorNo);
            }
            return file;
        }

        [Fact]
        public void CreateBookWritesValuesStylesAndPageSetup()
        {
            string file = PathOf("create.xlsx");
            using (var x = new XlsxCreator())
            {
                x.CreateBook(file, 2, xlsxVersion.ver2010);
                x.SheetNo = 0;
                x.SheetName = "Data";
                x.Cell("A1").Str = "Name";
                // Pos(1, 0) is B1; the assertions below read the values back from row 1, columns B
                // to F.
                x.Pos(1, 0).Long = 42;
                x.Pos(2, 0).Double = 3.25;
                // 1234567890123 exceeds the Int32 range, and the check below compares the raw v
                // text, so any exponent or rounding would fail it.
                x.Pos(3, 0).Int64 = 1234567890123L;
                x.Pos(4, 0).Value = "text";
                x.Pos(5, 0).Func2("SUM(B1:C1)", 45.25);
                x.Pos(0, 0).FontStyle = FontStyle.Bold;
                x.Pos(0, 0).Pattern = Pattern.Solid;
                x.Pos(0, 0).HorizontalAlignment = HorizontalAlignment.Center;
                // A1 is the top-left corner of A1:B2 and C3 is the top-left corner of C3:D4, so
                // both cells get only left and top borders and are expected to share one border
                // record.
                x.Pos(0, 0, 1, 1).Box(BorderStyle.Thin, BoxType.Box, xlColor.Red);
                x.Pos(2, 2, 3, 3).Box(BorderStyle.Thin, BoxType.Box, xlColor.Red);
                x.Pos(0, 0).ColWidth = 20;
                x.Pos(0, 0).RowHeight = 30;
                // The pageSetup check below expects paper size 9, scale 80 and landscape
                // orientation to come out of these arguments.
                x.PageMode(9, 80, 0, 10, 10);
                // Header and Footer take the left, centre and right sections; only the centre is
                // filled, so the file holds it after the &C code.
                x.Header("", "Title", "");
                x.Footer("", "&P", "");
                x.SheetNo = 1;
                x.SheetName = "Second";
                x.Cell("A1").Str = "日本語";
                x.CloseBook(true);
                Assert.Equal(ErrorNo.NoError, x.ErrorNo);
            }

            var sheet = Part(file, "xl/worksheets/sheet1.xml");
            Assert.Equal("Name", Shared(file, Cell(sheet, "A1")));
            Assert.Equal(42, Num(Cell(sheet, "B1")));
            Assert.Equal(3.25, Num(Cell(sheet, "C1")));
            Assert.Equal("1234567890123", Cell(sheet, "D1").Element(M + "v").Value);
            Assert.Equal("text", Shared(file, Cell(sheet, "E1")));
            Assert.Equal("SUM(B1:C1)", Cell(sheet, "F1").Element(M + "f").Value);
            Assert.Equal(45.25, Num(Cell(sheet, "F1")));
            // Only the first two characters are compared, since the stored column width may carry
            // a fractional part after 20.
            Assert.Equal("20", ((string)sheet.Descendants(M + "col").Single(c => (string)c.Attribute("min") == "1").Attribute("width")).Substring(0, 2));
            Assert.Equal("30", (string)sheet.Descendants(M + "row").First().Attribute("ht"));
            var page = sheet.Root.Element(M + "pageSetup");
            Assert.Equal(("9", "80", "landscape"), ((string)page.Attribute("paperSize"), (string)page.Attribute("scale"), (string)page.Attribute("orientation")));
            Assert.Equal("&CTitle", sheet.Descendants(M + "oddHeader").Single().Value);
            Assert.Equal("&C&P", sheet.Descendants(M + "oddFooter").Single().Value);

            // A1's style: bold font, solid fill, centred, a red thin box corner (left and top)
            var styles = Part(file, "xl/styles.xml");
            // A cell's s attribute is an index into cellXfs, and the xf's fontId, fillId and
            // borderId in turn index the fonts, fills and borders lists.
            var xf = styles.Root.Element(M + "cellXfs").Elements(M + "xf").ElementAt(int.Parse((string)Cell(sheet, "A1").Attribute("s")));
            Assert.NotNull(styles.Root.Element(M + "fonts").Elements().ElementAt((int)xf.Attribute("fontId")).Element(M + "b"));
            Assert.Equal("solid", (string)styles.Root.Element(M + "fills").Elements().ElementAt((int)xf.Attribute("fillId")).Element(M + "patternFill").Attribute("patternType"));
            Assert.Equal("center", (string)xf.Element(M + "alignment").Attribute("horizontal"));
            var border = styles.Root.Element(M + "borders").Elements().ElementAt((int)xf.Attribute("borderId"));
            Assert.Equal("thin", (string)border.Element(M + "left").Attribute("style"));
            Assert.Equal("thin", (string)border.Element(M + "top").Attribute("style"));
            // A1 is not on the right edge of A1:B2, so its border has a right element without a
            // style.
            Assert.Null(border.Element(M + "right").Attribute("style"));
            var xfC3 = styles.Root.Element(M + "cellXfs").Elements(M + "xf").ElementAt(int.Parse((string)Cell(sheet, "C3").Attribute("s")));
            Assert.Equal((string)xf.Attribute("borderId"), (string)xfC3.Attribute("borderId"));   // the same corner of the second box

            // ... and the book reads back
            using (var x = new XlsxCreator())
            {
                // ReadBook returns a non-negative value on success.
                Assert.True(x.ReadBook(file) >= 0);
                Assert.Equal(2, x.SheetCount);
                Assert.Equal(new[] { "Data", "Second" }, new[] { x.SheetName2(0), x.SheetName2(1) });
                x.SheetNo = 0;
                Assert.Equal("Name", x.Cell("A1").Str);
                Assert.Equal(42, x.Pos(1, 0).Long);
                Assert.Equal(1234567890123L, x.Pos(3, 0).Int64);
                // Compared to zero decimal places, so 20 still matches after any rounding the
                // width goes through on write and read.
                Assert.Equal(20.0, x.GetColWidth(0), 0);
                Assert.Equal(30.0, x.GetRowHeight(0));
                x.SheetNo = 1;
                Assert.Equal("日本語", x.Cell("A1").Str);
                x.CloseBook(false);
            }

            // a culture with a decimal comma still writes numbers with a decimal point
            string comma = PathOf("comma.xlsx");
            // CurrentCulture is switched to de-DE, which formats 3.25 as "3,25", and is restored
            // in finally so that a failure here cannot leave the culture changed for other tests.
            CultureInfo culture = CultureInfo.CurrentCulture;
            CultureInfo.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                using (var x = new XlsxCreator())
                {
                    x.CreateBook(comma, 1, xlsxVersion.ver2010);
                    x.Pos(0, 0).Double = 3.25;
                    x.Pos(0, 0).RowHeight = 12.75;
                    x.CloseBook(true);
                }
            }
            finally { CultureInfo.CurrentCulture = culture; }
            sheet = Part(comma, "xl/worksheets/sheet1.xml");
            // Both the cell value and the row height are expected with a decimal point.
            Assert.Equal("3.25", Cell(sheet, "A1").Element(M + "v").Value);
            Assert.Equal("12.75", (string)sheet.Descendants(M + "row").First().Attribute("ht"));
        }

        [Fact]
        public void ReadBookGivesTypesFormatsTextMergesAndDataArea()
        {
            string file = MakeBook("read.xlsx");
            // Appends a 64-entry indexedColors palette that is black except entry 8. The stored
            // FF112233 is ARGB, so the alpha byte is dropped and the colour reads back as 11, 22,
            // 33.
            EditPart(file, "xl/styles.xml", doc => doc.Root.Add(new XElement(M + "colors", new XElement(M + "indexedColors",
                Enumerable.Range(0, 64).Select(n => new XElement(M + "rgbColor", new XAttribute("rgb", n == 8 ? "FF112233" : "FF000000")))))));
            using (var x = new XlsxCreator())
            {
                x.ReadBook(file);
                Assert.Equal(Color.FromArgb(0x11, 0x22, 0x33), x.GetColorPalette()[8]);   // a custom palette, ARGB in the file
                x.SheetNo = 0;
                var text = new System.Collections.Generic.Dictionary<string, (int type, string text)>();
                int cx = 0, cy = 0, xf = 0, type = 0, i = 0, next = 0;
                // GetReadBin walks the sheet's stored cells. Each call takes the current offset,
                // fills in the cell's position, style index, type and value, and returns the next
                // offset, which is 0 or less after the last cell.
                for (int offset = 0; ; offset = next)
                {
                    string s = null;
                    double d = 0;
                    x.GetReadBin(ref cx, ref cy, ref xf, ref s, ref type, ref d, ref i, offset, ref next);
                    if (next <= 0) break;
                    int color = -1;
                    // Type 3 carries its value in the integer i, other types in the double d. The
                    // assertions show type 1 for the shared string, 3 for the Long in B2 and the
                    // date serial in B4, and 2 for the Double and the formula result.
                    string shown = x.FormatCellData(type, s, type == 3 ? i : d, x.GetFormat(cx, cy), x.GetFormatNo(cx, cy), false, ref color);
                    text[new JalvoRia.Xlsx.XlsxShared.Cells(cx, cy).GetName()] = (type, shown);
                }
                Assert.Equal((1, "Name"), text["A1"]);
                // B2 holds 42 under the range format, so it shows "42.00"; C3 has no format and
                // shows the full cached result.
                Assert.Equal((3, "42.00"), text["B2"]);
                Assert.Equal((2, "1,234.57"), text["B3"]);
                Assert.Equal((3, "令和1年5月1日"), text["B4"]);
                Assert.Equal((2, "2469.1356"), text["C3"]);
                Assert.Equal("#,##0.00", x.GetFormat(1, 2));
                // Format number 4 is the built-in id of "#,##0.00", and GetFormat maps the number
                // back to the text.
                Assert.Equal(4, x.GetFormatNo(1, 2));
                Assert.Equal("#,##0.00", x.GetFormat(4));
                Assert.Equal(1, x.GetMergeCellCount());
                // The Rectangle carries the first and last column and row, not a width and height,
                // so D1:E1 is (3, 0, 4, 0).
                Assert.Equal(new Rectangle(3, 0, 4, 0), x.GetMergeCellScope().Single());
                Assert.Equal(new Point(1, 3), x.MaxData(MaxEndPoint.Normal));            // the last cell
                Assert.Equal(new Point(2, 3), x.MaxData(MaxEndPoint.OnlyDefaultfMode));  // the widest column
                // The stored double comes back whole, whatever the display format rounds it to.
                Assert.Equal(1234.5678, x.Pos(1, 2).Double);
                x.CloseBook(false);
            }
        }

        [Fact]
        public void EditStructureMovesCellsFormulasMergesAndHyperlinks()
        {
            string template = MakeBook("edit_template.xlsx");
            // The hyperlink block goes before pageMargins, where the worksheet schema orders it;
            // its ref B3 has to follow the cell moves.
            EditPart(template, "xl/worksheets/sheet1.xml", doc => doc.Root.Element(M + "pageMargins").AddBeforeSelf(
                new XElement(M + "hyperlinks", new XElement(M + "hyperlink", new XAttribute("ref", "B3"), new XAttribute("location", "Data!A1")))));
            string file = PathOf("edit.xlsx");
            using (var x = new XlsxCreator())
            {
                Assert.Equal(0, x.OpenBook(file, template));
                x.SheetNo = 0;
                // Merged before the moves, so this range is shifted along with the cells.
                x.Pos(0, 4, 1, 4).MergeCells = true;   // A5:B5
                // Tracing the 1234.5678 in B3: the insert moves it to B5, the row delete to B4 and
                // the column insert to C4. The 42 in B2 ends up in C3 the same way, which is the
                // cell that Clear empties below.
                x.RowInsert(1, 2);          // rows 2.. move down two
                x.RowDelete(0, 1);          // row 1 goes, the rest moves up one
                x.ColumnInsert(0, 1);       // everything moves right one column
                // Row and block copies shift relative references: D4's C4*2 becomes C10*2 in row
                // 10, and G1*2 in H1 for the block copied to F1.
                x.RowCopy(3, 9);            // row 4 (the 1,234.57 row) copied to row 10
                x.Pos(1, 3, 3, 3).Copy("F1");  // B4:D4 copied to F1
                x.Pos(2, 2).Clear();        // C3 (the 42) cleared
                Assert.Equal(ErrorNo.NoError, x.ErrorNo);
                // After the copy and the added sheet the book holds four sheets; DeleteSheet(3, 1)
                // removes "Second" and leaves three, with Data and Copy first.
                x.CopySheet(0, 1, "Copy");
                x.AddSheet(1, -1);
                x.DeleteSheet(3, 1);        // "Second"
                Assert.Equal(3, x.SheetCount);
                Assert.Equal(new[] { "Data", "Copy" }, new[] { x.SheetName2(0), x.SheetName2(1) });
                x.CloseBook(true);
                Assert.Equal(ErrorNo.NoError, x.ErrorNo);
            }

            var sheet = Part(file, "xl/worksheets/sheet1.xml");
            Assert.Null(Cell(sheet, "B1"));                                   // "Name" was in deleted row 1
            Assert.Null(Cell(sheet, "C3"));                                   // cleared
            Assert.Equal(1234.5678, Num(Cell(sheet, "C4")));                  // B3 -> C4
            Assert.Equal("C4*2", Cell(sheet, "D4").Element(M + "f").Value);   // C3 -> D4 and its reference B3 -> C4
            Assert.Equal(1234.5678, Num(Cell(sheet, "C10")));                 // the copied row
            Assert.Equal("C10*2", Cell(sheet, "D10").Element(M + "f").Value);
            Assert.Equal(1234.5678, Num(Cell(sheet, "G1")));                  // the copied block
            Assert.Equal("G1*2", Cell(sheet, "H1").Element(M + "f").Value);
            Assert.Equal("B6:C6", (string)sheet.Descendants(M + "mergeCell").Single().Attribute("ref"));  // A5:B5 moved; D1:E1 was in row 1
            Assert.Equal("C4", (string)sheet.Descendants(M + "hyperlink").Single().Attribute("ref"));
            // The sheet copy was taken after the edits, so the test expects the shifted formula in
            // sheet3.xml as well.
            Assert.Equal("C4*2", Cell(Part(file, "xl/worksheets/sheet3.xml"), "D4").Element(M + "f").Value);
            var names = Part(file, "xl/workbook.xml").Descendants(M + "sheet").Select(s => (string)s.Attribute("name"));
            Assert.Equal(3, names.Count());
            Assert.DoesNotContain("Second", names);
        }

        [Fact]
        public void NamesAndVariablesAreFoundAndWritten()
        {
            string template = PathOf("names_template.xlsx");
            using (var x = new XlsxCreator())
            {
                x.CreateBook(template, 1, xlsxVersion.ver2010);
                x.SheetName = "Data";
                // Text cells starting with ** act as variables that VarCheck, VarNamePos and Cell
                // find by their text; "**value" sits in two cells.
                x.Cell("A1").Str = "**title";
                x.Cell("B3").Str = "**value";
                x.Cell("B4").Str = "**value";
                x.CloseBook(true);
            }
            // definedNames goes right after sheets; Area names two separate ranges joined by a
            // comma.
            EditPart(template, "xl/workbook.xml", doc => doc.Root.Element(M + "sheets").AddAfterSelf(new XElement(M + "definedNames",
                new XElement(M + "definedName", new XAttribute("name", "Total"), "Data!$B$6"),
                new XElement(M + "definedName", new XAttribute("name", "Area"), "Data!$A$1:$B$2,Data!$D$1:$D$3"),
                new XElement(M + "definedName", new XAttribute("name", "Spare"), "Data!$F$1"))));
            // The extra si repeats "**value" but no cell refers to it, and GetVarNames is still
            // expected to list only the three cells.
            EditPart(template, "xl/sharedStrings.xml", doc => doc.Root.Add(new XElement(M + "si", new XElement(M + "t", "**value"))));  // a duplicate text

            string file = PathOf("names.xlsx");
            using (var x = new XlsxCreator())
            {
                x.OpenBook(file, template);
                x.SheetNo = 0;
                Assert.True(x.VarCheck("**title"));
                Assert.False(x.VarCheck("**none"));
                // The second argument picks among the matches, zero-based, so 1 is the second
                // "**value", in B4.
                Assert.Equal(new Point(1, 3), x.VarNamePos("**value", 1));
                Assert.Equal(new[] { "**title@0,0", "**value@1,2", "**value@1,3" }, x.GetVarNames().Select(v => v.VarName + "@" + v.X + "," + v.Y));
                x.Cell("**title").Str = "Report";
                // Writing through a variable name fills every cell that holds it, so B3 and B4
                // both get 7.5.
                x.Cell("**value").Double = 7.5;
                // A defined name works as an address as well: Total resolves to B6.
                x.Cell("Total").Func2("SUM(B3:B4)", 15.0);
                Assert.Equal(ErrorNo.NoError, x.ErrorNo);

                // RangeNames can hold null entries, which are filtered out before comparing.
                Assert.Equal(new[] { "Total", "Area", "Spare" }, x.RangeNames().Where(n => n != null));
                Assert.Equal(new Point(1, 5), x.NamePos("Total"));
                // $A$1:$B$2 gives (0, 0, 1, 1) and $D$1:$D$3 gives (3, 0, 3, 2), as first and last
                // column and row.
                Assert.Equal(new[] { new Rectangle(0, 0, 1, 1), new Rectangle(3, 0, 3, 2) }, x.NameRangePos("Area"));
                // Modify replaces D1:D3 with D1:E5, Append adds H8:I9 and Delete drops A1:B2,
                // which gives the "Data!$D$1:$E$5,Data!$H$8:$I$9" checked later in workbook.xml.
                x.ModifyRange("Area", new Rectangle(3, 0, 3, 2), new Rectangle(3, 0, 4, 4));
                x.AppendRange("Area", new Rectangle(7, 7, 8, 8));
                x.DeleteRange("Area", new Rectangle(0, 0, 1, 1));
                Assert.Equal(new[] { new Rectangle(3, 0, 4, 4), new Rectangle(7, 7, 8, 8) }, x.NameRangePos("Area"));
                x.DeleteName("Spare", -1);
                Assert.Equal(new[] { "Total", "Area" }, x.RangeNames().Where(n => n != null));
                x.CloseBook(true);
            }

            var sheet = Part(file, "xl/worksheets/sheet1.xml");
            Assert.Equal("Report", Shared(file, Cell(sheet, "A1")));
            Assert.Equal(7.5, Num(Cell(sheet, "B3")));
            Assert.Equal(7.5, Num(Cell(sheet, "B4")));
            Assert.Equal("SUM(B3:B4)", Cell(sheet, "B6").Element(M + "f").Value);
            var defined = Part(file, "xl/workbook.xml").Descendants(M + "definedName").ToDictionary(d => (string)d.Attribute("name"), d => d.Value);
            Assert.Equal(2, defined.Count);
            Assert.Equal("Data!$D$1:$E$5,Data!$H$8:$I$9", defined["Area"]);
        }

        /// <summary>A new cell takes its own style, else its row's, else its column's.</summary>
        [Fact]
        public void DrawingsAreWrittenAndReadBack()
        {
            string file = PathOf("drawing.xlsx");
            // fontPoint is in hundredths of a point, and the DrawingML sz attribute uses the same
            // scale, so 1100 is written unchanged and reads back as 11.0.
            var dv = new DrawValue { lineColor = 0x0000FF, lineWeight = 12700, lineStyle = 1, fillColor = 0xCCFFFF,
                                     fontName = "IPAGothic", fontPoint = 1100 };   // 11 pt
            using (var x = new XlsxCreator())
            {
                x.CreateBook(file, 1, xlsxVersion.ver2010);
                x.Pos(1, 1, 3, 4).AddShape(35, 0, 0, 0, 0, -1, -1, dv, 0);                 // ellipse
                x.Pos(5, 1, 8, 4).AddTextBox(5, "テキスト", 0, 0, 0, 0, -1, -1, dv, 0);     // rect
                x.CloseBook(true);
                Assert.Equal(ErrorNo.NoError, x.ErrorNo);
            }
            XNamespace a = "http://schemas.openxmlformats.org/drawingml/2006/main";
            Assert.Equal("1100", (string)Part(file, "xl/drawings/drawing1.xml").Descendants(a + "rPr").Single().Attribute("sz"));

            using (var x = new XlsxCreator())
            {
                x.ReadBook(file);
                x.SheetNo = 0;
                int count = 0, pos = 0, type = -1;
                // GetShapeCount gives the count and a starting position. Each GetShapeType call
                // returns one shape's type and advances the position, to 1 after the first call
                // and 2 after the second.
                x.GetShapeCount(ref count, ref pos);
                Assert.Equal(2, count);
                x.GetShapeType(ref type, ref pos);
                Assert.Equal((35, 1), (type, pos));
                x.GetShapeType(ref type, ref pos);
                Assert.Equal((5, 2), (type, pos));
                var data = new ShapeData();
                var place = new ShapePosition();
                x.GetShapeData(0, ref data, ref place);
                Assert.Equal(35, data.shapeType);
                x.GetShapeData(1, ref data, ref place);
                Assert.Equal(5, data.shapeType);
                var info = new TextBoxInfo();
                // Only the shape added with AddTextBox, at index 1, reports text-box info; the
                // plain shape at index 0 gives false.
                Assert.False(x.GetTextBoxInfo(0, ref info));
                Assert.True(x.GetTextBoxInfo(1, ref info));
                var text = new TextBoxData();
                x.GetTextBoxData(1, 0, 0, ref text);
                Assert.Equal("テキスト", text.text);
                Assert.Equal(11.0, text.fontPoint);
                x.CloseBook(false);
            }

            // a picture added to a book that already holds one leaves one png content type
            string png = PathOf("dot.png"), picture = PathOf("picture.xlsx"), again = PathOf("again.xlsx");
            // A 4 by 4 bitmap saved as PNG serves as the image file.
            using (var bmp = new Bitmap(4, 4)) bmp.Save(png, System.Drawing.Imaging.ImageFormat.Png);
            // Pass 0 creates picture.xlsx with one image. Pass 1 opens it as the template for
            // again.xlsx and adds a second image, which must reuse the existing png Default entry
            // in [Content_Types].xml rather than add another.
            for (int i = 0; i < 2; i++)
                using (var x = new XlsxCreator())
                {
                    if (i == 0) x.CreateBook(picture, 1, xlsxVersion.ver2010); else x.OpenBook(again, picture);
                    x.Pos(1, 1, 3, 4).AddImage(png, 0, 0, 0, 0, -1, -1, dv, 0);
                    x.CloseBook(true);
                    Assert.Equal(ErrorNo.NoError, x.ErrorNo);
                }
            Assert.Single(Part(again, "[Content_Types].xml").Root.Elements().Where(e => (string)e.Attribute("Extension") == "png"));
        }

        [Fact]
        public void NewCellStyleFallsBackFromRowToColumn()
        {
            string template = MakeBook("style_template.xlsx");
            EditPart(template, "xl/worksheets/sheet1.xml", doc =>
            {
                // cols goes before sheetData, as the schema orders it. min and max are one-based,
                // so 6 to 7 covers F and G with style 1.
                doc.Root.Element(M + "sheetData").AddBeforeSelf(new XElement(M + "cols",
                    new XElement(M + "col", new XAttribute("min", 6), new XAttribute("max", 7), new XAttribute("width", 9), new XAttribute("style", 1))));
                // An empty row 8 with style 2, marked with customFormat so that its s counts as
                // the row's style.
                doc.Root.Element(M + "sheetData").Add(new XElement(M + "row", new XAttribute("r", 8), new XAttribute("s", 2), new XAttribute("customFormat", 1)));
            });
            string file = PathOf("style.xlsx");
            using (var x = new XlsxCreator())
            {
                x.OpenBook(file, template);
                x.Pos(5, 0).Double = 1;       // F1: column style 1
                x.Pos(5, 7).Double = 2;       // F8: row style 2 beats the column
                x.Pos(8, 0).Double = 3;       // I1: neither, no style
                x.Pos(1, 2).Double = 4;       // B3: keeps its own style
                x.CloseBook(true);
            }
            var sheet = Part(file, "xl/worksheets/sheet1.xml");
            var before = Part(template, "xl/worksheets/sheet1.xml");
            Assert.Equal("1", (string)Cell(sheet, "F1").Attribute("s"));
            Assert.Equal("2", (string)Cell(sheet, "F8").Attribute("s"));
            Assert.Null(Cell(sheet, "I1").Attribute("s"));
            // B3 had its own style in the template, and writing a number must neither replace it
            // nor leave a type attribute.
            Assert.Equal((string)Cell(before, "B3").Attribute("s"), (string)Cell(sheet, "B3").Attribute("s"));
            Assert.Equal(4, Num(Cell(sheet, "B3")));
            Assert.Null(Cell(sheet, "B3").Attribute("t"));
        }

        /// <summary>
        /// Each case formats a double (type 2) with the given format text. expectedColor is -1
        /// where the chosen section has no colour code; otherwise it is the colour number that code
        /// reports.
        /// </summary>
        [Theory]
        // numbers
        [InlineData(1234.567, "#,##0.00", "1,234.57", -1)]
        [InlineData(0.256, "0.0%", "25.6%", -1)]
        [InlineData(12345.678, "0.00E+00", "1.23E+04", -1)]
        [InlineData(3.14159, "", "3.14159", -1)]
        [InlineData(42, "000", "042", -1)]
        [InlineData(12.5, "0.0\" kg\"", "12.5 kg", -1)]
        [InlineData(5, "[DBNum3]General", "５", -1)]
        [InlineData(10.05, "[DBNum1]General", "十.〇五", -1)]
        [InlineData(120000000, "[DBNum1]General", "一億二千万", -1)]
        [InlineData(110, "[DBNum1]General", "百十", -1)]
        // dates and times
        [InlineData(43586, "yyyy/m/d", "2019/5/1", -1)]
        [InlineData(43586.75, "yyyy-mm-dd hh:mm:ss", "2019-05-01 18:00:00", -1)]
        [InlineData(43586, "dddd", "Wednesday", -1)]
        [InlineData(43586, "m\"月\"d\"日\"(aaa)", "5月1日(水)", -1)]
        [InlineData(1.5, "[h]:mm", "36:00", -1)]
        [InlineData(60, "yyyy/m/d", "1900/2/29", -1)]
        [InlineData(43586.75, "[DBNum3]ge\"年\"h:mm", "R１年１８:００", -1)]
        // Japanese era
        [InlineData(43586, "ggge\"年\"m\"月\"d\"日\"", "令和1年5月1日", -1)]
        [InlineData(43585, "gee.mm.dd", "H31.04.30", -1)]
        [InlineData(32516, "gge", "平1", -1)]
        // sections and colours
        [InlineData(5, "0;[Red]-0;\"zero\"", "5", -1)]
        [InlineData(-5, "0;[Red]-0;\"zero\"", "-5", 10)]
        [InlineData(0, "0;[Red]-0;\"zero\"", "zero", -1)]
        [InlineData(0, "0;-0;", "", -1)]
        [InlineData(-5, "[Blue]0;[Color10]0", "5", 17)]
        [InlineData(150, "[>=100][Blue]\"big\";\"small\"", "big", 12)]
        public void NumberFormats(double value, string format, string expected, int expectedColor)
        {
            using (var x = new XlsxCreator())
            {
                x.CreateBook(PathOf("format.xlsx"), 1, xlsxVersion.ver2010);
                int color = -1;
                // Worked cases: 43586 is 1 May 2019, a Wednesday. 60 lands on 29 Feb 1900, a day
                // the 1900 date system counts. [h] shows elapsed hours, so 1.5 days is 36:00. -5
                // under "0;[Red]-0;…" takes the second section and its colour. "0;-0;" has an
                // empty third section, so zero shows as nothing. [>=100] sends 150 to the first
                // section.
                Assert.Equal(expected, x.FormatCellData(2, null, value, format, 0, false, ref color));
                Assert.Equal(expectedColor, color);
                x.CloseBook(false);
            }
        }

        [Fact]
        public void TextFormatsAndTheEraTable()
        {
            using (var x = new XlsxCreator())
            {
                x.CreateBook(PathOf("text.xlsx"), 1, xlsxVersion.ver2010);
                int color = -1;
                // @ stands for the text itself, so the quoted < and > wrap "abc".
                Assert.Equal("<abc>", x.FormatCellData(1, "abc", 0, "\"<\"@\">\"", 0, false, ref color));
                // With four sections, text takes the fourth, whose [Red] sets colour 10, as in the
                // numeric cases.
                Assert.Equal("abc!", x.FormatCellData(1, "abc", 0, "0;-0;0;[Red]@\"!\"", 0, false, ref color));
                Assert.Equal(10, color);
                x.CloseBook(false);
            }
            // 7 Jan 1989 is the last day of Shōwa, year 64, and 8 Jan 1989 the first day of
            // Heisei. GetNengo's argument picks the form: 3 gives the full name, 1 a Latin letter
            // and 2 a single kanji.
            var date = new FormatDateTime();
            Assert.True(date.SetDate(new DateTime(1989, 1, 7).ToOADate()));
            Assert.Equal(("昭和", "S", 64), (date.GetNengo(3), date.GetNengo(1), date.GetWareki()));
            Assert.True(date.SetDate(new DateTime(1989, 1, 8).ToOADate()));
            Assert.Equal(("平成", "平", 1), (date.GetNengo(3), date.GetNengo(2), date.GetWareki()));
            // A negative serial is rejected with false.
            Assert.False(date.SetDate(-1));
        }
    }
}
