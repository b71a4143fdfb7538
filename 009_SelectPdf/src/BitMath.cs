/*
 * Static integer helpers for shifting, rounding, ceiling division and alignment, plus loops that
 * block-copy a run of rows between jagged byte arrays or LookupTable rows.
 */
using System;

#pragma warning disable 1591

internal sealed class BitMath
{
	public static readonly int[] Values;

	public static int ShiftRight(int value, int shift)
	{
		return value >> shift;
	}

	/// <summary>
	/// Adds half of 2^shift before shifting so the result rounds to nearest, e.g. value 5, shift 1
	/// gives (5+1)&gt;&gt;1 = 3.
	/// </summary>
	public static int RoundShiftRight(int value, int shift)
	{
		return ShiftRight(value + (1 << (shift - 1)), shift);
	}

	/// <summary>
	/// Example: 10 and 4 give (10+4-1)/4 = 13/4 = 3.
	/// </summary>
	public static int CeilDivide(int value, int divisor)
	{
		return (value + divisor - 1) / divisor;
	}

	/// <summary>
	/// Example: 10 aligned to 8 becomes 17, then 17 - 1 = 16.
	/// </summary>
	public static int AlignUp(int value, int alignment)
	{
		value += alignment - 1;
		return value - (value % alignment);
	}

	/// <summary>
	/// Copies the first length bytes of rowCount consecutive rows; Buffer.BlockCopy counts bytes,
	/// not elements.
	/// </summary>
	public static void CopyRowsToBytes(LookupTable source, int sourceIndex, byte[][] target, int targetIndex, int rowCount, int length)
	{
		for (int row = 0; row < rowCount; row++)
		{
			Buffer.BlockCopy(source[sourceIndex + row], 0, target[targetIndex + row], 0, length);
		}
	}

	public static void CopyRowsBetween(LookupTable source, int sourceIndex, LookupTable target, int targetIndex, int rowCount, int length)
	{
		for (int row = 0; row < rowCount; row++)
		{
			Buffer.BlockCopy(source[sourceIndex + row], 0, target[targetIndex + row], 0, length);
		}
	}

	public static void CopyByteRows(byte[][] source, int sourceIndex, byte[][] target, int targetIndex, int rowCount, int length)
	{
		int row = 0;
		while (row < rowCount)
		{
			Buffer.BlockCopy(source[sourceIndex++], 0, target[targetIndex++], 0, length);
			row++;
		}
	}

}
