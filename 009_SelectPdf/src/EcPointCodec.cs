/*
 * Holds a key and a direction, sizes input and output blocks from the key's bit size, checks
 * incoming blocks, and runs the private step. SetSource must come first, since every other method
 * reads the key, direction and bit size it stores.
 */
using System;
using System.Collections.Generic;

internal sealed class EcPointCodec
{
	public EcPointCodec()
	{
	}

	/// <summary>
	/// Rejects any parameters that are not a DualKeyPair, then caches the bit size taken from the
	/// key's first part.
	/// </summary>
	internal void SetSource(bool forEncryption, ByteSource2 parameters)
	{
		if (!(parameters is DualKeyPair))
		{
			throw new Exception("f8e");
		}
		this.key = (DualKeyPair)parameters;
		this.forEncryption = forEncryption;
		this.bitSize = this.key.GetFirst().aqso();
	}

	/// <summary>
	/// Takes 1024 bits as an example: decrypting gives (1024+7)/8 = 128 bytes, and encrypting gives
	/// (1024-1)/8 = 127 bytes, one byte short so the value cannot reach the full width.
	/// </summary>
	internal int GetPrimaryByteLength()
	{
		if (!this.forEncryption)
		{
			return (this.bitSize + 7) / 8;
		}
		return (this.bitSize - 1) / 8;
	}

	/// <summary>
	/// Uses the same two formulas as GetPrimaryByteLength with the directions swapped, so for 1024
	/// bits encrypting gives 128 and decrypting gives 127.
	/// </summary>
	internal int GetAlternateByteLength()
	{
		if (!this.forEncryption)
		{
			return (this.bitSize - 1) / 8;
		}
		return (this.bitSize + 7) / 8;
	}

	internal BigInteger CreatePoint(byte[] data, int offset, int length)
	{
		// Accepts at most the whole width, ceil(bitSize/8).
		if (length > (this.bitSize + 7) / 8)
		{
			throw new Exception("f8g");
		}
		BigInteger value = new BigInteger(1, data, offset, length);
		if (value.aqsr(this.key.GetFirst()) >= 0)
		{
			throw new Exception("f8g");
		}
		return value;
	}

	/// <summary>
	/// Pads only when encrypting: a 125-byte result for a 128-byte block is copied starting at
	/// index 3, leaving leading zeros.
	/// </summary>
	internal byte[] ToPaddedBytes(BigInteger value)
	{
		byte[] array = value.aqsx();
		if (this.forEncryption)
		{
			int num = this.GetAlternateByteLength();
			if (array.Length < num)
			{
				byte[] array2 = new byte[num];
				array.CopyTo(array2, array2.Length - array.Length);
				array = array2;
			}
		}
		return array;
	}

	internal BigInteger ComputeSum(BigInteger input)
	{
		// With the extra key parts present, two partial results are built, one from KeyTwo and
		// KeyFour and one from KeyThree and KeyFive, then joined using KeySix; otherwise one call
		// uses GetSecond and GetFirst.
		if (this.key is CompositeKey)
		{
			CompositeKey compositeKey = (CompositeKey)this.key;
			BigInteger keyTwo = compositeKey.KeyTwo();
			BigInteger keyThree = compositeKey.KeyThree();
			BigInteger keyFour = compositeKey.KeyFour();
			BigInteger keyFive = compositeKey.KeyFive();
			BigInteger keySix = compositeKey.KeySix();
			BigInteger partial = input.aqsm(keyTwo).aqsl(keyFour, keyTwo);
			BigInteger anotherInteger = input.aqsm(keyThree).aqsl(keyFive, keyThree);
			return partial.aqso(anotherInteger).aqss(keySix).aqsp(keyTwo).aqss(keyThree).aqsl(anotherInteger);
		}
		return input.aqsl(this.key.GetSecond(), this.key.GetFirst());
	}

	private DualKeyPair key;

	private bool forEncryption;

	private int bitSize;
}
