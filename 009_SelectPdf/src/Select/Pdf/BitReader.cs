/*
 * Reads unsigned values of a fixed bit width from a byte array, most significant bits first. It
 * returns -1 once the bytes run out.
 */
namespace Select.Pdf
{
	internal sealed class BitReader
	{
		public BitReader(byte[] buf, int pat)
		{
			this.buffer = buf;
			this.bitsPerValue = pat;
			this.mask = (1 << this.bitsPerValue) - 1;
		}

		/// <summary>
		/// returns the next value from the buffer, or -1 if none left.
		/// 
		/// </summary>
		internal int ReadBits()
		{
			if (this.position >= this.buffer.Length)
			{
				return -1;
			}
			int bits = this.bitsPerValue;
			if (bits == 8)
			{
				return (int)this.buffer[this.position++];
			}
			if (bits != 16)
			{
				// Shifts the current byte right so the wanted bits sit lowest, then masks them.
				// With width 4 and byte 178, the first read gives 178 >> 4 = 11 and the second
				// gives 178 & 15 = 2; the offset then reaches 8, so the next read starts on the
				// next byte.
				int result = (int)(this.buffer[this.position] >> 8 - this.bitOffset - this.bitsPerValue & this.mask);
				this.bitOffset += this.bitsPerValue;
				if (this.bitOffset == 8)
				{
					this.position++;
					this.bitOffset = 0;
				}
				return result;
			}
			if (this.position + 1 >= this.buffer.Length)
			{
				return -1;
			}
			int high = (int)this.buffer[this.position++] << 8;
			return high | (int)this.buffer[this.position++];
		}

		/// <summary>
		/// Skips to the next byte, if we are in the middle of working on one.
		/// 
		/// </summary>
		/// <returns>false if we are at EOF, true otherwise.</returns>
		public bool TryAlignToByte()
		{
			if (this.position >= this.buffer.Length)
			{
				return false;
			}
			if (this.bitOffset != 0)
			{
				this.position++;
				this.bitOffset = 0;
			}
			return true;
		}

		private byte[] buffer;

		private int bitsPerValue;

		private int mask;

		private int position;

		private int bitOffset;
	}
}
