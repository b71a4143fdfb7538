/*
 * Inflates deflate data incrementally. Inflate runs a state machine that reads block headers,
 * copies stored blocks, builds Huffman tables for dynamic blocks and hands compressed blocks to
 * InflateCodes, writing output into the circular Window. Input position, output space and running
 * totals live on the DataStream passed to each call. The bit accumulator, window positions and
 * block progress live in fields, so a call can stop whenever input or output space runs out and a
 * later call resumes in the same State. Flush moves finished window bytes to the stream's output
 * and updates the checksum; Reset and Finish rewind or release the decoder.
 */
using System;

internal sealed class Inflater2
{
	/// <summary>
	/// InflateMask[n] equals (1 &lt;&lt; n) - 1, so ANDing with it keeps the low n bits; for
	/// example, InflateMask[3] is 7.
	/// </summary>
	private static readonly int[] InflateMask = new int[9]
	{
		0, 1, 3, 7, 15, 31, 63, 127, 255
	};

	/// <summary>
	/// The order in which a dynamic block lists the 3-bit lengths of the 19 code-length codes;
	/// state 4 stores the k-th length read at BitLengths[BitLengthOrder[k]].
	/// </summary>
	internal static readonly int[] BitLengthOrder = new int[19]
	{
		16, 17, 18, 0, 8, 7, 9, 6, 10, 5,
		11, 4, 12, 3, 13, 2, 14, 1, 15
	};

	/// <summary>
	/// 0 block header, 1 stored length, 2 stored copy, 3 dynamic table header, 4 code-length
	/// lengths, 5 literal/distance lengths, 6 Huffman decoding, 7 final flush, 8 done, 9 data
	/// error; any other value makes Inflate return -2.
	/// </summary>
	internal int State;

	/// <summary>
	/// Bytes of the current stored block not yet copied into Window.
	/// </summary>
	internal int CopyRemaining;

	/// <summary>
	/// The 14-bit dynamic header: bits 0-4 give the literal count minus 257, bits 5-9 the distance
	/// count minus 1, bits 10-13 the code-length count minus 4.
	/// </summary>
	internal int Table;

	/// <summary>
	/// Next slot of BitLengths to fill in states 4 and 5, kept in a field so filling can resume
	/// after running out of input.
	/// </summary>
	internal int Index;

	internal int[] BitLengths;

	/// <summary>
	/// Single-element arrays act as out parameters for InflateTrees: the table's bit width and its
	/// starting entry in HuffmanTable.
	/// </summary>
	internal int[] CodeLengthBits = new int[1];

	internal int[] TableOffset = new int[1];

	internal InflateCodes Huffman;

	/// <summary>
	/// The final-block bit of the current block header; once that block ends, the machine moves to
	/// state 7 instead of 0.
	/// </summary>
	internal int LastBlock;

	/// <summary>
	/// Bits are consumed least significant first from BitBuffer; BitCount says how many of its low
	/// bits are valid.
	/// </summary>
	internal int BitCount;

	internal int BitBuffer;

	internal int[] HuffmanTable;

	/// <summary>
	/// Circular output buffer: bytes from ReadPosition up to WritePosition, wrapping at WindowSize,
	/// are decoded but not yet flushed.
	/// </summary>
	internal byte[] Window;

	internal int WindowSize;

	internal int ReadPosition;

	internal int WritePosition;

	internal object ChecksumProvider;

	internal long Checksum;

	internal Inflater2(DataStream stream, object checksumProvider, int windowSize)
	{
		HuffmanTable = new int[4320];
		Window = new byte[windowSize];
		WindowSize = windowSize;
		ChecksumProvider = checksumProvider;
		State = 0;
		Reset(stream, null);
	}

	/// <summary>
	/// The current checksum is reported through checksum[0] before being reinitialised. Only states
	/// 4 and 5 own BitLengths, and only state 6 owns an active Huffman, so those are the cases
	/// released here.
	/// </summary>
	internal void Reset(DataStream stream, long[] checksum)
	{
		if (checksum != null)
		{
			checksum[0] = Checksum;
		}
		if (State == 4 || State == 5)
		{
			BitLengths = null;
		}
		if (State == 6)
		{
			Huffman.Reset(stream);
		}
		State = 0;
		BitCount = 0;
		BitBuffer = 0;
		ReadPosition = (WritePosition = 0);
		if (ChecksumProvider != null)
		{
			stream.ygs = Checksum = stream.ygt.guc(0L, null, 0, 0);
		}
	}

	/// <summary>
	/// Counts how many bytes can be written contiguously at writePosition. Behind ReadPosition, one
	/// slot stays free so a full window never looks empty: with read 100 and write 50 the result is
	/// 49. Otherwise writing runs to the window end: with WindowSize 32768 and write 200 the result
	/// is 32568.
	/// </summary>
	private int FreeSpace(int writePosition)
	{
		return (writePosition < ReadPosition) ? (ReadPosition - writePosition - 1) : (WindowSize - writePosition);
	}

	/// <summary>
	/// Every early return goes through this method, which stores the local cursors back into the
	/// fields and the stream so the next call resumes exactly here. It then flushes any output that
	/// is ready.
	/// </summary>
	private int SaveAndFlush(DataStream stream, int result, int bitBuffer, int bitCount, int inputIndex, int available, int writePosition)
	{
		BitBuffer = bitBuffer;
		BitCount = bitCount;
		stream.ygi = available;
		// Adds the bytes consumed during this call to the stream's running total before the input
		// index is replaced.
		stream.ygj += inputIndex - stream.ygh;
		stream.ygh = inputIndex;
		WritePosition = writePosition;
		return Flush(stream, result);
	}

	/// <summary>
	/// Works on local copies of the cursors and loops until it must return. A result of 1 means the
	/// final block has been fully flushed and -3 means the data is invalid. Any other value comes
	/// from Flush or InflateCodes. The incoming result is replaced by 0 as soon as a byte is
	/// consumed.
	/// </summary>
	internal int Inflate(DataStream stream, int result)
	{
		int count;
		int inputIndex = stream.ygh;
		int available = stream.ygi;
		int bitBuffer = BitBuffer;
		int bitCount = BitCount;
		int writePosition = WritePosition;
		int space = FreeSpace(writePosition);
		while (true)
		{
			switch (State)
			{
			case 0:
				while (bitCount < 3)
				{
					if (available == 0)
					{
						return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
					}
					result = 0;
					available--;
					bitBuffer |= (stream.ygg[inputIndex++] & 0xFF) << bitCount;
					bitCount += 8;
				}
				// The low header bit is the final-block flag, and the next two bits give the block
				// type: stored, fixed Huffman, dynamic Huffman, or the invalid value 3.
				count = bitBuffer & 7;
				LastBlock = count & 1;
				switch (ByteHelpers.SafeShiftRight(count, 1))
				{
				case 0:
					bitBuffer = ByteHelpers.SafeShiftRight(bitBuffer, 3);
					bitCount -= 3;
					// A stored block starts on a byte boundary. After the 3 header bits are
					// removed, the leftover bits of the partial byte are dropped: with 13 bits
					// buffered, 10 remain, 2 are dropped and 8 whole bits stay.
					count = bitCount & 7;
					bitBuffer = ByteHelpers.SafeShiftRight(bitBuffer, count);
					bitCount -= count;
					State = 1;
					break;
				case 1:
				{
					int[] literalBits = new int[1];
					int[] distanceBits = new int[1];
					int[][] literalTree = new int[1][];
					int[][] distanceTree = new int[1][];
					InflateTrees.GetFixedTables(literalBits, distanceBits, literalTree, distanceTree, stream);
					Huffman = new InflateCodes(literalBits[0], distanceBits[0], literalTree[0], distanceTree[0], stream);
					bitBuffer = ByteHelpers.SafeShiftRight(bitBuffer, 3);
					bitCount -= 3;
					State = 6;
					break;
				}
				case 2:
					bitBuffer = ByteHelpers.SafeShiftRight(bitBuffer, 3);
					bitCount -= 3;
					State = 3;
					break;
				case 3:
					bitBuffer = ByteHelpers.SafeShiftRight(bitBuffer, 3);
					bitCount -= 3;
					State = 9;
					stream.ygo = StringResolver.Decode(-75523292);
					result = -3;
					return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
				}
				break;
			case 1:
				while (bitCount < 32)
				{
					if (available == 0)
					{
						return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
					}
					result = 0;
					available--;
					bitBuffer |= (stream.ygg[inputIndex++] & 0xFF) << bitCount;
					bitCount += 8;
				}
				// The upper 16 bits must be the one's complement of the lower 16 bits, which hold
				// the block length.
				if ((ByteHelpers.SafeShiftRight(~bitBuffer, 16) & 0xFFFF) != (bitBuffer & 0xFFFF))
				{
					State = 9;
					stream.ygo = StringResolver.Decode(-75523891);
					result = -3;
					return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
				}
				CopyRemaining = bitBuffer & 0xFFFF;
				// After byte alignment, bitCount grows in steps of 8 and stops at 32, so clearing
				// the buffer discards exactly the four length bytes. A zero length goes straight
				// to the next block, or ends the stream after the final block.
				bitBuffer = (bitCount = 0);
				State = ((CopyRemaining != 0) ? 2 : ((LastBlock != 0) ? 7 : 0));
				break;
			case 2:
				if (available == 0)
				{
					return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
				}
				// When the window is full, first try wrapping writes to the start, which works
				// only if the reader has moved past index 0. Next try flushing to the caller. If
				// neither frees space, return so the caller can drain output.
				if (space == 0)
				{
					if (writePosition == WindowSize && ReadPosition != 0)
					{
						writePosition = 0;
						space = FreeSpace(writePosition);
					}
					if (space == 0)
					{
						WritePosition = writePosition;
						result = Flush(stream, result);
						writePosition = WritePosition;
						space = FreeSpace(writePosition);
						if (writePosition == WindowSize && ReadPosition != 0)
						{
							writePosition = 0;
							space = FreeSpace(writePosition);
						}
						if (space == 0)
						{
							return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
						}
					}
				}
				// Copies as many bytes as the block still needs, the input holds, and the window
				// has room for.
				result = 0;
				count = CopyRemaining;
				if (count > available)
				{
					count = available;
				}
				if (count > space)
				{
					count = space;
				}
				Buffer.BlockCopy(stream.ygg, inputIndex, Window, writePosition, count);
				inputIndex += count;
				available -= count;
				writePosition += count;
				space -= count;
				CopyRemaining -= count;
				if (CopyRemaining == 0)
				{
					State = ((LastBlock != 0) ? 7 : 0);
				}
				break;
			case 3:
				while (bitCount < 14)
				{
					if (available == 0)
					{
						return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
					}
					result = 0;
					available--;
					bitBuffer |= (stream.ygg[inputIndex++] & 0xFF) << bitCount;
					bitCount += 8;
				}
				Table = (count = bitBuffer & 0x3FFF);
				// Counts above 29 would mean more than 286 literal codes or more than 30 distance
				// codes, so they are rejected.
				if ((count & 0x1F) > 29 || ((count >> 5) & 0x1F) > 29)
				{
					State = 9;
					stream.ygo = StringResolver.Decode(-75523872);
					result = -3;
					return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
				}
				// Total lengths to read is (257 + literal field) + (1 + distance field): fields of
				// 29 and 29 give 316. The minimum of 258 also leaves room for the 19 code-length
				// lengths stored in state 4.
				count = 258 + (count & 0x1F) + ((count >> 5) & 0x1F);
				BitLengths = new int[count];
				bitBuffer = ByteHelpers.SafeShiftRight(bitBuffer, 14);
				bitCount -= 14;
				Index = 0;
				State = 4;
				break;
			case 4:
				while (Index < 4 + ByteHelpers.SafeShiftRight(Table, 10))
				{
					while (bitCount < 3)
					{
						if (available == 0)
						{
							return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
						}
						result = 0;
						available--;
						bitBuffer |= (stream.ygg[inputIndex++] & 0xFF) << bitCount;
						bitCount += 8;
					}
					BitLengths[BitLengthOrder[Index++]] = bitBuffer & 7;
					bitBuffer = ByteHelpers.SafeShiftRight(bitBuffer, 3);
					bitCount -= 3;
				}
				while (Index < 19)
				{
					BitLengths[BitLengthOrder[Index++]] = 0;
				}
				// 7 is the largest length a code-length code can have. On success the builder sets
				// CodeLengthBits[0] and TableOffset[0].
				CodeLengthBits[0] = 7;
				count = InflateTrees.BuildCodeLengthTree(BitLengths, CodeLengthBits, TableOffset, HuffmanTable, stream);
				// After -3 the decoder enters the error state. Any other nonzero result leaves
				// State at 4 with Index at 19, so the next call skips the reads and rebuilds the
				// tree.
				if (count != 0)
				{
					result = count;
					if (result == -3)
					{
						BitLengths = null;
						State = 9;
					}
					return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
				}
				Index = 0;
				State = 5;
				break;
			case 5:
			{
				while (true)
				{
					count = Table;
					if (Index >= 258 + (count & 0x1F) + ((count >> 5) & 0x1F))
					{
						break;
					}
					count = CodeLengthBits[0];
					while (bitCount < count)
					{
						if (available == 0)
						{
							return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
						}
						result = 0;
						available--;
						bitBuffer |= (stream.ygg[inputIndex++] & 0xFF) << bitCount;
						bitCount += 8;
					}
					// Each table entry is three ints: the value at +1 is the number of bits the
					// code uses, and +2 is the symbol.
					count = HuffmanTable[(TableOffset[0] + (bitBuffer & InflateMask[count])) * 3 + 1];
					int code = HuffmanTable[(TableOffset[0] + (bitBuffer & InflateMask[count])) * 3 + 2];
					if (code < 16)
					{
						bitBuffer = ByteHelpers.SafeShiftRight(bitBuffer, count);
						bitCount -= count;
						BitLengths[Index++] = code;
						continue;
					}
					// Symbol 16 repeats the previous length 3 to 6 times (2 extra bits). Symbol 17
					// writes 3 to 10 zeros (3 extra bits), and symbol 18 writes 11 to 138 zeros (7
					// extra bits). For example, 18 with extra bits 5 writes 16 zeros.
					int extraBits = ((code == 18) ? 7 : (code - 14));
					int repeat = ((code == 18) ? 11 : 3);
					while (bitCount < count + extraBits)
					{
						if (available == 0)
						{
							return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
						}
						result = 0;
						available--;
						bitBuffer |= (stream.ygg[inputIndex++] & 0xFF) << bitCount;
						bitCount += 8;
					}
					bitBuffer = ByteHelpers.SafeShiftRight(bitBuffer, count);
					bitCount -= count;
					repeat += bitBuffer & InflateMask[extraBits];
					bitBuffer = ByteHelpers.SafeShiftRight(bitBuffer, extraBits);
					bitCount -= extraBits;
					int position = Index;
					count = Table;
					// A repeat may not run past the declared total, and a 16 needs an earlier
					// length to copy.
					if (position + repeat > 258 + (count & 0x1F) + ((count >> 5) & 0x1F) || (code == 16 && position < 1))
					{
						BitLengths = null;
						State = 9;
						stream.ygo = StringResolver.Decode(-75523938);
						result = -3;
						return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
					}
					code = ((code == 16) ? BitLengths[position - 1] : 0);
					do
					{
						BitLengths[position++] = code;
					}
					while (--repeat != 0);
					Index = position;
				}
				TableOffset[0] = -1;
				int[] literalBits = new int[1];
				int[] distanceBits = new int[1];
				int[] literalTable = new int[1];
				int[] distanceTable = new int[1];
				// 9 and 6 are the requested lookup widths; BuildTrees writes the actual widths
				// back into these arrays.
				literalBits[0] = 9;
				distanceBits[0] = 6;
				count = Table;
				count = InflateTrees.BuildTrees(257 + (count & 0x1F), 1 + ((count >> 5) & 0x1F), BitLengths, literalBits, distanceBits, literalTable, distanceTable, HuffmanTable, stream);
				if (count != 0)
				{
					if (count == -3)
					{
						BitLengths = null;
						State = 9;
					}
					result = count;
					return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
				}
				Huffman = new InflateCodes(literalBits[0], distanceBits[0], HuffmanTable, literalTable[0], HuffmanTable, distanceTable[0], stream);
				BitLengths = null;
				State = 6;
				break;
			}
			// InflateCodes reads and updates this object's fields and the stream directly, so the
			// locals are stored first. After a result of 1 (end of block) they are reloaded from
			// what it left behind.
			case 6:
				BitBuffer = bitBuffer;
				BitCount = bitCount;
				stream.ygi = available;
				stream.ygj += inputIndex - stream.ygh;
				stream.ygh = inputIndex;
				WritePosition = writePosition;
				if ((result = Huffman.Process(this, stream, result)) != 1)
				{
					return Flush(stream, result);
				}
				result = 0;
				Huffman.Reset(stream);
				inputIndex = stream.ygh;
				available = stream.ygi;
				bitBuffer = BitBuffer;
				bitCount = BitCount;
				writePosition = WritePosition;
				space = FreeSpace(writePosition);
				State = ((LastBlock != 0) ? 7 : 0);
				break;
			case 7:
				WritePosition = writePosition;
				result = Flush(stream, result);
				writePosition = WritePosition;
				space = FreeSpace(writePosition);
				// Stays in state 7 until every window byte has reached the caller, so the end
				// result is reported only when output is complete.
				if (ReadPosition != WritePosition)
				{
					return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
				}
				State = 8;
				break;
			case 8:
				result = 1;
				return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
			case 9:
				result = -3;
				return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
			default:
				result = -2;
				return SaveAndFlush(stream, result, bitBuffer, bitCount, inputIndex, available, writePosition);
			}
		}
	}

	/// <summary>
	/// Both buffers are null afterwards, so the instance must not be used for decoding again.
	/// </summary>
	internal void Finish(DataStream stream)
	{
		Reset(stream, null);
		Window = null;
		HuffmanTable = null;
	}

	/// <summary>
	/// Preloads bytes at the window start and sets both positions past them, so Flush never emits
	/// them. length must not exceed WindowSize.
	/// </summary>
	internal void SetInput(byte[] buffer, int offset, int length)
	{
		Buffer.BlockCopy(buffer, offset, Window, 0, length);
		ReadPosition = length;
		WritePosition = length;
	}

	internal int IsStoredBlock()
	{
		return (State == 1) ? 1 : 0;
	}

	/// <summary>
	/// Copies ready bytes to the stream's output, limited by the output space in ygm. Copying
	/// happens in at most two runs because the window wraps. With WindowSize 32768, read 32000,
	/// write 500 and 1000 bytes of space, 768 bytes go first, then the read position wraps and
	/// min(500, 232) = 232 bytes follow.
	/// </summary>
	internal int Flush(DataStream stream, int result)
	{
		int outputIndex = stream.ygl;
		int readPosition = ReadPosition;
		int count = ((readPosition <= WritePosition) ? WritePosition : WindowSize) - readPosition;
		if (count > stream.ygm)
		{
			count = stream.ygm;
		}
		// A result of -5 becomes 0 once any byte is delivered.
		if (count != 0 && result == -5)
		{
			result = 0;
		}
		stream.ygm -= count;
		stream.ygn += count;
		// The checksum is updated over exactly the bytes handed out, in output order.
		if (ChecksumProvider != null)
		{
			stream.ygs = Checksum = stream.ygt.guc(Checksum, Window, readPosition, count);
		}
		Buffer.BlockCopy(Window, readPosition, stream.ygk, outputIndex, count);
		outputIndex += count;
		readPosition += count;
		if (readPosition == WindowSize)
		{
			readPosition = 0;
			if (WritePosition == WindowSize)
			{
				WritePosition = 0;
			}
			count = WritePosition - readPosition;
			if (count > stream.ygm)
			{
				count = stream.ygm;
			}
			if (count != 0 && result == -5)
			{
				result = 0;
			}
			stream.ygm -= count;
			stream.ygn += count;
			if (ChecksumProvider != null)
			{
				stream.ygs = Checksum = stream.ygt.guc(Checksum, Window, readPosition, count);
			}
			Buffer.BlockCopy(Window, readPosition, stream.ygk, outputIndex, count);
			outputIndex += count;
			readPosition += count;
		}
		stream.ygl = outputIndex;
		ReadPosition = readPosition;
		return result;
	}
}
