/*
 * Collects bytes in a fixed buffer whose size is a multiple of the transform's block size, and
 * hands only full buffers or whole buffer-sized runs of input to HexEncode; any remainder is kept
 * for later calls.
 */
using System;

internal sealed class BlockBuffer2
{
	internal byte[] buffer;
	internal int    bufferPos;

	internal IChecksum     transform;

	public BlockBuffer2(IChecksum cipher, int size)
	{
		transform = cipher;

		if ((size % cipher.EncodeBlockSize()) != 0)
		{
			throw new ArgumentException(StringTable.GetString(-1703401443));
		}

		buffer = new byte[size];
	}

	public int PutByte(
		byte	input,
		byte[]	output,
		int		outOffset)
	{
		int written = 0;

		buffer[bufferPos++] = input;

		if (bufferPos == buffer.Length)
		{
			written = transform.HexEncode(buffer, 0, buffer.Length, output, outOffset);
			bufferPos = 0;
		}

		return written;
	}

	public int ProcessBlocks(byte[] input, int inOffset, int length,
		byte[] output, int outOffset)
	{
		if (length < 0)
		{
			throw new ArgumentException(StringTable.GetString(-1703204786));
		}

		int written = 0;

		// Example with a 16-byte buffer holding 10 bytes and 30 new bytes: 6 fill the buffer,
		// which is encoded; 16 of the remaining 24 are encoded straight from input; the last 8 are
		// kept, leaving bufferPos at 8.
		int gapLength = buffer.Length - bufferPos;

		// Input that exactly fills the gap is encoded at once, so the buffer is never left full
		// and PutByte always has room for its byte.
		if (length >= gapLength)
		{
			Array.Copy(input, inOffset, buffer, bufferPos, gapLength);

			written += transform.HexEncode(buffer, 0, buffer.Length, output, outOffset);

			bufferPos = 0;
			length -= gapLength;
			inOffset	+= gapLength;
			outOffset	+= written;

			/*
			 * process 'whole' blocks of bytes
			 */
			int wholeLength = length - (length % buffer.Length);
			written += transform.HexEncode(input, inOffset, wholeLength, output, outOffset);
			length -= wholeLength;
			inOffset	+= wholeLength;
		}

		/*
		 * copy anything left over to the buffer
		 */
		if (length > 0)
		{
			Array.Copy(input, inOffset, buffer, bufferPos, length);
			bufferPos += length;
		}

		return written;
	}
}
