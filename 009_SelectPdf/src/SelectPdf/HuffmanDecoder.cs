/*
 * Decodes symbols from a bit stream using code tables whose rows hold a base value, a code length,
 * an extra-bit count or marker, and a code. BuildCanonicalCodes sorts the rows by length and
 * numbers them, which lets DecodeSymbol grow a prefix bit by bit and compare it against each row
 * in turn. Both methods stop at a terminator row.
 */
namespace SelectPdf
{
	internal sealed partial class HuffmanDecoder
	{
		private BitReader6 reader;
		/// <summary>
		/// The three markers are parsed from hexadecimal text when an instance is created and are
		/// compared only against column 2 of a row.
		/// </summary>
		internal int LongExtraMarker = int.Parse(StringResolver.Decode(-75618242), System.Globalization.NumberStyles.HexNumber);
		internal int InvalidMarker = int.Parse(StringResolver.Decode(-75617847), System.Globalization.NumberStyles.HexNumber);
		internal int TerminatorMarker = int.Parse(StringResolver.Decode(-75621831), System.Globalization.NumberStyles.HexNumber);
		internal int[][] CodeTableOne;
		internal int[][] CodeTableTwo;
		internal int[][] CodeTableThree;
		internal int[][] CodeTableFour;
		internal int[][] CodeTableFive;
		internal int[][] CodeTableSix;
		internal int[][] CodeTableSeven;
		internal int[][] CodeTableEight;
		internal int[][] CodeTableNine;
		internal int[][] CodeTableTen;
		internal int[][] CodeTableEleven;
		internal int[][] CodeTableTwelve;
		internal int[][] CodeTableThirteen;
		internal int[][] CodeTableFourteen;
		internal int[][] CodeTableFifteen;
		internal HuffmanDecoder(BitReader6 reader)
		{
            this.reader = reader;
            this.InitializeTables();
        }

		internal HuffmanDecoder()
		{
			this.InitializeTables();
		}

		/// <summary>
		/// Rows must be ordered by nondecreasing length, because num only grows and a longer row
		/// reads just its extra prefix bits; for example, a row {10, 3, 2, 5} matches after the
		/// bits 101, and two extra bits 11 then give 10 + 3 = 13.
		/// </summary>
		internal ProbeResult DecodeSymbol(int[][] table)
		{
            int num = 0;
            int num2 = 0;
            for (int i = 0; table[i][2] != TerminatorMarker; i++)
            {
                for (; num < table[i][1]; num++)
                {
                    int num3 = reader.ReadBit();
                    num2 = (num2 << 1 | num3);
                }
                if (num2 == table[i][3])
                {
                    if (table[i][2] == InvalidMarker)
                    {
                        return new ProbeResult(-1, false);
                    }
                    // A LongExtraMarker row reads a full 32-bit value and subtracts it from the
                    // base.
                    if (table[i][2] == LongExtraMarker)
                    {
                        int num4 = reader.ReadBits(32);
                        return new ProbeResult(table[i][0] - num4, true);
                    }
                    if (table[i][2] > 0)
                    {
                        int num5 = reader.ReadBits(table[i][2]);
                        return new ProbeResult(table[i][0] + num5, true);
                    }
                    // When column 2 is not positive and is not a marker, the base is returned
                    // without reading extra bits.
                    return new ProbeResult(table[i][0], true);
                }
            }
            return new ProbeResult(-1, false);
        }

        /// <summary>
        /// Sorts the first count rows in place by length, with zero-length rows placed after the
        /// others, then assigns codes. table needs a row at index count to copy in as the
        /// terminator.
        /// </summary>
        internal int[][] BuildCanonicalCodes(int[][] table, int count)
        {
            int i;
            for (i = 0; i < count; i++)
            {
                int num = i;
                while ((num < count) && (table[num][1] == 0))
                    num++;
                if (num == count)
                    break;
                int num2 = num + 1;
                while (num2 < count)
                {
                    // The strict less-than keeps the earliest of several equal-length rows, so
                    // rows of the same length stay in their original order.
                    if ((table[num2][1] > 0) && (table[num2][1] < table[num][1]))
                        num = num2;
                    num2++;
                }
                if (num != i)
                {
                    int[] array = table[num];
                    for (num2 = num; num2 > i; num2--)
                    {
                        table[num2] = table[num2 - 1];
                    }
                    table[i] = array;
                }
            }
            // Copies the row at index count to just after the last nonzero-length row, so decoding
            // stops there.
            table[i] = table[count];
            i = 0;
            int num3 = 0;
            table[i++][3] = num3++;
            while (table[i][2] != TerminatorMarker)
            {
                // Each code is the previous code plus one, shifted left by the increase in length;
                // lengths 2, 2, 3 give 00, 01, 100.
                num3 <<= table[i][1] - table[i - 1][1];
                table[i][3] = num3++;
                i++;
            }
            return table;
        }
    }
}
