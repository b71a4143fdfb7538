/*
 * Decodes ASCII85 text into bytes. A first pass counts 'z' bytes and line feeds to size the output
 * buffer. A second pass skips CR and LF, writes four zero bytes for each 'z', and turns each
 * five-character group into a base-85 number split into four big-endian bytes. The buffer is then
 * trimmed to the bytes actually written.
 */
using System;

internal sealed class Ascii85Decoder
{
	public byte[] Decode(byte[] a)
	{
		this.length = a.Length;
		this.zeroGroupCount = 0;
		this.lineBreakCount = 0;
		this.outputIndex = 0;
		for (int i = 0; i < this.length; i++)
		{
			if (a[i] == 122)
			{
				this.zeroGroupCount++;
			}
			else if (a[i] == 10)
			{
				this.lineBreakCount++;
			}
		}
		// Each 'z' grows from one byte to four, which adds three per 'z'. For example, 10 input
		// bytes with one line feed and one 'z' give 10 - 1 + 1 + 3 = 13 slots.
		byte[] array = new byte[this.length - this.lineBreakCount + 1 + this.zeroGroupCount * 3];
		for (int position = 0; position < this.length; position++)
		{
			long group = 0L;
			int current = (int)a[position];
			while (current == 10 || current == 13)
			{
				position++;
				if (position == this.length)
				{
					current = 0;
				}
				else
				{
					current = (int)a[position];
				}
			}
			if (current == 122)
			{
				for (int j = 0; j < 4; j++)
				{
					array[this.outputIndex] = 0;
					this.outputIndex++;
				}
			}
			else if (this.length - position > 4 && current > 32 && current < 118)
			{
				for (int k = 0; k < 5; k++)
				{
					if (position < a.Length)
					{
						current = (int)a[position];
					}
					while (current == 10 || current == 13)
					{
						position++;
						if (position == this.length)
						{
							current = 0;
						}
						else
						{
							current = (int)a[position];
						}
					}
					position++;
					if ((current > 32 && current < 118) || current == 126)
					{
						// The weights are the powers of 85, from the fourth down to the zeroth.
						// For example, the group "!!!!#" adds only (35 - 33) * 1 = 2.
						group += (long)(current - 33) * this.multipliers[k];
					}
				}
				for (int l = 0; l < 4; l++)
				{
					// The divisors are 2^24, 2^16, 2^8 and 1, and the byte cast keeps the low 8
					// bits. For example, a group value of 258 gives 0, 0, 1, 2.
					array[this.outputIndex] = (byte)(group / this.divisors[l]);
					this.outputIndex++;
				}
				// Steps back one because the outer loop's increment would otherwise skip the
				// character after the group.
				position--;
			}
		}
		// Only the first outputIndex bytes were filled, so the copy drops unused slots.
		byte[] array2 = new byte[this.outputIndex];
		Array.Copy(array, 0, array2, 0, this.outputIndex);
		return array2;
	}

	private long[] divisors = new long[] { 16777216L, 65536L, 256L, 1L };

	private long[] multipliers = new long[] { 52200625L, 614125L, 7225L, 85L, 1L };

	private int zeroGroupCount;

	private int lineBreakCount;

	private int length;

	private int outputIndex;
}
