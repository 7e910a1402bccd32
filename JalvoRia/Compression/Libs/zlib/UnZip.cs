using System;
using System.IO;
using System.IO.Compression;

namespace JalvoRia.Compression.Libs.zlib {
	/// <summary>
	/// minizip's reading calls (unzOpen ... unzClose), handed on to System.IO.Compression.
	/// </summary>
	internal class UnZip {
		internal const int UNZ_OK = 0;
		internal const int UNZ_END_OF_LIST_OF_FILE = -100;
		internal const int UNZ_ERRNO = -1;
		internal const int UNZ_PARAMERROR = -102;

		private FileStream file = null;
		private ZipArchive archive = null;
		private int current = 0;
		private Stream currentStream = null;

		/// <summary>Opens the archive and goes to its first member.</summary>
		internal bool unzOpen(string fileName) {
			unzClose();
			try {
				file = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
				archive = new ZipArchive(file, ZipArchiveMode.Read, false);
			} catch {
				unzClose();
				return false;
			}
			current = 0;
			return true;
		}

		internal int unzGetGlobalInfo(ref unz_global_info info) {
			if (archive == null) return UNZ_PARAMERROR;
			if (info == null) info = new unz_global_info();
			info.number_entry = (ulong)archive.Entries.Count;
			info.size_comment = 0;
			return UNZ_OK;
		}

		/// <summary>
		/// Fills info and the member's name (at most nameBufferSize characters) for the current
		/// member. The extra field and comment are not kept.
		/// </summary>
		internal int unzGetCurrentFileInfo(ref unz_file_info info, ref string fileName, int nameBufferSize,
			byte[] extraField, int extraFieldBufferSize, ref string comment, int commentBufferSize) {
			if (archive == null) return UNZ_PARAMERROR;
			if (current >= archive.Entries.Count) return UNZ_END_OF_LIST_OF_FILE;
			ZipArchiveEntry entry = archive.Entries[current];
			if (info == null) info = new unz_file_info();
			info.compressed_size = (ulong)entry.CompressedLength;
			info.uncompressed_size = (ulong)entry.Length;
			// A member whose packed size equals its size (and is not empty) is taken as stored.
			info.compression_method = (entry.Length > 0 && entry.CompressedLength == entry.Length) ? 0UL : (ulong)zlibConst.Z_DEFLATED;
			info.size_filename = (ulong)entry.FullName.Length;
			string name = entry.FullName;
			if (nameBufferSize > 0 && name.Length > nameBufferSize) name = name.Substring(0, nameBufferSize);
			fileName = name;
			comment = "";
			return UNZ_OK;
		}

		internal int unzGoToNextFile() {
			if (archive == null) return UNZ_PARAMERROR;
			unzCloseCurrentFile();
			if (current + 1 >= archive.Entries.Count) {
				current = archive.Entries.Count;
				return UNZ_END_OF_LIST_OF_FILE;
			}
			current++;
			return UNZ_OK;
		}

		internal int unzOpenCurrentFile() {
			if (archive == null || current >= archive.Entries.Count) return UNZ_PARAMERROR;
			unzCloseCurrentFile();
			try {
				currentStream = archive.Entries[current].Open();
			} catch {
				currentStream = null;
				return UNZ_ERRNO;
			}
			return zlibConst.Z_OK;
		}

		/// <summary>Reads up to len bytes into the start of buf; returns the count read, 0 at the end, negative on error.</summary>
		internal int unzReadCurrentFile(ref byte[] buf, uint len) {
			if (currentStream == null) return UNZ_PARAMERROR;
			if (buf == null || buf.Length < len) Array.Resize(ref buf, (int)len);
			int total = 0;
			try {
				while (total < len) {
					int read = currentStream.Read(buf, total, (int)len - total);
					if (read <= 0) break;
					total += read;
				}
			} catch {
				return UNZ_ERRNO;
			}
			return total;
		}

		internal int unzCloseCurrentFile() {
			if (currentStream != null) {
				currentStream.Dispose();
				currentStream = null;
			}
			return UNZ_OK;
		}

		internal int unzClose() {
			unzCloseCurrentFile();
			if (archive != null) {
				archive.Dispose();
				archive = null;
			}
			if (file != null) {
				file.Dispose();
				file = null;
			}
			return UNZ_OK;
		}
	}
}
