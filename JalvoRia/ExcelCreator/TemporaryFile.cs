using System;
using System.IO;

namespace JalvoRia.ExcelCreator
{
    /// <summary>
    /// A work file that lives while the object does: made in the given folder (the system's
    /// temporary folder when none is given) and deleted on Dispose. While open it is also a
    /// read/write stream (Position, Seek, Read, Write).
    /// </summary>
    internal class TemporaryFile : IDisposable
    {
        private string path;
        private string fileName = null;
        private FileStream stream = null;
        private bool disposed = false;

        public TemporaryFile(string path)
        {
            this.path = path;
        }

        ~TemporaryFile()
        {
            Dispose(false);
        }

        /// <summary>
        /// Creates the file under a new name. With closeFile the file is closed at once (others
        /// write it by name); otherwise it stays open as a read/write stream.
        /// </summary>
        internal bool Create(bool closeFile)
        {
            Close();
            DeleteFile();
            try
            {
                if (string.IsNullOrEmpty(path))
                {
                    fileName = Path.GetTempFileName();
                }
                else
                {
                    fileName = Path.Combine(path, Path.GetRandomFileName());
                }
                stream = new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite | FileShare.Delete);
            }
            catch
            {
                fileName = null;
                return false;
            }
            if (closeFile) Close();
            return true;
        }

        internal string GetFileName()
        {
            return fileName;
        }

        internal void Close()
        {
            if (stream != null)
            {
                stream.Close();
                stream = null;
            }
        }

        private FileStream Stream
        {
            get
            {
                if (stream == null && fileName != null)
                {
                    stream = new FileStream(fileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite | FileShare.Delete);
                }
                return stream;
            }
        }

        internal long Position
        {
            get { return Stream.Position; }
        }

        internal long Seek(long offset, SeekOrigin origin)
        {
            return Stream.Seek(offset, origin);
        }

        internal int Read(byte[] buffer, int count)
        {
            return Stream.Read(buffer, 0, count);
        }

        internal void Write(byte[] buffer, int count)
        {
            Stream.Write(buffer, 0, count);
        }

        private void DeleteFile()
        {
            if (fileName != null)
            {
                try { File.Delete(fileName); } catch { }
                fileName = null;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing) Close();
                else if (stream != null) { try { stream.Close(); } catch { } stream = null; }
                DeleteFile();
                disposed = true;
            }
        }
    }
}
