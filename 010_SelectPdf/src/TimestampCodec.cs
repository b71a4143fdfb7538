/*
 * Packs a time value into four big-endian bytes and unpacks it, both times through
 * RandomSource.nyp.
 */
using System;

internal sealed class TimestampCodec : Packet
{
	protected static byte[] EncodeTimestamp(DateTime timeStamp)
	{
		long num = RandomSource.nyp(timeStamp) / 1000L;
		return new byte[4]
		{
			(byte)(num >> 24),
			(byte)(num >> 16),
			(byte)(num >> 8),
			(byte)num
		};
	}

	public DateTime DecodeTimestamp()
	{
		int high = Body[0] << 24;
		int upper = high | Body[1] << 16;
		int seconds = upper | Body[2] << 8 | Body[3];
		// The uint cast keeps a set top bit in Body[0] from making the value negative. An nyp
		// value of 1500 encodes as 1 and decodes as 1000.
		return RandomSource.nyp((uint)seconds * 1000L);
	}
}
