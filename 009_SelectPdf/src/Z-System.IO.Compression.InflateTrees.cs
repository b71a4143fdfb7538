/*
 * Builds multi-level lookup tables for canonical Huffman codes from per-symbol code lengths.
 * BuildHuffmanTable does the work; BuildCodeLengthTree and BuildTrees run it on the code-length,
 * literal/length and distance alphabets and turn failures into a message on stream.ygo. Results
 * come back in one-element arrays. Each table entry is three ints, so entry n starts at int 3n.
 */
using System;

internal sealed class InflateTrees
{
	internal static readonly int[] FixedLitLengths;
	internal static readonly int[] FixedDistLengths;
	internal static readonly int[] LengthBaseCodes;
	internal static readonly int[] LengthExtraBits;
	internal static readonly int[] DistBaseCodes;
	internal static readonly int[] DistExtraBits;

	/// <summary>
	/// Returns 0; -3 for over-subscribed lengths or more than 1440 entries in used[0]; or -5 for an
	/// incomplete code. Calls that share used[0] pack their tables one after another. bits[0]
	/// carries the requested root width in and the width used out.
	/// </summary>
	internal static int BuildHuffmanTable(int[] lengths, int lengthsOffset, int count, int simpleCount, int[] baseValues, int[] extraBits, int[] tableStart, int[] bits, int[] table, int[] used, int[] values)
	{
		int[] counts = new int[16];
		int[] entry = new int[3];
		int[] tableBase = new int[15];
		int[] offsets = new int[16];
		int bitCount;
		int code;
		int index;
		int tableBits;
		int bitsBefore;
		int currentLength;
		int level;
		int maxLength;
		int fill;
		int remaining;
		int dummyCodes;
		int offsetIndex;
		int tablePosition;
		int tableSize;
		int levelMask;

		index = 0;
		code = count;
		do
		{
			counts[lengths[lengthsOffset + index]]++;
			index++;
			code--;
		}
		while (code != 0);

		// All lengths are zero: tableStart[0] becomes -1 and bits[0] becomes 0, which both callers
		// check.
		if (counts[0] == count)
		{
			tableStart[0] = -1;
			bits[0] = 0;
			return 0;
		}

		// Clamps the root width between the shortest and longest lengths: a request of 9 with
		// lengths 2 to 7 gives 7.
		tableBits = bits[0];
		for (bitCount = 1; bitCount <= 15; bitCount++)
		{
			if (counts[bitCount] != 0)
			{
				break;
			}
		}
		currentLength = bitCount;
		if (tableBits < bitCount)
		{
			tableBits = bitCount;
		}
		for (code = 15; code != 0; code--)
		{
			if (counts[code] != 0)
			{
				break;
			}
		}
		maxLength = code;
		if (tableBits > code)
		{
			tableBits = code;
		}
		bits[0] = tableBits;

		// dummyCodes counts the unused codes. For {1,1,1} it falls to -1, giving -3. For {1,2} it
		// leaves 1, which is added to counts[2] as a filler code and makes the result -5.
		dummyCodes = 1 << bitCount;
		while (bitCount < code)
		{
			if ((dummyCodes -= counts[bitCount]) < 0)
			{
				return -3;
			}
			bitCount++;
			dummyCodes <<= 1;
		}
		if ((dummyCodes -= counts[code]) < 0)
		{
			return -3;
		}
		counts[code] += dummyCodes;

		// offsets[k] becomes the first index in values for length k: counts of 1, 2 and 4 give 0,
		// 1 and 3.
		offsets[1] = bitCount = 0;
		index = 1;
		offsetIndex = 2;
		while (--code != 0)
		{
			offsets[offsetIndex] = (bitCount += counts[index]);
			offsetIndex++;
			index++;
		}

		code = 0;
		index = 0;
		do
		{
			if ((bitCount = lengths[lengthsOffset + index]) != 0)
			{
				values[offsets[bitCount]++] = code;
			}
			index++;
		}
		while (++code < count);

		// offsets[maxLength] now counts the real symbols, so slots reached past them are filler
		// entries marked 192.
		count = offsets[maxLength];
		offsets[0] = code = 0;
		index = 0;
		level = -1;
		bitsBefore = -tableBits;
		tableBase[0] = 0;
		tablePosition = 0;
		tableSize = 0;

		for (; currentLength <= maxLength; currentLength++)
		{
			remaining = counts[currentLength];
			while (remaining-- != 0)
			{
				// Opens sub-tables until currentLength fits, widening each one while the codes
				// left would leave slots empty.
				while (currentLength > bitsBefore + tableBits)
				{
					level++;
					bitsBefore += tableBits;
					tableSize = maxLength - bitsBefore;
					tableSize = tableSize > tableBits ? tableBits : tableSize;
					fill = 1 << (bitCount = currentLength - bitsBefore);
					if (fill > remaining + 1)
					{
						fill -= remaining + 1;
						offsetIndex = currentLength;
						if (bitCount < tableSize)
						{
							while (++bitCount < tableSize)
							{
								if ((fill <<= 1) <= counts[++offsetIndex])
								{
									break;
								}
								fill -= counts[offsetIndex];
							}
						}
					}
					tableSize = 1 << bitCount;
					if (used[0] + tableSize > 1440)
					{
						return -3;
					}
					tableBase[level] = tablePosition = used[0];
					used[0] += tableSize;
					// Links the sub-table from its parent slot, storing its width, tableBits and
					// its start relative to that slot.
					if (level != 0)
					{
						offsets[level] = code;
						entry[0] = (byte)bitCount;
						entry[1] = (byte)tableBits;
						bitCount = ByteHelpers.SafeShiftRight(code, bitsBefore - tableBits);
						entry[2] = tablePosition - tableBase[level - 1] - bitCount;
						System.Buffer.BlockCopy(entry, 0, table, (tableBase[level - 1] + bitCount) * 3 * 4, 12);
					}
					else
					{
						tableStart[0] = tablePosition;
					}
				}

				// Symbols below simpleCount are stored as they are. Other symbols store baseValues
				// and extraBits + 80, both indexed by the symbol minus simpleCount.
				entry[1] = (byte)(currentLength - bitsBefore);
				if (index >= count)
				{
					entry[0] = 192;
				}
				else if (values[index] < simpleCount)
				{
					entry[0] = (byte)(values[index] < 256 ? 0 : 96);
					entry[2] = values[index++];
				}
				else
				{
					entry[0] = (byte)(extraBits[values[index] - simpleCount] + 16 + 64);
					entry[2] = baseValues[values[index++] - simpleCount];
				}

				// Codes are read low bit first, so a 7-bit code fills 4 slots of a 512-slot table,
				// 128 apart.
				fill = 1 << (currentLength - bitsBefore);
				bitCount = ByteHelpers.SafeShiftRight(code, bitsBefore);
				while (bitCount < tableSize)
				{
					System.Buffer.BlockCopy(entry, 0, table, (tablePosition + bitCount) * 3 * 4, 12);
					bitCount += fill;
				}

				// Increments code in bit-reversed order: at length 3, 3 becomes 7.
				for (bitCount = 1 << (currentLength - 1); (code & bitCount) != 0; bitCount = ByteHelpers.SafeShiftRight(bitCount, 1))
				{
					code ^= bitCount;
				}
				code ^= bitCount;

				// Drops back to shallower tables whose prefix no longer matches. Level 0 has mask
				// 0, so it always matches.
				levelMask = (1 << bitsBefore) - 1;
				while ((code & levelMask) != offsets[level])
				{
					level--;
					bitsBefore -= tableBits;
					levelMask = (1 << bitsBefore) - 1;
				}
			}
		}

		if (dummyCodes == 0 || maxLength == 1)
		{
			return 0;
		}
		return -5;
	}

	/// <summary>
	/// With simpleCount at 19 the null base arrays are never read. An incomplete or all-zero set
	/// becomes -3.
	/// </summary>
	internal static int BuildCodeLengthTree(int[] lengths, int[] bits, int[] tableStart, int[] table, DataStream stream)
	{
		int[] used = new int[1];
		int[] values = new int[19];
		int result = BuildHuffmanTable(lengths, 0, 19, 19, null, null, tableStart, bits, table, used, values);
		if (result == -3)
		{
			stream.ygo = StringResolver.Decode(-75523976);
		}
		else if (result == -5 || bits[0] == 0)
		{
			stream.ygo = StringResolver.Decode(-75524054);
			result = -3;
		}
		return result;
	}

	/// <summary>
	/// Literal lengths come first and distance lengths after them. Because used and values are
	/// shared, both tables are packed into the same table array. A -4 result passes through with no
	/// message.
	/// </summary>
	internal static int BuildTrees(int literalCount, int distanceCount, int[] lengths, int[] literalBits, int[] distanceBits, int[] literalTableStart, int[] distanceTableStart, int[] table, DataStream stream)
	{
		int[] used = new int[1];
		int[] values = new int[288];
		int result = BuildHuffmanTable(lengths, 0, literalCount, 257, LengthBaseCodes, LengthExtraBits, literalTableStart, literalBits, table, used, values);
		if (result != 0 || literalBits[0] == 0)
		{
			if (result == -3)
			{
				stream.ygo = StringResolver.Decode(-75523648);
			}
			else if (result != -4)
			{
				stream.ygo = StringResolver.Decode(-75523591);
				result = -3;
			}
			return result;
		}

		result = BuildHuffmanTable(lengths, literalCount, distanceCount, 0, DistBaseCodes, DistExtraBits, distanceTableStart, distanceBits, table, used, values);
		// An empty distance table fails only when literalCount exceeds 257.
		if (result != 0 || distanceBits[0] == 0 && literalCount > 257)
		{
			if (result == -3)
			{
				stream.ygo = StringResolver.Decode(-75523694);
			}
			else if (result == -5)
			{
				stream.ygo = StringResolver.Decode(-75523663);
				result = -3;
			}
			else if (result != -4)
			{
				stream.ygo = StringResolver.Decode(-75523760);
				result = -3;
			}
			return result;
		}
		return 0;
	}

	/// <summary>
	/// Hands back the shared static arrays themselves, with root widths 9 and 5, so a write through
	/// them reaches every later caller.
	/// </summary>
	internal static int GetFixedTables(int[] literalBits, int[] distanceBits, int[][] literalTable, int[][] distanceTable, DataStream stream)
	{
		literalBits[0] = 9;
		distanceBits[0] = 5;
		literalTable[0] = FixedLitLengths;
		distanceTable[0] = FixedDistLengths;
		return 0;
	}
}
