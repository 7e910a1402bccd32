using System;
using System.IO.Compression;
using System.Linq;
using System.Xml.Linq;

// One test at a time: Mono's libgdiplus is not safe for GDI+ work on several threads at once (the
// PDF tests' text measuring then fails with OutOfMemory or crashes the run).
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace JalvoRia.Tests
{
    /// <summary>The package names and part helpers the library tests share.</summary>
    static class Ooxml
    {
        public static readonly XNamespace M = "http://schemas.openxmlformats.org/spreadsheetml/2006/main";
        public const string R = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";
        public const string PR = "http://schemas.openxmlformats.org/package/2006/relationships";
        public const string OD = "application/vnd.openxmlformats-officedocument.";

        public static XDocument Part(string xlsx, string name)
        {
            using (var zip = ZipFile.OpenRead(xlsx))
            using (var s = zip.GetEntry(name).Open())
                return XDocument.Load(s);
        }

        /// <summary>Changes one part of a package (as a spreadsheet program would have saved it).</summary>
        public static void EditPart(string xlsx, string name, Action<XDocument> edit)
        {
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

        public static XElement Cell(XDocument sheet, string r)
        {
            return sheet.Descendants(M + "c").FirstOrDefault(c => (string)c.Attribute("r") == r);
        }
    }
}
