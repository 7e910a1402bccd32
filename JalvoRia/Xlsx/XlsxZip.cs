/*
 * Holds the parts of an xlsx package as a list of XmlsEntry objects and moves them between a zip
 * archive and memory. LoadXmlx can decrypt a password-protected file into a temporary file before
 * unzipping. Each XML or .rels part becomes a parsed XmlDocument or, in SAX mode for shared
 * strings and worksheets, an attached XmlReader; other parts stay as bytes. CreateXmlx seeds a new
 * package from XlsxInitial templates, and the Append, Copy, Remove and Search methods edit or
 * query the list. SaveXmlx writes the list back in order, and Dispose disposes every entry.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using Compress = JalvoRia.Compression.Libs.zlib;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx {
    internal class XlsxZip : XlsxDisposable {
        /// <summary>
        /// Chunk size of 16384 bytes, used both for reading parts out of the archive and for
        /// copying files into it.
        /// </summary>
        private const int ZIP_IO_BUFFER_SIZE = 0x4000;
        /// <summary>
        /// In SAX mode, sharedStrings.xml and worksheet parts get an XmlReader instead of a loaded
        /// XmlDocument. Any other mode loads every XML part as a DOM.
        /// </summary>
        internal XmlMode xmlMode = XmlMode.SAX;
        /// <summary>
        /// Directory handed to every TemporaryFile created here, and copied into each entry.
        /// </summary>
        internal string temporaryPath = null;
        /// <summary>
        /// Only StreamMode.Search has an effect here: it gives each reader-based sheet entry its
        /// own temporary search stream.
        /// </summary>
        internal StreamMode streamMode;
        internal List<XmlsEntry> xmlsEntry = new List<XmlsEntry>();
        /// <summary>
        /// Filled by unzGetGlobalInfo during LoadXmlx, and replaced by a fresh value if that call
        /// fails.
        /// </summary>
        private Compress.unz_global_info globalInfo;

        public XlsxZip() {
        }
        /// <summary>
        /// Disposing releases every entry's temporary files and sets the list to null. After that,
        /// any call here that touches xmlsEntry throws NullReferenceException.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (!this.disposed) {   // 二重処理防止
                if (disposing) {
                    int count = xmlsEntry.Count;
                    for (int n = 0; n < count; n++) {
                        xmlsEntry[n].Dispose();
                    }
                    xmlsEntry.Clear();
                    xmlsEntry = null;
                }
                this.disposed = true;    // Dispose(こちら)完了を示す
            }
        }
        /// <summary>
        /// Returns false only when decryption or opening the archive fails. It returns true even if
        /// some parts were skipped because their data could not be read or their XML did not parse.
        /// The list is cleared first, so a second load replaces the earlier parts.
        /// </summary>
        internal bool LoadXmlx(string fileName, string password) {
            // 一度展開したのでクリアしておく
            xmlsEntry.Clear();
            GC.Collect();   // 強制的に開放処理行わせます
            TemporaryFile endecFile = new TemporaryFile(temporaryPath);
            Crypt crypt;
            // With a password, the package is decrypted into a temporary file and fileName is
            // switched to it. That file is disposed when unzipping ends, on both success and
            // failure paths.
            if (!String.IsNullOrEmpty(password)) {
                crypt = new Crypt();
                endecFile.Create(false);
                endecFile.Close();
                if (crypt.DecryptToPackage(fileName, endecFile.GetFileName(), password)) {
                    fileName = endecFile.GetFileName();
                    endecFile.Close();
                } else {
                    endecFile.Dispose();
                    return false;
                }
            }
            Compress.UnZip unzip = new Compress.UnZip();
            if (!unzip.unzOpen(fileName)) {
                endecFile.Dispose();
                return false;
            }
            if (unzip.unzGetGlobalInfo(ref globalInfo) != 0) {
                globalInfo = new Compress.unz_global_info();
            }

            do {
                string szFileName = "";
                string dontcare = "";
                Compress.unz_file_info fileInfo = new Compress.unz_file_info();
                int err = unzip.unzGetCurrentFileInfo(ref fileInfo, ref szFileName, 512, null, 0, ref dontcare, 0);
                // A nonzero result from unzGetCurrentFileInfo ends the walk over the archive.
                if (err != 0) {
                    break;
                }
                XmlsEntry entry = new XmlsEntry();
                entry.fullName = szFileName;
                entry.fileInfo = fileInfo;
                entry.DOMParam.namespaceURI = null;

                // The uncompressed size from the header sets how many bytes must be read. A short
                // read gives null data, and the part is then not added to the list.
                entry.fileDataSize = (uint)fileInfo.uncompressed_size;
                entry.fileData = ReadCurrentFileToMemory(unzip, entry.fileDataSize);
                int start = 0;
                // Keeps the position after the last '/', so "xl/worksheets/sheet1.xml" gives
                // fileName "sheet1.xml". A name without '/' is kept whole.
                for (int m = 0; m < szFileName.Length; m++) {
                    if (szFileName[m] == '/')
                        start = m + 1;
                }
                entry.fileName = szFileName.Substring(start);
                if (entry.fileData != null) {
                    // xmlの場合はXmlDocumentとして追加
                    int length = szFileName.Length;
                    // ext holds the last five characters. "xl/workbook.xml" gives "k.xml", whose
                    // last four match ".xml", and "_rels/.rels" gives ".rels". Names shorter than
                    // five characters are kept as binary.
                    string ext = (length >= 5 ? szFileName.Substring(length - 5) : null);
                    if (ext != null && 
                        (String.Compare(ext, 1, ".xml", 0, 4) == 0 || String.Compare(ext, 0, ".rels", 0, 5) == 0)) { 
                        if (xmlMode == XmlMode.SAX && String.Compare(entry.fileName, "sharedStrings.xml") == 0) {
                            // The MemoryStream wraps the part's byte array, so the reader still
                            // has the bytes after fileData is cleared below.
                            Stream stream = new MemoryStream(entry.fileData);
                            entry.xlsxXml.reader = XmlReader.Create(stream);
                            entry.xlsxXml.Attach();
                            entry.DOMParam.namespaceURI = entry.xlsxXml.reader.NamespaceURI;
                        } else if (xmlMode == XmlMode.SAX &&
                            String.Compare(entry.fileName, 0, "sheet", 0, 5) == 0 &&
                            entry.fileName.EndsWith(".xml") &&
                            szFileName.StartsWith("xl/worksheets/")) {
                            // During load, only parts under xl/worksheets/ whose names start with
                            // "sheet" take this path.
                            int length2 = entry.fileName.Length;
                            if (String.Compare(entry.fileName, length2 - 4, ".xml", 0, 4) == 0) {
                                Stream stream = new MemoryStream(entry.fileData);
                                entry.xlsxXml.reader = XmlReader.Create(stream);
                                entry.xlsxXml.Attach();
                                entry.DOMParam.namespaceURI = entry.xlsxXml.reader.NamespaceURI;
                                // In Search mode each such sheet also gets a temporary search
                                // stream, which XmlsEntry.Dispose releases.
                                if (streamMode == StreamMode.Search) {
                                    entry.searchStream = new TemporaryFile(temporaryPath);
                                    entry.searchStream.Create(false);
                                    entry.streamMode = streamMode;
                                }
                            }
                        } else {
                            // Any other XML part is parsed whole, with external resolution off and
                            // whitespace kept, so its spacing survives a later save.
                            XmlDocument document = new XmlDocument();
                            try {
                                document.XmlResolver = null;
                                document.PreserveWhitespace = true;
                                document.Load(new MemoryStream(entry.fileData));
                                XmlElement root = document.DocumentElement;
                                entry.DOMParam.namespaceURI = root.NamespaceURI;
                                entry.DOMParam.document = document;
                                entry.DOMParam.root = root;
                            } catch {
                                // Inside a do-while, continue jumps to the unzGoToNextFile test.
                                // So a part that fails to parse is left out of the list and the
                                // walk goes on.
                                continue;
                            }
                        }
                        // Parsed and reader-based XML parts drop their raw bytes here. Only binary
                        // parts keep fileData, which SaveXmlx writes back from memory.
                        entry.fileData = null;
                        entry.fileDataSize = 0;
                    }
                    entry.temporaryPath = temporaryPath;
                    xmlsEntry.Add(entry);
                }
            } while (unzip.unzGoToNextFile() != -100);

            unzip.unzClose();
            unzip = null;
            endecFile.Dispose();
            return true;
        }
        /// <summary>
        /// Parts are written in list order. Each part's source is chosen in turn: the xlsxXml
        /// temporary file if one exists, otherwise the DOM saved to a fresh temporary file,
        /// otherwise fileData from memory.
        /// </summary>
        internal bool SaveXmlx(string fileName) {
            Compress.Zip zip = new Compress.Zip();
            if (!zip.zipOpen(fileName, 0))
                return false;
            int count = xmlsEntry.Count;
            for (int n = 0; n < count; n++) {
                if (xmlsEntry[n].xlsxXml.temporaryFile != null) {
                    // The stored compression_method only decides whether the part is stored or
                    // deflated, as ZipAppendFromFile shows.
                    if (!ZipAppendFromFile(zip, (int)xmlsEntry[n].fileInfo.compression_method, 
                                                        xmlsEntry[n].fullName, 
                                                        xmlsEntry[n].xlsxXml.temporaryFile.GetFileName())) {
                        // A part that fails to append closes the archive and reports failure.
                        zip.zipClose(null);
                        return false;
                    }
                } else if (xmlsEntry[n].DOMParam.document != null) {
                    XmlDocument document = (XmlDocument)xmlsEntry[n].DOMParam.document;
                    document.PreserveWhitespace = true;
                    // This temporary file is disposed whether or not the append succeeds.
                    TemporaryFile tempFile = new TemporaryFile(temporaryPath);
                    tempFile.Create(true);
                    document.Save(tempFile.GetFileName());
                    if (ZipAppendFromFile(zip, (int)xmlsEntry[n].fileInfo.compression_method,
                                                        xmlsEntry[n].fullName,
                                                        tempFile.GetFileName())) {
                        tempFile.Dispose();
                        continue;
                    }
                    tempFile.Dispose();
                    zip.zipClose(null);
                    return false;
                } else if (!ZipAppendFromMemory(zip, (int)xmlsEntry[n].fileInfo.compression_method,
                                                        xmlsEntry[n].fullName,
                                                        xmlsEntry[n].fileData,
                                                        xmlsEntry[n].fileDataSize)) {
                    zip.zipClose(null);
                    return false;
                }
            }
            // A failing final zipClose also makes the save report false.
            if (zip.zipClose(null) != 0) {
                return false;
            }
            zip = null;
            GC.Collect();   // 強制的に開放処理行わせます
            return true;
        }
        /// <summary>
        /// Without an argument, the default template set is used, the same as for any version other
        /// than 2010.
        /// </summary>
        internal bool CreateXmlx() {
            return CreateXmlx(2007);
        }
        /// <summary>
        /// Version 2010 swaps in the 2010 variants of app.xml, styles.xml, workbook.xml and
        /// theme1.xml; the other four parts are shared. The result is true even if an
        /// AppendXmlsEntry call returns null and leaves that part out.
        /// </summary>
        internal bool CreateXmlx(int version) {
            switch (version) {
                case 2010:
                    AppendXmlsEntry("[Content_Types].xml", null, XlsxInitial.Content_Types);
                    AppendXmlsEntry("_rels/.rels", null, XlsxInitial.RootRelationships);
                    AppendXmlsEntry("docProps/app.xml", null, XlsxInitial.app2010);
                    AppendXmlsEntry("docProps/core.xml", null, XlsxInitial.core);
                    AppendXmlsEntry("xl/styles.xml", null, XlsxInitial.styles2010);
                    AppendXmlsEntry("xl/workbook.xml", null, XlsxInitial.workbook2010);
                    AppendXmlsEntry("xl/_rels/workbook.xml.rels", null, XlsxInitial.Relationships);
                    AppendXmlsEntry("xl/theme/theme1.xml", null, XlsxInitial.theme2010);
                    break;
                default:
                    AppendXmlsEntry("[Content_Types].xml", null, XlsxInitial.Content_Types);
                    AppendXmlsEntry("_rels/.rels", null, XlsxInitial.RootRelationships);
                    AppendXmlsEntry("docProps/app.xml", null, XlsxInitial.app);
                    AppendXmlsEntry("docProps/core.xml", null, XlsxInitial.core);
                    AppendXmlsEntry("xl/styles.xml", null, XlsxInitial.styles);
                    AppendXmlsEntry("xl/workbook.xml", null, XlsxInitial.workbook);
                    AppendXmlsEntry("xl/_rels/workbook.xml.rels", null, XlsxInitial.Relationships);
                    AppendXmlsEntry("xl/theme/theme1.xml", null, XlsxInitial.theme);
                    break;
            }
            return true;
        }
        /// <summary>
        /// Adds a part built from XML text and returns it. It returns null and adds nothing when
        /// the text does not parse or has no root element. Here the reader path applies to any name
        /// starting with "sheet" and ending with ".xml", without the xl/worksheets/ folder test
        /// that LoadXmlx makes.
        /// </summary>
        internal XmlsEntry AppendXmlsEntry(string name, string namespaceURI, string docData) {
            XmlsEntry entry = new XmlsEntry();
            entry.fullName = name;
            int startFileName = 0;
            for (int n = 0; n < name.Length; n++) {
                if (name[n] == '/')
                    startFileName = n + 1;
            }
            entry.fileName = name.Substring(startFileName);
            // This argument only holds until the text is parsed. The reader or the root element
            // then supplies the stored namespace.
            entry.DOMParam.namespaceURI = namespaceURI;
            if (xmlMode == XmlMode.SAX &&
                String.Compare(entry.fileName, 0, "sheet", 0, 5) == 0 &&
                entry.fileName.EndsWith(".xml")) {
                int length = entry.fileName.Length;
                if (String.Compare(entry.fileName, length - 4, ".xml", 0, 4) == 0) {
                    // UTF-8 keeps every character of docData through the conversion.
                    Stream stream = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(docData));
                    entry.xlsxXml.reader = XmlReader.Create(stream);
                    entry.xlsxXml.Attach();
                    entry.DOMParam.namespaceURI = entry.xlsxXml.reader.NamespaceURI;
                    if (streamMode == StreamMode.Search) {
                        entry.searchStream = new TemporaryFile(temporaryPath);
                        entry.searchStream.Create(false);
                        entry.streamMode = streamMode;
                    }
                }
            } else {
                try {
                    XmlDocument document = new XmlDocument();
                    document.PreserveWhitespace = true;
                    document.LoadXml(docData);
                    XmlElement root = document.DocumentElement;
                    if (root == null)
                        return null;
                    entry.DOMParam.namespaceURI = root.NamespaceURI;
                    entry.DOMParam.document = document;
                    entry.DOMParam.root = root;
                } catch {
                    return null;
                }
            }
            entry.temporaryPath = temporaryPath;
            xmlsEntry.Add(entry);
            return entry;
        }
        /// <summary>
        /// Copies the first size bytes of data into a new array, so later changes to the caller's
        /// array do not reach the entry. data must hold at least size bytes, or Array.Copy throws.
        /// </summary>
        internal XmlsEntry AppendBinaryEntry(string name, byte[] data, uint size) {
            XmlsEntry entry = new XmlsEntry();
            entry.fullName = name;
            int startFileName = 0;
            for (int n = 0; n < name.Length; n++) {
                if (name[n] == '/')
                    startFileName = n + 1;
            }
            entry.fileName = name.Substring(startFileName);
            entry.fileDataSize = size;
            entry.fileData = new byte[entry.fileDataSize];
            Array.Copy(data, entry.fileData, entry.fileDataSize);
            entry.temporaryPath = temporaryPath;
            xmlsEntry.Add(entry);
            return entry;
        }
        /// <summary>
        /// A source that still has raw bytes is copied as a binary part. Otherwise its DOM is
        /// written out through InnerXml and parsed again, so the copy can be edited without
        /// touching the source. A missing source document or a parse failure is caught and returns
        /// null, and nothing is added.
        /// </summary>
        internal XmlsEntry CopyEntry(string name, XmlsEntry sourceXmlsEntry) {
            if (sourceXmlsEntry.fileData != null) {
                return AppendBinaryEntry(name, sourceXmlsEntry.fileData, sourceXmlsEntry.fileDataSize);
            }
            XmlsEntry entry = new XmlsEntry();
            entry.fullName = name;
            int startFileName = 0;
            for (int n = 0; n < name.Length; n++) {
                if (name[n] == '/')
                    startFileName = n + 1;
            }
            entry.fileName = name.Substring(startFileName);
            entry.DOMParam.namespaceURI = sourceXmlsEntry.DOMParam.namespaceURI;
            try {
                XmlDocument document = new XmlDocument();
                string xml = sourceXmlsEntry.DOMParam.document.InnerXml;
                document.PreserveWhitespace = true;
                document.LoadXml(xml);
                XmlElement root = document.DocumentElement;
                if (root == null)
                    return null;
                entry.DOMParam.namespaceURI = root.NamespaceURI;
                entry.DOMParam.document = document;
                entry.DOMParam.root = root;
            } catch {
                return null;
            }
            entry.temporaryPath = temporaryPath;
            xmlsEntry.Add(entry);
            return entry;
        }
        /// <summary>
        /// Compares prefix plus name with fullName exactly and case-sensitively, treating a null
        /// prefix as empty. For example, Search("xl/", "workbook.xml") finds "xl/workbook.xml".
        /// Returns the first match, or null if none.
        /// </summary>
        internal XmlsEntry Search(string prefix, string name) {
            string fullName = string.Format("{0}{1}", (prefix != null ? prefix : ""), name);
            int count = xmlsEntry.Count;
            for (int n = 0; n < count; n++) {
                if (xmlsEntry[n].fullName.Length != 0 && 
                    String.Compare(fullName, xmlsEntry[n].fullName) == 0) {
                    return xmlsEntry[n];
                }
            }
            return null;
        }
        /// <summary>
        /// Each entry whose fullName begins with filePath has the rest of its name passed to
        /// Tools.wtoi, and the largest result plus one is returned. With results 1 and 3 the answer
        /// is 4; with no matching entry it is 1.
        /// </summary>
        internal int GetNextSerial(string filePath) {
            int serial = 0;
            int count = xmlsEntry.Count;
            int fileNameLength = filePath.Length;
            for (int n = 0; n < count; n++) {
                XmlsEntry entry = xmlsEntry[n];
                if (entry.fullName.Length == 0 || String.Compare(entry.fullName, 0, filePath, 0, fileNameLength, false) == 0) {
                    int tmp = Tools.wtoi(entry.fullName.Substring(fileNameLength));
                    if (tmp > serial)
                        serial = tmp;
                }
            }
            return serial + 1;
        }
        /// <summary>
        /// Compares by reference and removes only the first occurrence. The removed entry is not
        /// disposed, so the caller stays responsible for it.
        /// </summary>
        internal bool Remove(XmlsEntry removeXmlsEntry) {
            int count = xmlsEntry.Count;
            for (int n = 0; n < count; n++) {
                if (xmlsEntry[n] == removeXmlsEntry) {
                    xmlsEntry.RemoveAt(n);
                    return true;
                }
            }
            return false;
        }
        // ZIPを処理する内部ファンクション
        private bool ExportToMemory(Compress.UnZip unZip, byte[] data, uint fileSize) {
            // Reads the current part in a single call and returns true only when exactly fileSize
            // bytes come back. Once the part is opened, it is closed on both outcomes.
            if (unZip.unzOpenCurrentFile() != Compress.zlibConst.Z_OK)
                return false;
            uint readSize = (uint)unZip.unzReadCurrentFile(ref data, fileSize);
            unZip.unzCloseCurrentFile();
            if (readSize != fileSize)
                return false;
            return true;
        }
        /// <summary>
        /// Reads the current part in ZIP_IO_BUFFER_SIZE chunks, so a 40000-byte part is requested
        /// as 16384, 16384 and 7232 bytes. Returns null if the part cannot be opened or fewer than
        /// fileSize bytes arrive. A zero-size part gives an empty array, not null.
        /// </summary>
        private byte[] ReadCurrentFileToMemory(Compress.UnZip unZip, uint fileSize) {
            if (unZip.unzOpenCurrentFile() != Compress.zlibConst.Z_OK)
                return null;
            byte[] buffer = new byte[ZIP_IO_BUFFER_SIZE];
            using (MemoryStream ms = new MemoryStream()) {
                long total = 0;
                while (total < fileSize) {
                    uint request = (uint)Math.Min((long)ZIP_IO_BUFFER_SIZE, (long)fileSize - total);
                    int read = unZip.unzReadCurrentFile(ref buffer, request);
                    // A zero or negative read ends the loop early, and the size check below then
                    // turns that into null.
                    if (read <= 0)
                        break;
                    ms.Write(buffer, 0, read);
                    total += read;
                }
                unZip.unzCloseCurrentFile();
                if (total != fileSize)
                    return null;
                return ms.ToArray();
            }
        }
        /// <summary>
        /// Packs the file's creation time into one value. The date goes in the low 16 bits: day in
        /// bits 0-4, month in 5-8, and the year minus 1800 in 9-15. The time goes in the high 16
        /// bits: halved seconds in 0-4, minute in 5-10, hour in 11-15. Returns false and leaves dt
        /// unchanged when the file does not exist.
        /// </summary>
        private bool SetTimeStamp(string fileName, ref uint dt) {
            FileInfo fInfo = new FileInfo(fileName);
            if (!fInfo.Exists)
                return false;
            DateTime time = fInfo.CreationTime;
            ushort date = 0;
            date |= (ushort)(time.Day & 0x1f);
            date |= (ushort)((time.Month & 0xf) << 5);
            date |= (ushort)(((time.Year - 1800) & 0x7f) << 9);
            ushort tim = 0;
            // Odd seconds round up, so 59 seconds is stored as 30.
            if (time.Second % 2 == 0)
                tim |= (ushort)((time.Second / 2) & 0x1f);
            else
                tim |= (ushort)((time.Second / 2 + 1) & 0x1f);
            tim |= (ushort)((time.Minute & 0x3f) << 5);
            tim |= (ushort)((time.Hour & 0x1f) << 11);
            dt = ((uint)((ushort)(date & 0xffff))) | ((uint)((ushort)(tim & 0xffff))) << 16;
            return true;
        }
        private bool ZipAppendFromFile(Compress.Zip zip, int method, string zipFileName, string fileName) {
            // Level 1 is used unless method equals Z_NO_COMPRESSION, in which case level takes
            // that value. The method passed to zipOpenNewFileInZip is Z_DEFLATED whenever the
            // level is nonzero.
            int level = 1;
            if (method == Compress.zlibConst.Z_NO_COMPRESSION)
                level = Compress.zlibConst.Z_NO_COMPRESSION;
            Compress.zip_fileinfo zipfi = new Compress.zip_fileinfo();
            // A missing file fails here, before any entry is opened in the archive.
            if (!SetTimeStamp(fileName, ref zipfi.dosDate))
                return false;
            int err = Compress.zlibConst.Z_OK;
            using (FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read)) {
                if (fs == null)
                    return false;
                if (zip.zipOpenNewFileInZip(zipFileName, zipfi, null, 0, null, 0, null, 
                        (level != 0) ? Compress.zlibConst.Z_DEFLATED : 0, level) != Compress.zlibConst.Z_OK) {
                    fs.Close();
                    return false;
                }
                byte[] data = new byte[ZIP_IO_BUFFER_SIZE];
                uint size = 0;
                // Copies the file in 16384-byte chunks. A failed write stops copying, but the
                // entry is still closed below before false is returned.
                while ((size = (uint)fs.Read(data, 0, ZIP_IO_BUFFER_SIZE)) > 0) {
                    if (zip.zipWriteInFileInZip(data, size) < 0) {
                        err = Compress.zlibConst.Z_ERRNO;
                        break;
                    }
                }
            }
            if (zip.zipCloseFileInZip() != Compress.zlibConst.Z_OK)
                return false;
            if (err != Compress.zlibConst.Z_OK)
                return false;
            return true;
        }
        /// <summary>
        /// Uses the same level choice as ZipAppendFromFile, but writes the whole buffer in one call
        /// and sets no timestamp on zipfi. The entry is closed even when the write fails.
        /// </summary>
        private bool ZipAppendFromMemory(Compress.Zip zip, int method, string zipFileName, byte[] data, uint fileSize) {
            Compress.zip_fileinfo zipfi = new Compress.zip_fileinfo();
            int level = 1;
            if (method == Compress.zlibConst.Z_NO_COMPRESSION)
                level = Compress.zlibConst.Z_NO_COMPRESSION;
            if (zip.zipOpenNewFileInZip(zipFileName, zipfi, null, 0, null, 0, null,
                    (level != 0) ? Compress.zlibConst.Z_DEFLATED : 0, level) != Compress.zlibConst.Z_OK)
                return false;
            int err = Compress.zlibConst.Z_OK;
            if (zip.zipWriteInFileInZip(data, fileSize) < 0) {
                err = Compress.zlibConst.Z_ERRNO;
            }
            if (zip.zipCloseFileInZip() != Compress.zlibConst.Z_OK)
                return false;
            if (err != Compress.zlibConst.Z_OK)
                return false;
            return true;
        }
    }
}
