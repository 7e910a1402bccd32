/*
 * Disposable base for the package classes. Dispose() calls the virtual Dispose(true) and
 * suppresses finalization, and overrides set disposed so that repeated calls do nothing.
 */
using System;
using Compress = JalvoRia.Compression.Libs.zlib;
using JalvoRia.ExcelCreator;

namespace JalvoRia.Xlsx {
    internal class XlsxDisposable : IDisposable {
        protected bool disposed = false;

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        protected virtual void Dispose(bool disposing) {
            if (!this.disposed) {   // 二重処理防止
                this.disposed = true;
            }
        }
    }
}
