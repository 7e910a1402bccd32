/*
 * Computes the zlib Adler-32 checksum of a byte range, continuing from an earlier checksum value.
 */
namespace JalvoRia.Compression.Libs.zlib {
	internal sealed class Adler32 {
		
		private const int BASE = 65521 ;
		private const int NMAX = 5552 ;
		
		/// <summary>
		/// Splits adler into a low sum and a high sum, adds each byte to the low sum and then the
		/// low sum to the high sum; e.g. starting from 1 over the byte 97 gives low 98, high 98,
		/// result (98&lt;&lt;16)|98.
		/// </summary>
		internal long adler32 ( long adler , byte[] buf , int index , int len ) {
			if ( buf == null ) {
				// A null buffer returns 1, the starting checksum value.
				return 1L ;
			}
			long num = adler & 65535L ;
			long num2 = ( adler >> 16 ) & 65535L ;
			while ( len > 0 ) {
				int num3 = len < NMAX ? len : NMAX ;
				len -= num3 ;
				// Handles sixteen bytes per pass; the loop below takes the leftover bytes.
				while ( num3 >= 16 ) {
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num += buf [ index++ ] & 255L ;
					num2 += num ;
					num3 -= 16 ;
				}
				if ( num3 != 0 ) {
					do {
						num += buf [ index++ ] & 255L ;
						num2 += num ;
					}
					while ( -- num3 != 0 ) ;
				}
				// Both sums are reduced once per block of at most NMAX bytes; a len of zero
				// returns the input unchanged.
				num %= BASE ;
				num2 %= BASE ;
			}
			return ( num2 << 16 ) | num ;
		}
		
	}
}
