/*
 * Reads whole bytes and most-significant-first bits from one array, sharing Position between both.
 * ReadBit reads the current byte and steps back, so Position moves to the next byte only after all
 * eight bits are consumed.
 */
#pragma warning disable 1591

internal sealed class BitReader6
{
	private byte[] data;

	internal int Position;

	/// <summary>
	/// Counts down from 7 (most significant bit) to 0, then resets to 7.
	/// </summary>
	private int bitIndex = 7;

	internal BitReader6(byte[] a)
	{
		data = a;
	}

	internal short ReadByte()
	{
		int index = Position;
		Position = index + 1;
		return (short)(data[index] & 255);
	}

	internal void ReadBytesInto(short[] a)
	{
		for (int c = 0; c < a.Length; c++)
		{
			// Once the data runs out, the remaining slots keep their old values and Position stops
			// advancing.
			if (Position < data.Length)
			{
				int index = Position;
				Position = index + 1;
				a[c] = (short)(data[index] & 255);
			}
		}
	}

	internal int ReadBit()
	{
		short c = ReadByte();
		short mask = (short)(1 << bitIndex);
		int i = (c & mask) >> bitIndex;
		bitIndex = bitIndex - 1;
		if (bitIndex != -1)
		{
			// Steps back so the next bit comes from the same byte; with byte 160 (10100000), calls
			// return 1, 0, 1, 0, and so on.
			Skip(-1);
			return i;
		}
		bitIndex = 7;
		return i;
	}

	internal int ReadBits(int a)
	{
		int c = 0;
		int e = 0;
		while (e < a)
		{
			// Bits accumulate most significant first: reading 1, 0, 1 yields 5.
			c = c << 1 | ReadBit();
			e++;
		}
		return c;
	}

	internal void Skip(int a)
	{
		Position += a;
	}

	internal void AlignToByte()
	{
		if (bitIndex != 7)
		{
			// Consumes the rest of a partial byte; with bitIndex 4, five bits are read, leaving
			// bitIndex 7 and Position on the next byte.
			ReadBits(bitIndex + 1);
		}
	}

	internal bool IsAtEnd()
	{
		return Position == data.Length;
	}
}
