/*
 * Checks that inserting and deleting rows and columns of sheet "Data" rewrites every reference to
 * it. MakeTemplate writes a small two-sheet package by hand. Edit opens that package as the
 * template for a fresh output file, applies one edit and saves. Formula and Name then read the
 * rewritten formula text and defined names back from the saved parts through Ooxml.Part. Each test
 * asserts exact strings, covering relative, absolute and range references, references from the
 * second sheet, and names that move, shrink or disappear.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using JalvoRia.ExcelCreator.Xlsx;
using Xunit;
using static JalvoRia.Tests.Ooxml;

namespace JalvoRia.Tests
{
    /// <summary>
    /// Reference shifting (FormulaCtrl) through the public calls: formulas of both sheets and
    /// defined names follow inserted and deleted rows and columns of the sheet "Data".
    /// </summary>
    public class FormulaCtrlTests
    {

        /// <summary>Two sheets with formulas (listed in the calc chain) and two defined names.</summary>
        static void MakeTemplate(string path)
        {
            // Each tuple is one zip entry name and its XML. B3 on Data mixes a relative cell, a
            // range, an absolute cell and a quoted reference to the other sheet. The second
            // sheet's A1 refers into Data and to its own A2, so one edit exercises every kind of
            // reference. The calc chain lists both formula cells, B3 with index 1 and A1 with
            // index 2, matching the two sheets.
            var parts = new (string name, string xml)[] {
                ("[Content_Types].xml", "<Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\">" +
                    "<Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/>" +
                    "<Default Extension=\"xml\" ContentType=\"application/xml\"/>" +
                    "<Override PartName=\"/xl/workbook.xml\" ContentType=\"" + OD + "spreadsheetml.sheet.main+xml\"/>" +
                    "<Override PartName=\"/xl/worksheets/sheet1.xml\" ContentType=\"" + OD + "spreadsheetml.worksheet+xml\"/>" +
                    "<Override PartName=\"/xl/worksheets/sheet2.xml\" ContentType=\"" + OD + "spreadsheetml.worksheet+xml\"/>" +
                    "<Override PartName=\"/xl/calcChain.xml\" ContentType=\"" + OD + "spreadsheetml.calcChain+xml\"/></Types>"),
                ("_rels/.rels", "<Relationships xmlns=\"" + PR + "\"><Relationship Id=\"rId1\" Type=\"" + R + "/officeDocument\" Target=\"xl/workbook.xml\"/></Relationships>"),
                ("xl/workbook.xml", "<workbook xmlns=\"" + M + "\" xmlns:r=\"" + R + "\"><sheets>" +
                    "<sheet name=\"Data\" sheetId=\"1\" r:id=\"rId1\"/><sheet name=\"Other Sheet\" sheetId=\"2\" r:id=\"rId2\"/></sheets>" +
                    "<definedNames><definedName name=\"Total\">Data!$B$3:$C$4</definedName><definedName name=\"Gone\">Data!$A$1</definedName></definedNames></workbook>"),
                ("xl/_rels/workbook.xml.rels", "<Relationships xmlns=\"" + PR + "\">" +
                    "<Relationship Id=\"rId1\" Type=\"" + R + "/worksheet\" Target=\"worksheets/sheet1.xml\"/>" +
                    "<Relationship Id=\"rId2\" Type=\"" + R + "/worksheet\" Target=\"worksheets/sheet2.xml\"/>" +
                    "<Relationship Id=\"rId3\" Type=\"" + R + "/calcChain\" Target=\"calcChain.xml\"/></Relationships>"),
                ("xl/worksheets/sheet1.xml", "<worksheet xmlns=\"" + M + "\"><sheetData>" +
                    "<row r=\"1\"><c r=\"A1\"><v>1</v></c></row><row r=\"2\"><c r=\"A2\"><v>2</v></c></row>" +
                    "<row r=\"3\"><c r=\"A3\"><v>3</v></c><c r=\"B3\"><f>A1+SUM(A2:A3)+$A$2+'Other Sheet'!A1</f><v>0</v></c></row></sheetData></worksheet>"),
                ("xl/worksheets/sheet2.xml", "<worksheet xmlns=\"" + M + "\"><sheetData>" +
                    "<row r=\"1\"><c r=\"A1\"><f>Data!A2+Data!$A$3+A2</f><v>0</v></c></row></sheetData></worksheet>"),
                ("xl/calcChain.xml", "<calcChain xmlns=\"" + M + "\"><c r=\"B3\" i=\"1\"/><c r=\"A1\" i=\"2\"/></calcChain>"),
            };
            // Create mode opens the file as a new file, so the path must not exist yet; Edit
            // always passes a path inside a fresh folder.
            using (var zip = ZipFile.Open(path, ZipArchiveMode.Create))
            {
                foreach (var p in parts)
                {
                    // UTF8Encoding(false) writes no byte-order mark, so each part starts directly
                    // with its XML.
                    using (var w = new StreamWriter(zip.CreateEntry(p.name).Open(), new UTF8Encoding(false)))
                        w.Write(p.xml);
                }
            }
        }

        static string Formula(XDocument sheet, string cell)
        {
            // Single throws unless exactly one c element has that address, so a test fails if the
            // edit left the cell at its old address or duplicated it. A cell without an f element
            // fails on the next line.
            var c = sheet.Descendants(M + "c").Single(e => (string)e.Attribute("r") == cell);
            return c.Element(M + "f").Value;
        }

        static string Name(XDocument workbook, string name)
        {
            // SingleOrDefault yields null when the name is absent, which the row-delete test
            // relies on to detect a removed name.
            var d = workbook.Descendants(M + "definedName").SingleOrDefault(e => (string)e.Attribute("name") == name);
            return d == null ? null : d.Value;
        }

        /// <summary>Opens the template, runs edit on sheet "Data" and saves.</summary>
        static string Edit(Action<XlsxCreator> edit)
        {
            // A new GUID-named folder per call keeps template and output apart between tests and
            // between repeated Edit calls within one test.
            string dir = Path.Combine(Path.GetTempPath(), "formulactrl_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string template = Path.Combine(dir, "template.xlsx");
            string output = Path.Combine(dir, "out.xlsx");
            MakeTemplate(template);
            using (var xlsx = new XlsxCreator())
            {
                // OpenBook takes the output path first and the template second; 0 is the success
                // result.
                Assert.Equal(0, xlsx.OpenBook(output, template));
                edit(xlsx);
                // CloseBook(true) writes out.xlsx, and the ErrorNo check after it catches errors
                // raised while saving.
                xlsx.CloseBook(true);
                Assert.Equal(JalvoRia.ExcelCreator.ErrorNo.NoError, xlsx.ErrorNo);
            }
            return output;
        }

        [Fact]
        public void RowInsertMovesRelativeAbsoluteRangesAndOtherSheetReferences()
        {
            // The row argument is zero-based, so 1 is row 2: A1 stays, while A2 and A3 become A4
            // and A5.
            string output = Edit(x => x.RowInsert(1, 2));    // two rows before row 2

            // the formula cell itself moves from B3 to B5; A1 lies above the insert
            Assert.Equal("A1+SUM(A4:A5)+$A$4+'Other Sheet'!A1", Formula(Part(output, "xl/worksheets/sheet1.xml"), "B5"));
            // references into "Data" from the other sheet move too; its own A2 does not
            Assert.Equal("Data!A4+Data!$A$5+A2", Formula(Part(output, "xl/worksheets/sheet2.xml"), "A1"));
            var workbook = Part(output, "xl/workbook.xml");
            // Total covered rows 3–4, both below the insert, so it moves down by two to rows 5–6;
            // Gone points at row 1, above the insert, and is left alone.
            Assert.Equal("Data!$B$5:$C$6", Name(workbook, "Total"));
            Assert.Equal("Data!$A$1", Name(workbook, "Gone"));
        }

        [Fact]
        public void RowDeleteMarksDeletedReferencesAndShrinksRanges()
        {
            string output = Edit(x => x.RowDelete(0, 1));    // row 1 goes

            // With row 1 gone the formula cell moves up from B3 to B2, A1 becomes #REF!, and both
            // the range and $A$2 move up one row.
            Assert.Equal("#REF!+SUM(A1:A2)+$A$1+'Other Sheet'!A1", Formula(Part(output, "xl/worksheets/sheet1.xml"), "B2"));
            Assert.Equal("Data!A1+Data!$A$2+A2", Formula(Part(output, "xl/worksheets/sheet2.xml"), "A1"));
            var workbook = Part(output, "xl/workbook.xml");
            // Total's rows 3–4 become rows 2–3.
            Assert.Equal("Data!$B$2:$C$3", Name(workbook, "Total"));
            Assert.Null(Name(workbook, "Gone"));           // a name whose only area was deleted is removed
        }

        [Fact]
        public void ColumnDeleteMarksDeletedColumnsAndMovesTheRest()
        {
            string output = Edit(x => x.ColumnDelete(0, 1)); // column A goes

            // Every Data reference in B3 lay in column A, so all become #REF!, the whole range
            // included, and the formula cell itself moves left from B3 to A3. The reference to the
            // other sheet is untouched.
            Assert.Equal("#REF!+SUM(#REF!)+#REF!+'Other Sheet'!A1", Formula(Part(output, "xl/worksheets/sheet1.xml"), "A3"));
            // The sheet prefix stays in front of #REF! for cross-sheet references.
            Assert.Equal("Data!#REF!+Data!#REF!+A2", Formula(Part(output, "xl/worksheets/sheet2.xml"), "A1"));
            // Total's columns B–C shift left to A–B, and its rows are unchanged.
            Assert.Equal("Data!$A$3:$B$4", Name(Part(output, "xl/workbook.xml"), "Total"));
        }

        [Fact]
        public void RowDeleteInsideRangesAndCellsGivesRefErrorsAndShrinksRanges()
        {
            // row 2 goes: a cell in it becomes #REF!, a range that starts in it shrinks
            string output = Edit(x => x.RowDelete(1, 1));
            // Index 1 removes row 2. SUM(A2:A3) loses A2 and its surviving A3 slides up to A2.
            // $A$2 pointed at the deleted row itself, and the formula cell moves from B3 to B2.
            Assert.Equal("A1+SUM(A2:A2)+#REF!+'Other Sheet'!A1", Formula(Part(output, "xl/worksheets/sheet1.xml"), "B2"));
            // $A$3 slides up to $A$2, while the reference to the deleted row becomes #REF!.
            Assert.Equal("Data!#REF!+Data!$A$2+A2", Formula(Part(output, "xl/worksheets/sheet2.xml"), "A1"));

            // row 3 goes: a reference into it does not slide onto row 2, a range ending in it shrinks
            output = Edit(x => x.RowDelete(2, 1));
            // Data!A2 lies above the deleted row and keeps its address.
            Assert.Equal("Data!A2+Data!#REF!+A2", Formula(Part(output, "xl/worksheets/sheet2.xml"), "A1"));
            // Total spanned rows 3–4; row 3 goes and row 4 slides up, leaving the single row 3.
            Assert.Equal("Data!$B$3:$C$3", Name(Part(output, "xl/workbook.xml"), "Total"));

            // rows 2 and 3 go: both references into them are #REF!, the name keeps its last row
            output = Edit(x => x.RowDelete(1, 2));
            Assert.Equal("Data!#REF!+Data!#REF!+A2", Formula(Part(output, "xl/worksheets/sheet2.xml"), "A1"));
            // Of Total's rows 3–4 only row 4 survives, and it becomes row 2 after the two rows
            // above it are removed.
            Assert.Equal("Data!$B$2:$C$2", Name(Part(output, "xl/workbook.xml"), "Total"));
        }
    }
}
