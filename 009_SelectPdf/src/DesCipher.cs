/*
 * Encrypts or decrypts single 8-byte blocks with DES. Init takes the key bytes from a
 * BinaryResource and expands them once into 32 packed subkey words in workingKey, stored in
 * reverse round order when decrypting. ProcessBlock checks state and bounds, then passes those
 * words to CryptBlock, so one round routine serves both directions. Init must run before
 * ProcessBlock, and the subkeys are the only state kept between blocks.
 */
using System;

internal class DesCipher : IStreamCodec
{
	/// <summary>
	/// Single-bit masks for a byte, most significant bit first, so key bit n is key[n &gt;&gt; 3]
	/// &amp; byteBits[n &amp; 7].
	/// </summary>
	private static readonly short[] byteBits = new short[8] { 128, 64, 32, 16, 8, 4, 2, 1 };

	private static readonly int[] bigBits = new int[24]
	{
		8388608, 4194304, 2097152, 1048576, 524288, 262144, 131072, 65536, 32768, 16384,
		8192, 4096, 2048, 1024, 512, 256, 128, 64, 32, 16,
		8, 4, 2, 1
	};

	/// <summary>
	/// Zero-based key bit numbers for the 56-bit key state. No entry is 7 mod 8, so the lowest bit
	/// of each key byte never reaches the subkeys.
	/// </summary>
	private static readonly byte[] permutedChoice1 = new byte[56]
	{
		56, 48, 40, 32, 24, 16, 8, 0, 57, 49,
		41, 33, 25, 17, 9, 1, 58, 50, 42, 34,
		26, 18, 10, 2, 59, 51, 43, 35, 62, 54,
		46, 38, 30, 22, 14, 6, 61, 53, 45, 37,
		29, 21, 13, 5, 60, 52, 44, 36, 28, 20,
		12, 4, 27, 19, 11, 3
	};

	private static readonly byte[] totalRotations = new byte[16]
	{
		1, 2, 4, 6, 8, 10, 12, 14, 15, 17,
		19, 21, 23, 25, 27, 28
	};

	/// <summary>
	/// The first 24 entries pick from the left half (0-27) of the rotated state, and the last 24
	/// pick from the right half (28-55).
	/// </summary>
	private static readonly byte[] permutedChoice2 = new byte[48]
	{
		13, 16, 10, 23, 0, 4, 2, 27, 14, 5,
		20, 9, 22, 18, 11, 3, 25, 7, 15, 6,
		26, 19, 12, 1, 40, 51, 30, 36, 46, 54,
		29, 39, 50, 44, 32, 47, 43, 48, 38, 55,
		33, 52, 45, 41, 49, 35, 28, 31
	};

	/// <summary>
	/// Each table is read in CryptBlock with a 6-bit index (0-63), and the eight results are ORed
	/// into one 32-bit round value.
	/// </summary>
	private static readonly uint[] spBox1;

	private static readonly uint[] spBox2;

	private static readonly uint[] spBox3;

	private static readonly uint[] spBox4;

	private static readonly uint[] spBox5;

	private static readonly uint[] spBox6;

	private static readonly uint[] spBox7;

	private static readonly uint[] spBox8;

	private int[] workingKey;

	/// <summary>
	/// Returns the live subkey array rather than a copy, so writing to it changes every later
	/// block. It is null before Init.
	/// </summary>
	internal virtual int[] GetSubKeys()
	{
		return workingKey;
	}

	[System.Runtime.CompilerServices.SpecialName]
	public virtual string GetAlgorithmName()
	{
		return StringResolver.Decode(-75932130);
	}

	[System.Runtime.CompilerServices.SpecialName]
	public bool IsEnabled()
	{
		return false;
	}

	/// <summary>
	/// Any other parameter type is rejected. The key must have at least 8 bytes, because subkey
	/// generation reads up to key[7]; shorter keys throw. Calling Init again replaces the subkeys.
	/// </summary>
	public virtual void Init(bool encrypting, ByteSource2 parameters)
	{
		if (!(parameters is BinaryResource))
		{
			throw new System.ArgumentException(StringResolver.Decode(-75932140));
		}
		workingKey = GenerateSubKeys(encrypting, ((BinaryResource)parameters).ToArray());
	}

	[System.Runtime.CompilerServices.SpecialName]
	public virtual int GetLength()
	{
		return 8;
	}

	/// <summary>
	/// Processes exactly one block and reports 8 bytes done. If fewer than 8 bytes remain after
	/// either offset, it throws instead of processing part of a block.
	/// </summary>
	public virtual int ProcessBlock(byte[] inBuf, int inOff, byte[] outBuf, int outOff)
	{
		if (workingKey == null)
		{
			throw new System.InvalidOperationException(StringResolver.Decode(-75932100));
		}
		if (inOff + 8 > inBuf.Length)
		{
			throw new Exception(StringResolver.Decode(-75587274));
		}
		if (outOff + 8 > outBuf.Length)
		{
			throw new Exception(StringResolver.Decode(-75931674));
		}
		CryptBlock(workingKey, inBuf, inOff, outBuf, outOff);
		return 8;
	}

	public virtual void Reset()
	{
	}

	protected static int[] GenerateSubKeys(bool encrypting, byte[] key)
	{
		int[] newKey = new int[32];
		bool[] pc1Bits = new bool[56];
		bool[] rotatedBits = new bool[56];
		for (int i = 0; i < 56; i++)
		{
			int bit = permutedChoice1[i];
			pc1Bits[i] = (key[bit >> 3] & byteBits[bit & 7]) != 0;
		}
		// Round r writes words 2r and 2r+1 when encrypting, but 30-2r and 31-2r when decrypting.
		// CryptBlock always reads the words in order, so decryption applies the round keys in
		// reverse.
		for (int round = 0; round < 16; round++)
		{
			int leftIndex;
			if (encrypting)
			{
				leftIndex = round << 1;
			}
			else
			{
				int reversed = 15 - round;
				leftIndex = reversed << 1;
			}
			int rightIndex = leftIndex + 1;
			newKey[leftIndex] = (newKey[rightIndex] = 0);
			// Rotates each 28-bit half left by the cumulative count. For example, with a count of
			// 1, rotatedBits[27] takes pc1Bits[0] and rotatedBits[55] takes pc1Bits[28].
			for (int k = 0; k < 28; k++)
			{
				int source = k + totalRotations[round];
				if (source < 28)
				{
					rotatedBits[k] = pc1Bits[source];
				}
				else
				{
					rotatedBits[k] = pc1Bits[source - 28];
				}
			}
			for (int k = 28; k < 56; k++)
			{
				int source = k + totalRotations[round];
				if (source < 56)
				{
					rotatedBits[k] = pc1Bits[source];
				}
				else
				{
					rotatedBits[k] = pc1Bits[source - 28];
				}
			}
			for (int k = 0; k < 24; k++)
			{
				if (rotatedBits[(int)permutedChoice2[k]])
				{
					newKey[leftIndex] |= bigBits[k];
				}
				if (rotatedBits[(int)permutedChoice2[k + 24]])
				{
					newKey[rightIndex] |= bigBits[k];
				}
			}
		}
		// Regroups each pair of 24-bit values so that every byte of the two words holds one 6-bit
		// group in its low six bits. This matches the & 0x3F lookups at shifts 0, 8, 16 and 24 in
		// CryptBlock.
		for (int k2 = 0; k2 != 32; k2 += 2)
		{
			int first = newKey[k2];
			int second = newKey[k2 + 1];
			newKey[k2] = (first & 16515072) << 6 | (first & 4032) << 10 | (int)((uint)(second & 16515072) >> 10) | (int)((uint)(second & 4032) >> 6);
			newKey[k2 + 1] = (first & 258048) << 12 | (first & 63) << 16 | (int)((uint)(second & 258048) >> 4) | (second & 63);
		}
		return newKey;
	}

	internal static void CryptBlock(int[] wKey, byte[] input, int inOff, byte[] outBytes, int outOff)
	{
		// Reads the block as two big-endian 32-bit halves. The swap steps that follow perform the
		// initial permutation and a one-bit rotation that lines the halves up for the table
		// lookups.
		uint left = ByteUtilities.ReadUInt32BigEndian(input, inOff);
		uint right = ByteUtilities.ReadUInt32BigEndian(input, inOff + 4);
		uint temp = (left >> 4 ^ right) & 252645135;
		right ^= temp;
		left ^= temp << 4;
		temp = (left >> 16 ^ right) & 65535;
		right ^= temp;
		left ^= temp << 16;
		temp = (right >> 2 ^ left) & 858993459;
		left ^= temp;
		right ^= temp << 2;
		temp = (right >> 8 ^ left) & 16711935;
		left ^= temp;
		right ^= temp << 8;
		right = (right << 1) | (right >> 31);
		temp = (left ^ right) & 2863311530u;
		left ^= temp;
		right ^= temp;
		left = (left << 1) | (left >> 31);
		// Each pass runs two Feistel rounds with four subkey words, so eight passes use all 32.
		// Rotating right by 4 aligns the 6-bit groups with the packed subkeys.
		for (int i = 0; i < 8; i++)
		{
			uint work = (right << 28) | (right >> 4);
			work ^= (uint)wKey[i * 4];
			temp = spBox7[work & 0x3F];
			temp |= spBox5[(work >> 8) & 0x3F];
			temp |= spBox3[(work >> 16) & 0x3F];
			temp |= spBox1[(work >> 24) & 0x3F];
			work = right ^ (uint)wKey[i * 4 + 1];
			temp |= spBox8[work & 0x3F];
			temp |= spBox6[(work >> 8) & 0x3F];
			temp |= spBox4[(work >> 16) & 0x3F];
			temp |= spBox2[(work >> 24) & 0x3F];
			left ^= temp;
			work = (left << 28) | (left >> 4);
			work ^= (uint)wKey[i * 4 + 2];
			temp = spBox7[work & 0x3F];
			temp |= spBox5[(work >> 8) & 0x3F];
			temp |= spBox3[(work >> 16) & 0x3F];
			temp |= spBox1[(work >> 24) & 0x3F];
			work = left ^ (uint)wKey[i * 4 + 3];
			temp |= spBox8[work & 0x3F];
			temp |= spBox6[(work >> 8) & 0x3F];
			temp |= spBox4[(work >> 16) & 0x3F];
			temp |= spBox2[(work >> 24) & 0x3F];
			right ^= temp;
		}
		// Undoes the rotation and the initial permutation. Writing right before left performs the
		// final swap of the halves.
		right = (right << 31) | (right >> 1);
		temp = (left ^ right) & 2863311530u;
		left ^= temp;
		right ^= temp;
		left = (left << 31) | (left >> 1);
		temp = (left >> 8 ^ right) & 16711935;
		right ^= temp;
		left ^= temp << 8;
		temp = (left >> 2 ^ right) & 858993459;
		right ^= temp;
		left ^= temp << 2;
		temp = (right >> 16 ^ left) & 65535;
		left ^= temp;
		right ^= temp << 16;
		temp = (right >> 4 ^ left) & 252645135;
		left ^= temp;
		right ^= temp << 4;
		ByteUtilities.WriteUInt32BigEndian(right, outBytes, outOff);
		ByteUtilities.WriteUInt32BigEndian(left, outBytes, outOff + 4);
	}
}
