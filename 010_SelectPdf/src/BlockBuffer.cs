/*
 * Collects bytes into a fixed-size buffer and passes them to the transformer's HexDecode only in
 * whole buffers, writing results into the caller's output array. Return values count the bytes
 * produced, so callers advance their output offset by them.
 */
using System;

internal sealed class BlockBuffer
{
	internal byte[] Data;

	internal int Position;

	internal IChecksum Transformer;

	public BlockBuffer(IChecksum transformer, int size)
	{
		Transformer = transformer;
		// Size must be a whole number of transformer blocks: 16 passes with a block size of 8, 12
		// does not.
		if (size % transformer.EncodeBlockSize() != 0)
		{
			throw new ArgumentException(StringTable.GetString(-1703401443));
		}
		Data = new byte[size];
	}

	public int AppendByte(byte value, byte[] output, int outputOffset)
	{
		int num = 0;
		Data[Position++] = value;
		if (Position == Data.Length)
		{
			// A full buffer is processed in one call and reset; otherwise the byte waits and 0 is
			// returned.
			num = Transformer.HexDecode(Data, 0, Data.Length, output, outputOffset);
			Position = 0;
		}
		return num;
	}

	public int AppendBytes(byte[] input, int inputOffset, int length, byte[] output, int outputOffset)
	{
		if (length < 0)
		{
			throw new ArgumentException(StringTable.GetString(-1703204786));
		}
		int num = 0;
		int num2 = Data.Length - Position;
		// With a 16-byte buffer holding 10 bytes and 40 new bytes: 6 fill and flush the buffer,
		// the next 32 go to HexDecode straight from the input, and the last 2 stay buffered with
		// Position 2.
		if (length >= num2)
		{
			System.Array.Copy(input, inputOffset, Data, Position, num2);
			num += Transformer.HexDecode(Data, 0, Data.Length, output, outputOffset);
			Position = 0;
			length -= num2;
			inputOffset += num2;
			outputOffset += num;
			int num3 = length - length % Data.Length;
			num += Transformer.HexDecode(input, inputOffset, num3, output, outputOffset);
			length -= num3;
			inputOffset += num3;
		}
		if (length != 0)
		{
			System.Array.Copy(input, inputOffset, Data, Position, length);
			Position += length;
		}
		return num;
	}
}
