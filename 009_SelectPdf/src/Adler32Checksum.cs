/*
 * Computes the Adler-32 checksum, modulo 65521, either fresh from a seed of 1 or by continuing
 * from an earlier value.
 */
using System;

internal sealed class Adler32Checksum {
	public static void UpdateAdler32(ref long checksum, byte[] buffer, int offset, int count) {
		uint value = (uint)checksum;
		uint low = value & 65535u;
		uint high = value >> 16;
		while (count > 0) {
			// With at most 3800 bytes per chunk, high reaches about 3.93e9 before reduction, which
			// stays inside uint.
			int chunk = Math.Min(count, 3800);
			count -= chunk;
			while ((chunk = chunk - 1) >= 0) {
				low += buffer[offset++] & 255u;
				high += low;
			}
			low %= 65521u;
			high %= 65521u;
		}
		value = high << 16 | low;
		checksum = value;
	}

	/// <summary>
	/// For the single byte 97: low = 1 + 97 = 98 and high = 98, giving 0x00620062.
	/// </summary>
	public static long ComputeAdler32(byte[] buffer, int offset, int count) {
		long checksum = 1L;
		UpdateAdler32(ref checksum, buffer, offset, count);
		return checksum;
	}
}
