/*
 * Represents one package part: its archive path and last path segment, its unzip header, and its
 * content. The content is held as raw bytes, as a DOM in DOMParam, or as an XmlReader in xlsxXml,
 * optionally with a temporary search stream.
 */
using Compress = JalvoRia.Compression.Libs.zlib;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx {
    internal class XmlsEntry : XlsxDisposable {
        internal DOMPARAM DOMParam = new DOMPARAM();
        internal string fullName = null;
        internal string fileName = null;
        internal Compress.unz_file_info fileInfo = new Compress.unz_file_info();
        internal byte[] fileData = null;
        internal uint fileDataSize = 0;
        internal string temporaryPath = null;
        internal XlsxXml xlsxXml = new XlsxXml();
        internal TemporaryFile searchStream = null;
        internal StreamMode streamMode;

        public XmlsEntry() {
            // New parts start with compression_method 8, which SaveXmlx passes on when zipping.
            // LoadXmlx replaces fileInfo with the header read from the archive.
            fileInfo.compression_method = 8;
        }
        /// <summary>
        /// Releases the xlsxXml temporary file and, only in Search mode, the search stream.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (!this.disposed) {   // 二重処理防止
                if (disposing) {
                    if (xlsxXml != null && xlsxXml.temporaryFile != null)
                        xlsxXml.temporaryFile.Dispose();
                    if (streamMode == StreamMode.Search && searchStream != null)
                        searchStream.Dispose();
                }
                this.disposed = true;    // Dispose(こちら)完了を示す
            }
        }
    }
}
