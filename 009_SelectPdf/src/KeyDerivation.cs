/*
 * Derives key, salt and raw byte material by repeated hashing of a diversifier filled with a
 * one-byte id, followed by the inherited user and owner byte arrays, each repeated to a whole
 * number of blocks. Each round hashes that input revision times in total and emits one digest's
 * worth of output. It then adds the hash-derived block plus one into every block of the input so
 * the next round differs. The three Create methods convert bit sizes to bytes and pass ids 1, 2
 * and 3, so each request draws from a separate stream.
 */
using System;

internal sealed class KeyDerivation : EncryptionBase
{
	private ByteSink digest;

	private int digestSize;

	private int blockLength;

	internal KeyDerivation(ByteSink digest)
	{
		this.digest = digest;
		this.digestSize = digest.ReadInt32();
		this.blockLength = digest.ReadLength();
	}

	private void AddWithCarry(byte[] buffer, int offset, byte[] block)
	{
		// Adds block plus one to the block-sized slice of buffer as big-endian unsigned integers,
		// starting at the last byte; the carry out of the first byte is dropped, so the sum wraps.
		int num = (block[block.Length - 1] & 255) + (buffer[offset + block.Length - 1] & 255) + 1;
		buffer[offset + block.Length - 1] = (byte)num;
		num = (int)((uint)num >> 8);
		for (int i = block.Length - 2; i >= 0; i--)
		{
			num += (block[i] & 255) + (buffer[offset + i] & 255);
			buffer[offset + i] = (byte)num;
			num = (int)((uint)num >> 8);
		}
	}

	private byte[] DeriveBytes(int id, int length)
	{
		byte[] diversifier = new byte[this.blockLength];
		byte[] result = new byte[length];
		for (int i = 0; i != diversifier.Length; i++)
		{
			diversifier[i] = (byte)id;
		}
		byte[] userBlock;
		if (this.userKey != null && this.userKey.Length != 0)
		{
			// Rounds the length up to a whole number of blocks and fills it by cycling the key: 5
			// bytes with a block length of 64 give 64 bytes repeating those 5.
			userBlock = new byte[this.blockLength * ((this.userKey.Length + this.blockLength - 1) / this.blockLength)];
			for (int j = 0; j != userBlock.Length; j++)
			{
				userBlock[j] = this.userKey[j % this.userKey.Length];
			}
		}
		else
		{
			userBlock = new byte[0];
		}
		byte[] ownerBlock;
		if (this.ownerKey != null && this.ownerKey.Length != 0)
		{
			ownerBlock = new byte[this.blockLength * ((this.ownerKey.Length + this.blockLength - 1) / this.blockLength)];
			for (int k = 0; k != ownerBlock.Length; k++)
			{
				ownerBlock[k] = this.ownerKey[k % this.ownerKey.Length];
			}
		}
		else
		{
			ownerBlock = new byte[0];
		}
		byte[] input = new byte[userBlock.Length + ownerBlock.Length];
		System.Array.Copy(userBlock, 0, input, 0, userBlock.Length);
		System.Array.Copy(ownerBlock, 0, input, userBlock.Length, ownerBlock.Length);
		byte[] block = new byte[this.blockLength];
		// Ceiling division: 24 bytes requested with a 20-byte digest give 2 rounds, the second
		// copying only 4 bytes.
		int rounds = (length + this.digestSize - 1) / this.digestSize;
		byte[] hash = new byte[this.digestSize];
		for (int l = 1; l <= rounds; l++)
		{
			this.digest.WriteBytes(diversifier, 0, diversifier.Length);
			this.digest.WriteBytes(input, 0, input.Length);
			this.digest.WriteFrom(hash, 0);
			for (int m = 1; m != this.revision; m++)
			{
				this.digest.WriteBytes(hash, 0, hash.Length);
				this.digest.WriteFrom(hash, 0);
			}
			for (int n = 0; n != block.Length; n++)
			{
				block[n] = hash[n % hash.Length];
			}
			for (int p = 0; p != input.Length / this.blockLength; p++)
			{
				this.AddWithCarry(input, p * this.blockLength, block);
			}
			if (l == rounds)
			{
				System.Array.Copy(hash, 0, result, (l - 1) * this.digestSize, result.Length - (l - 1) * this.digestSize);
			}
			else
			{
				System.Array.Copy(hash, 0, result, (l - 1) * this.digestSize, hash.Length);
			}
		}
		return result;
	}

	internal override ByteSource2 CreateKeyFromPassword(string password, int keySize)
	{
		// Sizes arrive in bits, so 128 becomes 16 bytes; a size not divisible by 8 is truncated.
		keySize /= 8;
		byte[] array = this.DeriveBytes(1, keySize);
		FormatResolver formatResolver = new FormatResolver();
		return formatResolver.CreateDecoder(password, array, 0, keySize);
	}

	internal override ByteSource2 CreateKeyFromPasswordAndRevision(string password, int keySize, int saltSize)
	{
		keySize /= 8;
		saltSize /= 8;
		byte[] array = this.DeriveBytes(1, keySize);
		FormatResolver formatResolver = new FormatResolver();
		BinaryResource left = formatResolver.CreateDecoder(password, array, 0, keySize);
		byte[] salt = this.DeriveBytes(2, saltSize);
		return new ByteSegment(left, salt, 0, saltSize);
	}

	internal override ByteSource2 CreateKeyFromLength(int keySize)
	{
		keySize /= 8;
		return new BinaryResource(this.DeriveBytes(3, keySize), 0, keySize);
	}
}
