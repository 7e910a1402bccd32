/*
 * Converts small generated workbooks to PDF and checks how the conversion divides a sheet into
 * pages, alongside the page-range parser and the work-stream record format. MakeBook writes each
 * book through XlsxCreator into a per-test temporary folder that Dispose removes. Convert runs
 * PDFCreator.SaveAs, reads the private document field by reflection, and copies the first sheet's
 * layout before the creator is disposed. In each pageRect rectangle, X and Y hold the first column
 * and row, and Width and Height hold the last ones, as inclusive indices. The split tests sum over
 * these indices to check that each page fits the printable room and that the next row or column
 * would not.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using JalvoRia.ExcelCreator;
using JalvoRia.ExcelCreator.Xlsx;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;
using Xunit;

namespace JalvoRia.Tests
{
    /// <summary>
    /// Converting a workbook to PDF (PDFCreator) and the rules it rests on: pages split by
    /// width, height and manual breaks, the page range, the progress event's Stop, and the
    /// work-stream records Document writes and reads back.
    /// </summary>
    public class PdfCreatorTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own GUID-named folder.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "pdfcreator_" + Guid.NewGuid().ToString("N"));

        public PdfCreatorTests() { Directory.CreateDirectory(dir); }

        /// <summary>
        /// Any exception from the delete is swallowed, so cleanup never fails a test.
        /// </summary>
        public void Dispose() { try { Directory.Delete(dir, true); } catch { } }

        /// <summary>A one-sheet A4 portrait book: a Japanese header row and rows x cols numbers in boxes.</summary>
        string MakeBook(string name, int rows, int cols, double colWidth, int breakRow = -1)
        {
            string path = Path.Combine(dir, name);
            using (var x = new XlsxCreator())
            {
                x.CreateBook(path, 1, xlsxVersion.ver2010);
                x.SheetNo = 0;
                for (int c = 0; c < cols; c++)
                {
                    // Row 0 holds text headers, and rows 1..rows hold r*10+c+0.5, e.g. 32.5 for
                    // row 3, column 2. Every column gets the same width, which decides how many
                    // columns fit across one page.
                    x.Pos(c, 0).Str = "列" + (c + 1);
                    x.Pos(c, 0).ColWidth = colWidth;
                    for (int r = 1; r <= rows; r++) x.Pos(c, r).Double = r * 10 + c + 0.5;
                }
                // One thin black frame surrounds the whole table, header included, from (0,0) to
                // (cols-1, rows).
                x.Pos(0, 0, cols - 1, rows).Box(BorderStyle.Thin, BoxType.Box, xlColor.Black);
                // A breakRow of -1 means no manual break; otherwise the break is set on column 0
                // of that row.
                if (breakRow >= 0) x.Pos(0, breakRow).Break = true;
                x.PageMode(9, 100, 1, 10, 10);
                x.CloseBook(true);
                Assert.Equal(ErrorNo.OK, x.ErrorNo);
            }
            return path;
        }

        /// <summary>Converts book to a PDF and returns the first sheet's view data (pages computed).</summary>
        static ViewData Convert(string book, string pdf, CreatorProgressEventHandler progress = null)
        {
            using (var creator = new PDFCreator(book))
            {
                if (progress != null) creator.Progress += progress;
                Assert.Equal(ErrorNo.OK, creator.SaveAs(pdf));
                // The layout is read from PDFCreator's private field document by reflection, so
                // renaming that field breaks every caller of Convert.
                var document = (Document)typeof(PDFCreator).GetField("document", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(creator);
                ViewData vd = document.ViewData[0];
                // copy what the tests look at before Dispose clears it
                var copy = new ViewData { paperWidth = vd.paperWidth, paperHeight = vd.paperHeight, marginArea = vd.marginArea,
                    cellWidth = vd.cellWidth, cellHeight = vd.cellHeight, pageRectCount = vd.pageRectCount };
                // AddRange copies the Rectangle values into the new ViewData's own list, so the
                // result does not share the list that Dispose clears.
                copy.pageRect.AddRange(vd.pageRect);
                return copy;
            }
        }

        static int PdfPages(string pdf)
        {
            // Import mode is enough to count pages; the count is compared with the page rectangles
            // and with the pages the progress event reported.
            using (PdfDocument d = PdfReader.Open(pdf, PdfDocumentOpenMode.Import)) return d.PageCount;
        }

        [Fact]
        public void ConvertsWorkbookToPdf()
        {
            string pdf = Path.Combine(dir, "table.pdf");
            var pages = new List<int>();
            // 80 data rows plus the header make 81 rows; the handler records each page number the
            // progress event reports.
            ViewData vd = Convert(MakeBook("table.xlsx", 80, 4, 12), pdf, (s, e) => pages.Add(e.PageNumber));

            byte[] bytes = File.ReadAllBytes(pdf);
            Assert.Equal("%PDF", Encoding.ASCII.GetString(bytes, 0, 4));
            Assert.Equal(2, PdfPages(pdf));                  // 81 rows of 13.5 pt do not fit one A4 page
            Assert.Equal(new[] { 1, 2 }, pages);
            Assert.Contains("IPAGothic", Encoding.ASCII.GetString(bytes));   // Japanese text set in the IPA font
            using (PdfDocument d = PdfReader.Open(pdf, PdfDocumentOpenMode.Import))
            {
                // A4 is 595.28 by 841.89 points, and the int cast drops the fractions.
                Assert.Equal(595, (int)d.Pages[0].Width.Point);   // A4 portrait
                Assert.Equal(841, (int)d.Pages[0].Height.Point);
            }
        }

        [Fact]
        public void SplitsPagesByHeight()
        {
            ViewData vd = Convert(MakeBook("tall.xlsx", 200, 3, 10), Path.Combine(dir, "tall.pdf"));
            // marginArea's Y and Height are subtracted as the top and bottom margins, leaving the
            // printable height in the same units as cellHeight.
            int room = vd.paperHeight - vd.marginArea.Y - vd.marginArea.Height;
            // The header plus 200 rows of equal height are expected to need at least three pages.
            Assert.True(vd.pageRect.Count >= 3);
            Assert.Equal(0, vd.pageRect[0].Y);
            for (int p = 0; p < vd.pageRect.Count; p++)
            {
                Rectangle r = vd.pageRect[p];
                Assert.Equal(0, r.X);
                Assert.Equal(2, r.Width);                           // all three columns on every page
                // Height is the last row index, so a page holds Height - Y + 1 rows; e.g. Y=0 and
                // Height=60 sums cellHeight[0..60], which is 61 rows.
                int used = Enumerable.Range(r.Y, r.Height - r.Y + 1).Sum(i => vd.cellHeight[i]);
                Assert.True(used <= room);                          // the page's rows fit
                if (p + 1 < vd.pageRect.Count)
                {
                    Assert.Equal(r.Height + 1, vd.pageRect[p + 1].Y);    // the next page goes on with the next row
                    Assert.True(used + vd.cellHeight[r.Height + 1] > room);  // and that row would not have fitted
                }
            }
            // The last page ends at row 200, the last data row, so no row is dropped.
            Assert.Equal(200, vd.pageRect.Last().Height);
        }

        [Fact]
        public void SplitsPagesByWidth()
        {
            string pdf = Path.Combine(dir, "wide.pdf");
            ViewData vd = Convert(MakeBook("wide.xlsx", 5, 10, 25), pdf);
            // The same arithmetic applies across the page: marginArea's X and Width act as the
            // left and right margins.
            int room = vd.paperWidth - vd.marginArea.X - vd.marginArea.Width;
            Assert.True(vd.pageRect.Count >= 2);
            // col is the column the next page must start at; it reaches 10 once all ten columns
            // (0–9) are placed.
            int col = 0;
            foreach (Rectangle r in vd.pageRect)
            {
                Assert.Equal(col, r.X);
                Assert.Equal(0, r.Y);
                Assert.Equal(5, r.Height);                          // all rows on every page
                int used = Enumerable.Range(r.X, r.Width - r.X + 1).Sum(i => vd.cellWidth[i]);
                Assert.True(used <= room);
                // The following column must overflow this page, unless the page already ends at
                // column 9.
                if (r.Width + 1 < 10) Assert.True(used + vd.cellWidth[r.Width + 1] > room);
                col = r.Width + 1;
            }
            Assert.Equal(10, col);
            // Every rectangle spans all rows, so the PDF has exactly one page per column block.
            Assert.Equal(vd.pageRect.Count, PdfPages(pdf));
        }

        [Fact]
        public void SplitsPagesAtManualBreak()
        {
            // Each rectangle reads (first column, first row, last column, last row): both pages
            // span columns 0–2, the first holds rows 0–7 and the second rows 8–20.
            ViewData vd = Convert(MakeBook("break.xlsx", 20, 3, 10, breakRow: 8), Path.Combine(dir, "break.pdf"));
            // 21 rows fit one page; the break starts a new page at row 8
            Assert.Equal(new[] { new Rectangle(0, 0, 2, 7), new Rectangle(0, 8, 2, 20) }, vd.pageRect);
        }

        [Fact]
        public void PageRangeTakesListedPages()
        {
            // A from-to range accepts both of its ends, so 1 and 99999 pass while 100000 does not.
            var all = new FromTo("1-99999");
            Assert.True(all.Check(1));
            Assert.True(all.Check(99999));
            Assert.False(all.Check(100000));

            // Comma-separated parts combine. 2-3 and 5 are closed, and 8- has no upper end, so 9
            // and 100 pass while 1, 4, 6 and 7 fail.
            var some = new FromTo("2-3,5,8-");
            Assert.Equal(new[] { 2, 3, 5, 8, 9, 100 }, new[] { 1, 2, 3, 4, 5, 6, 7, 8, 9, 100 }.Where(some.Check).ToArray());

            // An empty string accepts page 7 here; "-2" has no lower end, so it accepts 1 but not
            // 3.
            Assert.True(new FromTo("").Check(7));
            Assert.True(new FromTo("-2").Check(1));
            Assert.False(new FromTo("-2").Check(3));
        }

        [Fact]
        public void ProgressStopEndsTheJob()
        {
            string pdf = Path.Combine(dir, "stop.pdf");
            var seen = new List<CreatorProgressEventArgs>();
            // The handler sets Stop on the very first event it receives.
            Convert(MakeBook("stop.xlsx", 200, 3, 10), pdf, (s, e) => { seen.Add(e); e.Stop = true; });

            Assert.Single(seen);                                   // no page after the one that stopped it
            Assert.Equal(ProgressType.PDFCreate, seen[0].ProgressType);
            Assert.Equal(1, seen[0].PageNumber);
            // At the first page TotalPage already counts the whole job, at least the three pages
            // this 200-row book splits into.
            Assert.True(seen[0].TotalPage >= 3);
            Assert.Equal(1, PdfPages(pdf));                        // the pages drawn so far are written
        }

        [Theory]
        [InlineData(StreamMode.File)]
        [InlineData(StreamMode.OutputMode)]
        public void WorkStreamRecordsReadBack(StreamMode mode)
        {
            // Document is built from a name and a StreamMode; the theory runs the same records
            // through both modes, and each must read back what it wrote.
            using (var doc = new Document("records", mode))
            {
                // Seeking to the end returns the offset where this record starts, kept so the test
                // can jump back and read it.
                long first = doc.Seek(0, SeekOrigin.End);
                doc.Write(7);                                   // a cell record: attribute, length, text runs
                doc.Write(5);
                // The two runs differ in every field read back: a font name versus null, a whole
                // versus a fractional point size, a newline inside the text, and the style,
                // underline and isEmpty flags.
                var runs = new[] {
                    new TextInfo { type = 1, text = "1,234", fontName = "ＭＳ Ｐゴシック", fontPoint = 11, fontColor = 0x0000FF, textColor = Color.Red },
                    new TextInfo { type = 0, text = "観測点\n", fontName = null, fontPoint = 9.5, fontStyle = 3, fontULine = 1, textColor = Color.FromArgb(1, 2, 3), isEmpty = true },
                };
                doc.WriteTextInfo(runs);
                // second marks where the first record ended; after reading the text runs, the
                // position must equal it.
                long second = doc.Seek(0, SeekOrigin.End);
                doc.Write(2);                                   // an empty cell: attribute, length 0
                doc.Write(0);
                // A long above the int range checks that 64-bit values round-trip after the empty
                // cell.
                doc.Write(1234567890123L);

                int attr = 0, length = 0;
                doc.Seek(first, SeekOrigin.Begin);
                doc.Read(ref attr);
                doc.Read(ref length);
                Assert.Equal(7, attr);
                Assert.Equal(5, length);
                // The array is sized from this count, and because counting leaves the position in
                // place, ReadTextInfo starts at the same spot.
                int count = doc.GetTextInfoCount();
                Assert.Equal(2, count);
                Assert.Equal(2, doc.GetTextInfoCount());        // counting does not move on
                var back = new TextInfo[count];
                doc.ReadTextInfo(back);
                Assert.Equal(runs[0].text, back[0].text);
                Assert.Equal(runs[0].fontName, back[0].fontName);
                Assert.Equal(1, back[0].type);
                Assert.Equal(0x0000FF, back[0].fontColor);
                // Colors are compared by ToArgb, because the named Color.Red is not Equal to an
                // unnamed Color with the same value.
                Assert.Equal(Color.Red.ToArgb(), back[0].textColor.ToArgb());
                Assert.Equal("観測点\n", back[1].text);
                Assert.Null(back[1].fontName);
                Assert.Equal(9.5, back[1].fontPoint);
                Assert.Equal(3, back[1].fontStyle);
                Assert.Equal(1, back[1].fontULine);
                Assert.True(back[1].isEmpty);
                Assert.Equal(second, doc.Seek(0, SeekOrigin.Current));   // the next record follows

                long big = 0;
                // Reading on without a seek must land on the second record, which only works if
                // the text runs were consumed exactly.
                doc.Read(ref attr);
                doc.Read(ref length);
                doc.Read(ref big);
                Assert.Equal(2, attr);
                Assert.Equal(0, length);
                Assert.Equal(1234567890123L, big);
            }
        }
    }
}
