using System;
using System.IO;
using System.IO.Compression;

namespace JalvoRia.Compression.Libs.zlib {
	/// <summary>
	/// minizip's writing calls (zipOpen ... zipClose), handed on to System.IO.Compression.
	/// </summary>
	internal class Zip {
		internal const int ZIP_OK = 0;
		internal const int ZIP_ERRNO = -1;
		internal const int ZIP_PARAMERROR = -102;

		private FileStream file = null;
		private ZipArchive archive = null;
		private Stream currentStream = null;

		/// <summary>
		/// Starts a new archive. An existing file of that name is overwritten (append is not
		/// supported: the program writes to fixed output names again and again).
		/// </summary>
		internal bool zipOpen(string fileName, int append) {
			zipClose(null);
			try {
				file = new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.None);
				archive = new ZipArchive(file, ZipArchiveMode.Create, false);
			} catch {
				if (file != null) { file.Dispose(); file = null; }
				return false;
			}
			return true;
		}

		/// <summary>
		/// Starts member fileName. method 0 stores it, Z_DEFLATED packs it (level 1 and below for
		/// speed, above that for size). Extra fields and comments are not written.
		/// </summary>
		internal int zipOpenNewFileInZip(string fileName, zip_fileinfo zipfi, byte[] extrafield_local, int size_extrafield_local,
			byte[] extrafield_global, int size_extrafield_global, string comment, int method, int level) {
			if (archive == null || string.IsNullOrEmpty(fileName)) return ZIP_PARAMERROR;
			zipCloseFileInZip();
			CompressionLevel compressionLevel;
			if (method == 0 || level == zlibConst.Z_NO_COMPRESSION)
				compressionLevel = CompressionLevel.NoCompression;
			else if (level == zlibConst.Z_DEFAULT_COMPRESSION || level > zlibConst.Z_BEST_SPEED)
				compressionLevel = CompressionLevel.Optimal;
			else
				compressionLevel = CompressionLevel.Fastest;
			try {
				ZipArchiveEntry entry = archive.CreateEntry(fileName, compressionLevel);
				// The callers' packed date does not use the zip epoch, so the member takes the
				// time it is written.
				entry.LastWriteTime = DateTimeOffset.Now;
				currentStream = entry.Open();
			} catch {
				currentStream = null;
				return ZIP_ERRNO;
			}
			return ZIP_OK;
		}

		internal int zipWriteInFileInZip(byte[] data, uint len) {
			if (currentStream == null) return ZIP_PARAMERROR;
			if (len == 0) return ZIP_OK;
			try {
				currentStream.Write(data, 0, (int)len);
			} catch {
				return ZIP_ERRNO;
			}
			return ZIP_OK;
		}

		internal int zipCloseFileInZip() {
			if (currentStream == null) return ZIP_OK;
			try {
				currentStream.Dispose();
			} catch {
				currentStream = null;
				return ZIP_ERRNO;
			}
			currentStream = null;
			return ZIP_OK;
		}

		/// <summary>Finishes the archive (writes the central directory) and closes the file.</summary>
		internal int zipClose(string globalComment) {
			int err = zipCloseFileInZip();
			try {
				if (archive != null) archive.Dispose();
				if (file != null) file.Dispose();
			} catch {
				err = ZIP_ERRNO;
			}
			archive = null;
			file = null;
			return err;
		}
	}
}
