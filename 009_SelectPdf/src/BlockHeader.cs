/*
 * Holds a packed 32-bit value and five byte fields, and serialises them into six bytes. The first
 * four bytes are the packed value in BitConverter's byte order. Byte 4 packs the binary digits of
 * the first three byte fields, and byte 5 packs the fourth and fifth.
 */
using System;
using System.Diagnostics;

internal struct BlockHeader
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private uint packedValue;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte firstByte;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte secondByte;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte thirdByte;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte fourthByte;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private byte fifthByte;

	internal uint GetPackedValue()
	{
		return packedValue;
	}

	internal void SetPackedValue(uint value)
	{
		packedValue = value;
	}

	internal byte GetFirstByte()
	{
		return firstByte;
	}

	internal void SetFirstByte(byte value)
	{
		firstByte = value;
	}

	internal byte GetSecondByte()
	{
		return secondByte;
	}

	internal void SetSecondByte(byte value)
	{
		secondByte = value;
	}

	internal byte GetThirdByte()
	{
		return thirdByte;
	}

	internal void SetThirdByte(byte value)
	{
		thirdByte = value;
	}

	internal byte GetFourthByte()
	{
		return fourthByte;
	}

	internal void SetFourthByte(byte value)
	{
		fourthByte = value;
	}

	internal byte GetFifthByte()
	{
		return fifthByte;
	}

	internal void SetFifthByte(byte value)
	{
		fifthByte = value;
	}

	/// <summary>
	/// Each field becomes a binary digit string; third, fourth and fifth are left-padded with a
	/// resolved string to 6, 3 and 5 characters. The joined digits are packed most significant
	/// first, and only the first packed byte is kept, so digits beyond the eighth are lost.
	/// </summary>
	internal byte[] ToByteArray()
	{
		byte[] result = new byte[6];
		Array.Copy(BitConverter.GetBytes(GetPackedValue()), result, 4);
		string first = Convert.ToString(GetFirstByte(), 2);
		string second = Convert.ToString(GetSecondByte(), 2);
		string third = Convert.ToString(GetThirdByte(), 2);
		while (third.Length < 6)
		{
			third = StringResolver.Decode(-75684773) + third;
		}
		string bits = first + second + third;
		int[] digits = new int[bits.Length];
		int index = 0;
		char[] chars = bits.ToCharArray();
		foreach (char c in chars)
		{
			digits[index] = int.Parse(bits[index].ToString());
			index++;
		}
		byte[] packed = PackBits(digits);
		result[4] = packed[0];
		first = Convert.ToString(GetFourthByte(), 2);
		while (first.Length < 3)
		{
			first = StringResolver.Decode(-75684773) + first;
		}
		second = Convert.ToString(GetFifthByte(), 2);
		while (second.Length < 5)
		{
			second = StringResolver.Decode(-75684773) + second;
		}
		third = first + second;
		digits = new int[third.Length];
		index = 0;
		chars = third.ToCharArray();
		foreach (char c2 in chars)
		{
			digits[index] = int.Parse(third[index].ToString());
			index++;
		}
		packed = PackBits(digits);
		result[5] = packed[0];
		return result;
	}

	/// <summary>
	/// Bits are placed from the high end of each byte, and a trailing partial byte is padded with
	/// zero bits. For example, [1,0,1] packs to one byte with bits 7 and 5 set, which is 160.
	/// </summary>
	private byte[] PackBits(int[] bits)
	{
		int length = bits.Length / 8;
		if (bits.Length % 8 != 0)
		{
			length++;
		}
		byte[] result = new byte[length];
		int byteIndex = 0;
		int bitIndex = 0;
		for (int i = 0; i < bits.Length; i++)
		{
			if (bits[i] != 0)
			{
				result[byteIndex] |= (byte)(1 << 7 - bitIndex);
			}
			bitIndex++;
			if (bitIndex == 8)
			{
				bitIndex = 0;
				byteIndex++;
			}
		}
		return result;
	}
}
