/*
 * Encrypts or decrypts with AES in CBC mode, buffering input into 16-byte blocks across Update
 * calls and padding or unpadding in Finish. The chaining block carries each cipher block into the
 * next. When encrypting, the IV itself is emitted as the first output block. Callers size output
 * with GetUpdateLength and GetOutputLength, call Update any number of times, then call Finish
 * once.
 */
using System;

internal sealed class CbcCipher
{
	private AesCipher cipher;

	private int bufferOffset;

	private bool encrypting;

	private bool writeIv;

	private int blockSize = 16;

	private byte[] chainBlock = new byte[16];

	private byte[] inputBlock = new byte[16];

	private byte[] buffer = new byte[16];

	internal CbcCipher(byte[] key, byte[] iv, bool encrypt)
	{
		// A 16-byte key selects AES-128, and any other length is treated as a 256-bit key.
		if (key.Length == blockSize)
		{
			cipher = new AesCipher(AesCipher.AesKeySize.Bits128, key);
		}
		else
		{
			cipher = new AesCipher(AesCipher.AesKeySize.Bits256, key);
		}
		Array.Copy(iv, 0, buffer, 0, iv.Length);
		Array.Copy(iv, 0, chainBlock, 0, iv.Length);
		if (encrypt)
		{
			// Marking the buffer full with the IV makes the next Update flush it, and writeIv
			// sends it to output unencrypted.
			bufferOffset = buffer.Length;
			writeIv = true;
		}
		encrypting = encrypt;
	}

	internal void Update(byte[] input, int inputOffset, int length, byte[] output, int outputOffset)
	{
		if (length < 0)
		{
			throw new ArgumentException(StringResolver.Decode(-75586422));
		}
		int written = 0;
		int free = buffer.Length - bufferOffset;
		if (length > free)
		{
			Array.Copy(input, inputOffset, buffer, bufferOffset, free);
			written += ProcessBlock(buffer, 0, output, outputOffset);
			bufferOffset = 0;
			length -= free;
			inputOffset += free;
			// The test is strictly greater, so a final full block stays buffered and Finish always
			// has a block to pad or unpad.
			while (length > buffer.Length)
			{
				written += ProcessBlock(input, inputOffset, output, outputOffset + written);
				length -= blockSize;
				inputOffset += blockSize;
			}
		}
		Array.Copy(input, inputOffset, buffer, bufferOffset, length);
		bufferOffset += length;
	}

	internal int Finish(byte[] output)
	{
		int result = 0;
		int offset = 0;
		if (encrypting)
		{
			if (bufferOffset == blockSize)
			{
				result = ProcessBlock(buffer, 0, output, offset);
				bufferOffset = 0;
			}
			// With bufferOffset 11 this writes five bytes of value 5; with an empty buffer, a
			// whole block of 16s is added.
			AddPadding(buffer, bufferOffset);
			result += ProcessBlock(buffer, 0, output, offset + result);
		}
		else
		{
			if (bufferOffset == blockSize)
			{
				result = ProcessBlock(buffer, 0, output, 0);
				bufferOffset = 0;
			}
			// The padding length is read from the last byte of output, so output must end exactly
			// where the decrypted data does.
			result -= RemovePadding(output);
		}
		return result;
	}

	internal int GetUpdateLength(int length)
	{
		int total = length + bufferOffset;
		// For example, bufferOffset 16 plus length 20 gives 36 and returns 32, while an aligned
		// total of 32 returns 16 because the last block stays buffered.
		int remainder = total % buffer.Length;
		if (remainder == 0)
		{
			return total - buffer.Length;
		}
		return total - remainder;
	}

	internal int GetOutputLength()
	{
		int total = bufferOffset;
		int remainder = total % buffer.Length;
		if (remainder == 0)
		{
			if (encrypting)
			{
				return total + buffer.Length;
			}
			return total;
		}
		return total - remainder + buffer.Length;
	}

	private int ProcessBlock(byte[] input, int inputOffset, byte[] output, int outputOffset)
	{
		int written = 0;
		if (inputOffset + blockSize > input.Length)
		{
			throw new ArgumentException(StringResolver.Decode(-75586399));
		}
		if (encrypting && writeIv)
		{
			Array.Copy(input, inputOffset, output, outputOffset, blockSize);
			writeIv = false;
			written = blockSize;
		}
		else if (encrypting)
		{
			for (int j = 0; j < blockSize; j++)
			{
				chainBlock[j] ^= input[inputOffset + j];
			}
			written = cipher.ajbr(chainBlock, output, outputOffset);
			Array.Copy(output, outputOffset, chainBlock, 0, chainBlock.Length);
		}
		else
		{
			Array.Copy(input, inputOffset, inputBlock, 0, blockSize);
			written = cipher.ajbs(inputBlock, output, outputOffset);
			for (int k = 0; k < blockSize; k++)
			{
				output[outputOffset + k] ^= chainBlock[k];
			}
			// Swapping the arrays keeps the just-read ciphertext as the next chaining block
			// without allocating.
			byte[] previous = chainBlock;
			chainBlock = inputBlock;
			inputBlock = previous;
		}
		return written;
	}

	private static int AddPadding(byte[] block, int offset)
	{
		int padLength = block.Length - offset;
		for (; offset < block.Length; offset++)
		{
			block[offset] = (byte)padLength;
		}
		return padLength;
	}

	private static int RemovePadding(byte[] data)
	{
		int padLength = data[data.Length - 1] & 0xFF;
		for (int i = 1; i <= padLength; i++)
		{
			// Any mismatching byte sets the pad length to zero, so nothing is stripped.
			if (data[data.Length - i] != padLength)
			{
				padLength = 0;
			}
		}
		return padLength;
	}
}
