/*
 * Computes Adler-32 checksums, either starting from 1 or continuing from an earlier value. The
 * packed value holds the byte sum in its low 16 bits and the sum of those sums in its high 16
 * bits.
 */
using static System.Math;

/// <summary>
/// Computes Adler-32 checksums.
/// </summary>
internal sealed class Adler322
{
	//// <summary>
	//// The adler_base is the largest prime number lower than 65536.
	//// </summary>
	private const uint adler_base = 65521U;

	//// <summary>
	//// Up to this number of n are allowed without
	//// executing expensive modulo operations
	//// </summary>
	private static int adler_size = 3800;

	/// <summary>
	/// UpdateChecksum method updates the adler with the byte array.
	/// </summary>
	////
	//// <param name="adler">The uint of adler.</param>
	//// <param name="b">The byte array of b.</param>
	//// <param name="off">The int of start location.</param>
	//// <param name="len">The int of length.</param>
	public static void UpdateChecksum(ref long adler, byte[] b, int off, int len)
	{
		uint s1 = (uint)adler;
		// Example: starting from 1 and adding the byte 0x01 gives both sums 2, packed as (2 << 16)
		// | 2 = 131074.
		uint s2 = s1 & 0xffff;
		uint others = s1 >> 16;

		while (len > 0)
		{
			// Blocks of at most 3800 bytes keep both uint sums from overflowing before the modulo;
			// with every byte 255 the second sum reaches about 2.1 billion, below the uint limit.
			int n = (int)Min(len, adler_size);
			len -= n;
			while (--n >= 0)
			{
				// off is a local copy, so the caller's offset does not move; a len of zero or less
				// leaves the checksum unchanged.
				s2 += (uint)(b[off++] & 0xff);
				others += s2;
			}
			s2 %= adler_base;
			others %= adler_base;
		}

		s1 = (others << 16) | s2;
		adler = s1;
	}

	/// <summary>
	/// ComputeChecksum method performs the adler.
	/// </summary>
	////
	//// <param name="b">The byte array of b.</param>
	//// <param name="off">The int of start location.</param>
	//// <param name="len">The int of length.</param>
	//// <returns>The long value of the adler.</returns>
	public static long ComputeChecksum(byte[] b, int off, int len)
	{
		long adler = 1;
		UpdateChecksum(ref adler, b, off, len);
		return adler;
	}
}
