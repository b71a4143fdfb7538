/*
 * Applies and checks PKCS7 padding, where each pad byte holds the pad count.
 */
using System;

#pragma warning disable 1591 // disable warning for missing XML code comments

internal sealed class Pkcs7Padding : IStreamAdapter
{
	public void SetSource(RandomSource random)
	{
	}

	public string GetName()
	{
		return "PKCS7";
	}

	public int ReadChunk(byte[] block, int offset)
	{
		// Fills from offset to the end of the block: a 16-byte block at offset 13 gets 3, 3, 3,
		// and 3 is returned.
		var num = (byte)(block.Length - offset);
		while (offset < block.Length)
		{
			block[offset] = num;
			offset++;
		}
		return num;
	}

	public int ReadAll(byte[] block)
	{
		// Returns the pad length to strip, and throws if the last byte is 0, is larger than the
		// block, or any pad byte differs from it.
		var num = block[block.Length - 1];
		if (num < 1 || num > block.Length)
		{
			throw new Exception("Pad block corrupted");
		}
		for (var i = 1; i <= num; i++)
		{
			if (block[block.Length - i] != num)
			{
				throw new Exception("Pad block corrupted");
			}
		}
		return num;
	}
}
