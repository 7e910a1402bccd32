using System;
using System.Drawing;
using System.IO;
using System.Text;

namespace JalvoRia.ExcelCreator {
	/// <summary>
	/// The work stream of a Document: a temporary file (File mode) or memory, holding the records
	/// Document writes and the renderer reads back by position. Numbers are little-endian (int 4
	/// bytes, long 8 bytes). A text record is the run count (int) followed by each TextInfo:
	/// type, text, fontName, fontPoint, fontStyle, fontULine, fontColor, textColor (ARGB) and
	/// isEmpty; a string is a presence flag and, when present, its UTF-8 length and bytes.
	/// </summary>
	public class WorkStream {
		Stream stream;
		BinaryWriter writer;
		BinaryReader reader;

		/// <summary>A work stream in memory.</summary>
		public WorkStream() {
			Attach( new MemoryStream() );
		}

		/// <summary>A work stream in the file fileName.</summary>
		public WorkStream( string fileName, FileMode mode, FileAccess access ) {
			Attach( new FileStream( fileName, mode, access ) );
		}

		void Attach( Stream s ) {
			stream = s;
			writer = new BinaryWriter( s, Encoding.UTF8 );
			reader = new BinaryReader( s, Encoding.UTF8 );
		}

		public void Close() {
			if ( stream != null ) {
				writer.Flush();
				stream.Close();
				stream = null;
			}
		}

		public long Seek( long offset, SeekOrigin origin ) {
			return stream.Seek( offset, origin );
		}

		public void Write( int data ) {
			writer.Write( data );
		}

		public void Write( long data ) {
			writer.Write( data );
		}

		public void Read( ref int data ) {
			data = reader.ReadInt32();
		}

		public void Read( ref long data ) {
			data = reader.ReadInt64();
		}

		/// <summary>Writes one text record at the current position.</summary>
		public void WriteTextInfo( TextInfo[] textInfo ) {
			writer.Write( textInfo.Length );
			foreach ( TextInfo ti in textInfo ) {
				writer.Write( ti.type );
				WriteString( ti.text );
				WriteString( ti.fontName );
				writer.Write( ti.fontPoint );
				writer.Write( ti.fontStyle );
				writer.Write( ti.fontULine );
				writer.Write( ti.fontColor );
				writer.Write( ti.textColor.ToArgb() );
				writer.Write( ti.isEmpty );
			}
		}

		/// <summary>The run count of the text record at the current position; the position does not move.</summary>
		public int GetTextInfoCount() {
			long pos = stream.Position;
			int count = reader.ReadInt32();
			stream.Position = pos;
			return count;
		}

		/// <summary>
		/// Reads the text record at the current position into textInfo (sized by GetTextInfoCount);
		/// runs beyond its length are read and dropped.
		/// </summary>
		public void ReadTextInfo( TextInfo[] textInfo ) {
			int count = reader.ReadInt32();
			for ( int i = 0; i < count; i++ ) {
				TextInfo ti = new TextInfo();
				ti.type = reader.ReadInt32();
				ti.text = ReadString();
				ti.fontName = ReadString();
				ti.fontPoint = reader.ReadDouble();
				ti.fontStyle = reader.ReadInt32();
				ti.fontULine = reader.ReadInt32();
				ti.fontColor = reader.ReadInt32();
				ti.textColor = Color.FromArgb( reader.ReadInt32() );
				ti.isEmpty = reader.ReadBoolean();
				if ( i < textInfo.Length ) {
					textInfo[ i ] = ti;
				}
			}
		}

		void WriteString( string s ) {
			writer.Write( s != null );
			if ( s != null ) {
				writer.Write( s );
			}
		}

		string ReadString() {
			return reader.ReadBoolean() ? reader.ReadString() : null;
		}
	}
}
