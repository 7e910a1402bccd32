/*
 * Drives XlsxCreator the way the program does: build a template package, fill numbers into it,
 * save it, check the saved XML, and read the values back with XlsxCore. MakeTemplate writes the
 * parts by hand, and ReadPart returns a part's text or null when the part is absent.
 * FillTemplateSaveAndReadBack ties these together over two rounds written to the same output file.
 * The remaining tests cover the XlsxShared address helpers, which turn A1 text into a zero-based
 * column, row and flag and back, and the sorted insertion and binary search of a column-break
 * list.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using JalvoRia.ExcelCreator.Xlsx;
using JalvoRia.Xlsx;
using Xunit;
using static JalvoRia.Tests.Ooxml;

namespace JalvoRia.Tests
{
    /// <summary>
    /// The path the program uses: fill a template workbook (header row, merged cell, column
    /// style, chart) through XlsxCreator and save it, then read it back.
    /// </summary>
    public class XlsxCreatorTests
    {

        /// <summary>
        /// The chart plots Data!B2:B4 against C2:C4, the cells the test fills. It is written into
        /// the template and later compared with the saved chart1.xml.
        /// </summary>
        static readonly string Chart =
            "<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"yes\"?>" +
            "<c:chartSpace xmlns:c=\"http://schemas.openxmlformats.org/drawingml/2006/chart\" xmlns:a=\"http://schemas.openxmlformats.org/drawingml/2006/main\" xmlns:r=\"" + R + "\">" +
            "<c:chart><c:plotArea><c:layout/><c:scatterChart><c:scatterStyle val=\"lineMarker\"/>" +
            "<c:ser><c:idx val=\"0\"/><c:order val=\"0\"/><c:xVal><c:numRef><c:f>Data!$B$2:$B$4</c:f></c:numRef></c:xVal>" +
            "<c:yVal><c:numRef><c:f>Data!$C$2:$C$4</c:f></c:numRef></c:yVal></c:ser>" +
            "<c:axId val=\"1\"/><c:axId val=\"2\"/></c:scatterChart>" +
            "<c:valAx><c:axId val=\"1\"/><c:scaling><c:orientation val=\"minMax\"/></c:scaling><c:axPos val=\"b\"/><c:crossAx val=\"2\"/></c:valAx>" +
            "<c:valAx><c:axId val=\"2\"/><c:scaling><c:orientation val=\"minMax\"/></c:scaling><c:axPos val=\"l\"/><c:crossAx val=\"1\"/></c:valAx>" +
            "</c:plotArea></c:chart></c:chartSpace>";

        /// <summary>Writes a one-sheet template: header A1:C1, merged E1:F1, columns B:C styled (xf 1), a chart.</summary>
        static void MakeTemplate(string path)
        {
            // The parts are tied together through relationships: the workbook to its sheet, styles
            // and shared strings, the sheet to drawing1, and the drawing to chart1, each using
            // rId1 within its own rels part. cellXfs entry 1 has numFmtId 2 and is the style of
            // columns B:C (min 2, max 3). The header's t="s" cells index the three shared strings,
            // and the drawing anchor uses zero-based columns 4–10 and rows 2–15.
            var parts = new (string name, string xml)[] {
                ("[Content_Types].xml", "<Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\">" +
                    "<Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/>" +
                    "<Default Extension=\"xml\" ContentType=\"application/xml\"/>" +
                    "<Override PartName=\"/xl/workbook.xml\" ContentType=\"" + OD + "spreadsheetml.sheet.main+xml\"/>" +
                    "<Override PartName=\"/xl/worksheets/sheet1.xml\" ContentType=\"" + OD + "spreadsheetml.worksheet+xml\"/>" +
                    "<Override PartName=\"/xl/styles.xml\" ContentType=\"" + OD + "spreadsheetml.styles+xml\"/>" +
                    "<Override PartName=\"/xl/sharedStrings.xml\" ContentType=\"" + OD + "spreadsheetml.sharedStrings+xml\"/>" +
                    "<Override PartName=\"/xl/drawings/drawing1.xml\" ContentType=\"" + OD + "drawing+xml\"/>" +
                    "<Override PartName=\"/xl/charts/chart1.xml\" ContentType=\"" + OD + "drawingml.chart+xml\"/></Types>"),
                ("_rels/.rels", "<Relationships xmlns=\"" + PR + "\"><Relationship Id=\"rId1\" Type=\"" + R + "/officeDocument\" Target=\"xl/workbook.xml\"/></Relationships>"),
                ("xl/workbook.xml", "<workbook xmlns=\"" + M + "\" xmlns:r=\"" + R + "\"><sheets><sheet name=\"Data\" sheetId=\"1\" r:id=\"rId1\"/></sheets></workbook>"),
                ("xl/_rels/workbook.xml.rels", "<Relationships xmlns=\"" + PR + "\">" +
                    "<Relationship Id=\"rId1\" Type=\"" + R + "/worksheet\" Target=\"worksheets/sheet1.xml\"/>" +
                    "<Relationship Id=\"rId2\" Type=\"" + R + "/styles\" Target=\"styles.xml\"/>" +
                    "<Relationship Id=\"rId3\" Type=\"" + R + "/sharedStrings\" Target=\"sharedStrings.xml\"/></Relationships>"),
                ("xl/styles.xml", "<styleSheet xmlns=\"" + M + "\"><fonts count=\"1\"><font><sz val=\"11\"/><name val=\"Calibri\"/></font></fonts>" +
                    "<fills count=\"2\"><fill><patternFill patternType=\"none\"/></fill><fill><patternFill patternType=\"gray125\"/></fill></fills>" +
                    "<borders count=\"1\"><border><left/><right/><top/><bottom/><diagonal/></border></borders>" +
                    "<cellStyleXfs count=\"1\"><xf numFmtId=\"0\" fontId=\"0\" fillId=\"0\" borderId=\"0\"/></cellStyleXfs>" +
                    "<cellXfs count=\"2\"><xf numFmtId=\"0\" fontId=\"0\" fillId=\"0\" borderId=\"0\" xfId=\"0\"/>" +
                    "<xf numFmtId=\"2\" fontId=\"0\" fillId=\"0\" borderId=\"0\" xfId=\"0\" applyNumberFormat=\"1\"/></cellXfs>" +
                    "<cellStyles count=\"1\"><cellStyle name=\"Normal\" xfId=\"0\" builtinId=\"0\"/></cellStyles></styleSheet>"),
                ("xl/sharedStrings.xml", "<sst xmlns=\"" + M + "\" count=\"3\" uniqueCount=\"3\"><si><t>f</t></si><si><t>x</t></si><si><t>y</t></si></sst>"),
                ("xl/worksheets/sheet1.xml", "<worksheet xmlns=\"" + M + "\" xmlns:r=\"" + R + "\"><dimension ref=\"A1:F1\"/>" +
                    "<sheetViews><sheetView workbookViewId=\"0\"/></sheetViews><sheetFormatPr defaultRowHeight=\"15\"/>" +
                    "<cols><col min=\"2\" max=\"3\" width=\"12.5\" style=\"1\" customWidth=\"1\"/></cols>" +
                    "<sheetData><row r=\"1\"><c r=\"A1\" t=\"s\"><v>0</v></c><c r=\"B1\" t=\"s\"><v>1</v></c><c r=\"C1\" t=\"s\"><v>2</v></c></row></sheetData>" +
                    "<mergeCells count=\"1\"><mergeCell ref=\"E1:F1\"/></mergeCells>" +
                    "<pageMargins left=\"0.7\" right=\"0.7\" top=\"0.75\" bottom=\"0.75\" header=\"0.3\" footer=\"0.3\"/><drawing r:id=\"rId1\"/></worksheet>"),
                ("xl/worksheets/_rels/sheet1.xml.rels", "<Relationships xmlns=\"" + PR + "\"><Relationship Id=\"rId1\" Type=\"" + R + "/drawing\" Target=\"../drawings/drawing1.xml\"/></Relationships>"),
                ("xl/drawings/drawing1.xml", "<xdr:wsDr xmlns:xdr=\"http://schemas.openxmlformats.org/drawingml/2006/spreadsheetDrawing\" xmlns:a=\"http://schemas.openxmlformats.org/drawingml/2006/main\">" +
                    "<xdr:twoCellAnchor><xdr:from><xdr:col>4</xdr:col><xdr:colOff>0</xdr:colOff><xdr:row>2</xdr:row><xdr:rowOff>0</xdr:rowOff></xdr:from>" +
                    "<xdr:to><xdr:col>10</xdr:col><xdr:colOff>0</xdr:colOff><xdr:row>15</xdr:row><xdr:rowOff>0</xdr:rowOff></xdr:to>" +
                    "<xdr:graphicFrame macro=\"\"><xdr:nvGraphicFramePr><xdr:cNvPr id=\"2\" name=\"Chart 1\"/><xdr:cNvGraphicFramePr/></xdr:nvGraphicFramePr>" +
                    "<xdr:xfrm><a:off x=\"0\" y=\"0\"/><a:ext cx=\"0\" cy=\"0\"/></xdr:xfrm><a:graphic><a:graphicData uri=\"http://schemas.openxmlformats.org/drawingml/2006/chart\">" +
                    "<c:chart xmlns:c=\"http://schemas.openxmlformats.org/drawingml/2006/chart\" xmlns:r=\"" + R + "\" r:id=\"rId1\"/></a:graphicData></a:graphic></xdr:graphicFrame>" +
                    "<xdr:clientData/></xdr:twoCellAnchor></xdr:wsDr>"),
                ("xl/drawings/_rels/drawing1.xml.rels", "<Relationships xmlns=\"" + PR + "\"><Relationship Id=\"rId1\" Type=\"" + R + "/chart\" Target=\"../charts/chart1.xml\"/></Relationships>"),
                ("xl/charts/chart1.xml", Chart),
            };
            // Create mode needs a new file, and the template path sits in a freshly made folder.
            using (var zip = ZipFile.Open(path, ZipArchiveMode.Create))
            {
                foreach (var p in parts)
                {
                    // No byte-order mark is written, so each part starts with its XML.
                    using (var w = new StreamWriter(zip.CreateEntry(p.name).Open(), new UTF8Encoding(false)))
                        w.Write(p.xml);
                }
            }
        }

        static string ReadPart(string xlsx, string name)
        {
            using (var zip = ZipFile.OpenRead(xlsx))
            {
                var entry = zip.GetEntry(name);
                // A missing entry gives null instead of an exception, which the loop over required
                // parts asserts against.
                if (entry == null) return null;
                using (var r = new StreamReader(entry.Open())) return r.ReadToEnd();
            }
        }

        [Fact]
        public void FillTemplateSaveAndReadBack()
        {
            string dir = Path.Combine(Path.GetTempPath(), "xlsxcreator_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                string template = Path.Combine(dir, "template.xlsx");
                string output = Path.Combine(dir, "out.xlsx");
                MakeTemplate(template);

                for (int round = 1; round <= 2; round++)   // the second round writes over the same output file
                {
                    using (var xlsx = new XlsxCreator())
                    {
                        Assert.Equal(0, xlsx.OpenBook(output, template));
                        // Pos takes the column first, then the row, both zero-based: (1,1) is B2
                        // and (4,3) is E4. B2's value changes with the round, so round 2 only
                        // passes if the old output was actually overwritten.
                        xlsx.Pos(1, 1).Double = 1.5 * round;
                        xlsx.Pos(2, 1).Double = 2.25;
                        xlsx.Pos(1, 2).Double = -3;
                        xlsx.Pos(2, 2).Double = 1e-3;
                        xlsx.Pos(4, 3).Double = 100;
                        xlsx.CloseBook(true);
                        Assert.Equal(JalvoRia.ExcelCreator.ErrorNo.NoError, xlsx.ErrorNo);
                    }

                    var sheet = XDocument.Parse(ReadPart(output, "xl/worksheets/sheet1.xml"));
                    // Values whose text form may vary are parsed with the invariant culture. 2.25,
                    // -3 and 100 are compared as exact text, so whole numbers must be written
                    // without a decimal part.
                    Assert.Equal(1.5 * round, double.Parse(Cell(sheet, "B2").Element(M + "v").Value, System.Globalization.CultureInfo.InvariantCulture));
                    Assert.Equal("2.25", Cell(sheet, "C2").Element(M + "v").Value);
                    Assert.Equal("-3", Cell(sheet, "B3").Element(M + "v").Value);
                    Assert.Equal(1e-3, double.Parse(Cell(sheet, "C3").Element(M + "v").Value, System.Globalization.CultureInfo.InvariantCulture));
                    Assert.Equal("100", Cell(sheet, "E4").Element(M + "v").Value);
                    // new cells in the styled columns take the column style; the header is kept
                    Assert.Equal("1", (string)Cell(sheet, "B2").Attribute("s"));
                    // Column E lies outside the styled columns B:C, so E4 gets no s attribute.
                    Assert.Null(Cell(sheet, "E4").Attribute("s"));
                    // A1 keeps its shared-string type from the template.
                    Assert.Equal("s", (string)Cell(sheet, "A1").Attribute("t"));
                    Assert.Equal("E1:F1", (string)sheet.Descendants(M + "mergeCell").Single().Attribute("ref"));
                    // The cols entry and the drawing element must survive the rewrite of the
                    // sheet.
                    Assert.NotNull(sheet.Descendants(M + "col").SingleOrDefault(c => (string)c.Attribute("style") == "1"));
                    Assert.NotNull(sheet.Descendants(M + "drawing").SingleOrDefault());
                    // Both sides are reparsed and printed, so the XML declaration and formatting
                    // are ignored; only elements, attributes and text count.
                    Assert.Equal(XDocument.Parse(Chart).ToString(), XDocument.Parse(ReadPart(output, "xl/charts/chart1.xml")).ToString());
                    // Every related part of the template must still be present in the saved
                    // package.
                    foreach (string part in new[] { "xl/drawings/drawing1.xml", "xl/drawings/_rels/drawing1.xml.rels", "xl/worksheets/_rels/sheet1.xml.rels", "xl/sharedStrings.xml", "xl/styles.xml", "[Content_Types].xml" })
                        Assert.NotNull(ReadPart(output, part));

                    // The saved file is opened separately with XlsxCore. A ReadBook result of zero
                    // or more counts as success, and the values must match those written through
                    // XlsxCreator.
                    using (var core = new XlsxCore(800912677))
                    {
                        Assert.True(core.ReadBook(output) >= 0);
                        Assert.Equal(1.5 * round, core.Pos(1, 1).Double);
                        Assert.Equal(2.25, core.Pos(2, 1).Double);
                        Assert.Equal(-3.0, core.Pos(1, 2).Double);
                        Assert.Equal(1e-3, core.Pos(2, 2).Double);
                        Assert.Equal(100.0, core.Pos(4, 3).Double);
                        core.CloseBook(false);
                    }
                }
            }
            finally
            {
                // The folder is removed even when an assertion fails.
                Directory.Delete(dir, true);
            }
        }

        [Theory]
        [InlineData("A1", 0, 0, 0)]
        [InlineData("B2", 1, 1, 0)]
        [InlineData("$AB$10", 27, 9, 3)]
        [InlineData("XFD1048576", 16383, 1048575, 0)]
        public void A1AndXYConvertBothWays(string a1, int x, int y, int flag)
        {
            // The outputs start at -1, so a call that left them untouched would fail the
            // comparison.
            int rx = -1, ry = -1, f = -1;
            // Columns count from A=0, so AB is 26+1=27, and rows drop by one, 10 to 9. XFD1048576,
            // the last cell of a sheet, gives 16383 and 1048575. Both $ signs give flag 3, and
            // none gives 0.
            Assert.True(XlsxShared.A1toXY(a1, ref rx, ref ry, ref f));
            Assert.Equal((x, y, flag), (rx, ry, f));
            // Cells.GetName rebuilds the same text from column, row and flag, $ signs included.
            Assert.Equal(a1, new XlsxShared.Cells(x, y, flag).GetName());
        }

        [Fact]
        public void RangesAndBadAddresses()
        {
            int sx = 0, sy = 0, ex = 0, ey = 0, sf = 0, ef = 0;
            // A sheet prefix is accepted, and the range yields its corners: B2 is (1,1) and C4 is
            // (2,3).
            Assert.True(XlsxShared.A1toXYW("Data!B2:C4", ref sx, ref sy, ref ex, ref ey, ref sf, ref ef));
            Assert.Equal((1, 1, 2, 3), (sx, sy, ex, ey));
            // SetRefAddress goes the other way and writes no sheet name.
            Assert.Equal("B2:C4", XlsxShared.SetRefAddress(1, 1, 2, 3));
            int x = 0, y = 0, f = 0;
            // Row 0 does not exist in A1 notation, and a digit before the column letters is
            // rejected.
            Assert.False(XlsxShared.A1toXY("A0", ref x, ref y, ref f));
            Assert.False(XlsxShared.A1toXY("1A", ref x, ref y, ref f));
        }

        [Fact]
        public void BinarySearchModes()
        {
            var breaks = new CT_colBreaks();
            // Breaks are added out of order as 30, 10, 20; SetBreak returns true for each new id
            // and keeps the list sorted by internalId.
            foreach (int id in new[] { 30, 10, 20 }) Assert.True(breaks.SetBreak(id, false));
            Assert.Equal(new[] { 10, 20, 30 }, breaks.mainNodeList.Select(b => ((CT_brk)b).internalId));
            var key = new CT_brk();
            key.internalId = 20;
            // FindOnly returns the index of an exact match, so 20 is found at index 1.
            Assert.Equal(1, breaks.BinarySearch(key, XlsxBase.SearchMode.FindOnly));
            key.internalId = 15;
            // For 15, FindOnly gives -1, while FindOfStartPos gives 1, the position before 20
            // where 15 would go.
            Assert.Equal(-1, breaks.BinarySearch(key, XlsxBase.SearchMode.FindOnly));
            Assert.Equal(1, breaks.BinarySearch(key, XlsxBase.SearchMode.FindOfStartPos));
            key.internalId = 31;
            // 31 is above every id, and FindOfStartPos then also returns -1 rather than the list
            // length.
            Assert.Equal(-1, breaks.BinarySearch(key, XlsxBase.SearchMode.FindOfStartPos));
        }
    }
}
