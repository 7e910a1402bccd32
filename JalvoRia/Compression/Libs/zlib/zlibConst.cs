/*
 * Holds zlib's numeric codes and the plain records that UnZip fills and Zip takes; UnZip sets only
 * the sizes, the method and the name length of unz_file_info, and leaves its other fields as they
 * were.
 */
namespace JalvoRia.Compression.Libs.zlib {
	/// <summary>
	/// zlib's return codes, compression levels and methods.
	/// </summary>
	internal sealed class zlibConst {
		/// <summary>
		/// Zip maps level 0 to NoCompression, -1 or any level above 1 to Optimal, and 1 or any
		/// other negative level (such as -5) to Fastest.
		/// </summary>
		internal const int Z_NO_COMPRESSION = 0;
		internal const int Z_BEST_SPEED = 1;
		internal const int Z_BEST_COMPRESSION = 9;
		internal const int Z_DEFAULT_COMPRESSION = -1;

		/// <summary>
		/// UnZip reports method 0 (stored) when the packed size equals a non-zero size, and this
		/// value otherwise.
		/// </summary>
		internal const int Z_DEFLATED = 8;

		/// <summary>
		/// unzOpenCurrentFile returns this code on success; it equals UNZ_OK.
		/// </summary>
		internal const int Z_OK = 0;
		internal const int Z_STREAM_END = 1;
		internal const int Z_NEED_DICT = 2;
		internal const int Z_ERRNO = -1;
		internal const int Z_STREAM_ERROR = -2;
		internal const int Z_DATA_ERROR = -3;
		internal const int Z_MEM_ERROR = -4;
		internal const int Z_BUF_ERROR = -5;
		internal const int Z_VERSION_ERROR = -6;
	}

	/// <summary>Archive-wide information (minizip's unz_global_info).</summary>
	internal class unz_global_info {
		internal ulong number_entry;
		internal ulong size_comment;
	}

	/// <summary>Information about the current archive member (minizip's unz_file_info).</summary>
	internal class unz_file_info {
		internal ulong version;
		internal ulong version_needed;
		internal ulong flag;
		internal ulong compression_method;
		internal ulong dosDate;
		internal ulong crc;
		internal ulong compressed_size;
		internal ulong uncompressed_size;
		internal ulong size_filename;
		internal ulong size_file_extra;
		internal ulong size_file_comment;
		internal ulong disk_num_start;
		internal ulong internal_fa;
		internal ulong external_fa;
	}

	/// <summary>Information given for a new archive member (minizip's zip_fileinfo).</summary>
	internal class zip_fileinfo {
		/// <summary>
		/// zipOpenNewFileInZip reads none of these fields.
		/// </summary>
		internal uint dosDate;
		internal uint internal_fa;
		internal uint external_fa;
	}
}
