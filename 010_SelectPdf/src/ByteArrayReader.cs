/*
 * Serves random-access reads from a caller-supplied byte array, returning -1 at or past the end.
 * The array is held, not copied, so later changes to it are visible. Close drops the reference,
 * and only ReadAt checks for that.
 */
using System;

internal sealed class ByteArrayReader : IPositionSource
{
	private byte[] data;

	public ByteArrayReader(byte[] bytes)
	{
		if (bytes == null)
		{
			throw new System.ArgumentException(StringTable.Get(-1702966173));
		}

		data = bytes;
	}

	public int ReadByteAt(long position)
	{
		if (position >= data.Length)
		{
			return -1;
		}

		// Bytes are returned as 0 to 255, so -1 can only mean end of data.
		return (int)(255 & data[(int)position]);
	}

	public int ReadAt(long position, byte[] buffer, int offset, int length)
	{
		if (data == null)
		{
			throw new System.InvalidOperationException(StringTable.Get(-1702966246));
		}

		if (position >= data.Length)
		{
			return -1;
		}

		// Clamps the read to the end: with 10 bytes, position 8 and length 5, it copies 2 and
		// returns 2.
		if (position + length > data.Length)
		{
			length = (int)(data.Length - position);
		}

		System.Array.Copy(data, (int)position, buffer, offset, length);
		return length;
	}

	public long GetLength()
	{
		return data.Length;
	}

	public void Close()
	{
		data = null;
	}
}
