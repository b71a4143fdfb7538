/// <summary>
/// Computes a SHA-1 digest as a BlockHasher. ProcessBlock gathers big-endian words into the first
/// 16 slots and compresses each full block of 16. ProcessLength stores the 64-bit length in the
/// last two slots. WriteFrom finishes, writes the 20-byte digest and resets. The copy constructor
/// duplicates the chaining values, the pending words and the word count, so finishing the copy
/// leaves this instance's words and chaining values unchanged.
/// </summary>
sealed class Sha1Hasher : BlockHasher
{

		/// <summary>
		/// Slots 0 to 15 hold the current block, and ProcessBuffer expands them into slots 16 to 79
		/// before compressing.
		/// </summary>
		uint[] words = new uint[80];

		uint h0;

		uint h1;

		uint h2;

		uint h3;

		uint h4;

		int wordOffset;

		internal Sha1Hasher()
		{
				this.Flush();
		}

		internal Sha1Hasher(Sha1Hasher value) : base(value)
		{
				this.h0 = value.h0;
				this.h1 = value.h1;
				this.h2 = value.h2;
				this.h3 = value.h3;
				this.h4 = value.h4;
				System.Array.Copy(value.words, 0, this.words, 0, value.words.Length);
				this.wordOffset = value.wordOffset;
		}

		public override string ReadString()
		{
				var result = StringResolver.Decode(-75934122);
				return result;
		}

		public override int ReadInt32()
		{
				var result = 20;
				return result;
		}

		internal override void ProcessBlock(byte[] input, int offset)
		{

				// Each call takes four bytes at offset, most significant first. The sixteenth word
				// completes a 64-byte block and compresses it right away, so wordOffset never
				// stays at 16.
				this.words[this.wordOffset] = ByteUtilities.ReadUInt32BigEndian(input, offset);
				var next = this.wordOffset + 1;
				this.wordOffset = next;

				if (next == 16)
				{

						this.ProcessBuffer();
				}
		}

		internal override void ProcessLength(long value)
		{

				// The length needs slots 14 and 15. If 15 words are already stored, that block is
				// compressed first, which leaves slots 0 to 13 zero for a final block.
				if (14 < this.wordOffset)
				{
						this.ProcessBuffer();
				}

				// The high 32 bits go to slot 14 and the low 32 bits to slot 15, so a value of 448
				// leaves 0 and 448.
				this.words[14] = (uint)(value >> 32);
				this.words[15] = (uint)value;
		}

		public override int WriteFrom(
									byte[] output, int offset)
		{

				// The chaining values are written only after PadAndFinish, and Flush then resets
				// the instance, so one hasher can digest one message after another.
				this.PadAndFinish();
				ByteUtilities.WriteUInt32BigEndian(this.h0, output, offset);
				ByteUtilities.WriteUInt32BigEndian(this.h1, output, offset + 4);
				ByteUtilities.WriteUInt32BigEndian(this.h2, output, offset + 8);
				ByteUtilities.WriteUInt32BigEndian(this.h3, output, offset + 12);
				ByteUtilities.WriteUInt32BigEndian(this.h4, output, offset + 16);
				this.Flush();

				var result = 20;
				return result;
		}

		public override void Flush()
		{

				// Resets the base state first, then loads the five standard SHA-1 initial values
				// and clears all 80 words.
				base.Flush();

				this.h0 = 0x67452301u;
				this.h1 = 0xefcdab89u;
				this.h2 = 0x98badcfeu;
				this.h3 = 0x10325476u;
				this.h4 = 0xc3d2e1f0u;

				this.wordOffset = 0;

				System.Array.Clear(this.words, 0, this.words.Length);
		}

		internal override void ProcessBuffer()
		{

				uint a, b, c, d, e;

				// Each schedule word is the XOR of the words 3, 8, 14 and 16 places back, rotated
				// left by one bit, so words 16 to 79 depend only on the 16 block words.
				for (int i = 16; i < 80; i++)
				{

						var t = this.words[i - 3]
									^ this.words[i - 8]
									^ this.words[i - 14]
									^ this.words[i - 16];
						this.words[i] = (t << 1) | (t >> 31);
				}

				a = this.h0;
				b = this.h1;
				c = this.h2;
				d = this.h3;
				e = this.h4;

				int index = 0;

				// Each pass does five steps, so four passes give a stage's 20 steps. The roles of
				// a to e shift each step and return to the start after five, so no values need
				// swapping; the next three stages use parity, majority and parity in turn.
				for (int round = 0; round < 4; round++)
				{

						e += ((a << 5) | (a >> 27))
										+ this.Choose(b, c, d)
										+ this.words[index++]
										+ 0x5a827999u;
						b = (b << 30) | (b >> 2);
						d += ((e << 5) | (e >> 27))
										+ this.Choose(a, b, c)
										+ this.words[index++]
										+ 0x5a827999u;
						a = (a << 30) | (a >> 2);
						c += ((d << 5) | (d >> 27))
										+ this.Choose(e, a, b)
										+ this.words[index++]
										+ 0x5a827999u;
						e = (e << 30) | (e >> 2);
						b += ((c << 5) | (c >> 27))
										+ this.Choose(d, e, a)
										+ this.words[index++]
										+ 0x5a827999u;
						d = (d << 30) | (d >> 2);
						a += ((b << 5) | (b >> 27))
										+ this.Choose(c, d, e)
										+ this.words[index++]
										+ 0x5a827999u;
						c = (c << 30) | (c >> 2);
				}

				for (int round = 0; round < 4; round++)
				{

						e += ((a << 5) | (a >> 27))
										+ this.Parity(b, c, d)
										+ this.words[index++]
										+ 0x6ed9eba1u;
						b = (b << 30) | (b >> 2);
						d += ((e << 5) | (e >> 27))
										+ this.Parity(a, b, c)
										+ this.words[index++]
										+ 0x6ed9eba1u;
						a = (a << 30) | (a >> 2);
						c += ((d << 5) | (d >> 27))
										+ this.Parity(e, a, b)
										+ this.words[index++]
										+ 0x6ed9eba1u;
						e = (e << 30) | (e >> 2);
						b += ((c << 5) | (c >> 27))
										+ this.Parity(d, e, a)
										+ this.words[index++]
										+ 0x6ed9eba1u;
						d = (d << 30) | (d >> 2);
						a += ((b << 5) | (b >> 27))
										+ this.Parity(c, d, e)
										+ this.words[index++]
										+ 0x6ed9eba1u;
						c = (c << 30) | (c >> 2);
				}

				for (int round = 0; round < 4; round++)
				{

						e += ((a << 5) | (a >> 27))
										+ this.Majority(b, c, d)
										+ this.words[index++]
										+ 0x8f1bbcdcu;
						b = (b << 30) | (b >> 2);
						d += ((e << 5) | (e >> 27))
										+ this.Majority(a, b, c)
										+ this.words[index++]
										+ 0x8f1bbcdcu;
						a = (a << 30) | (a >> 2);
						c += ((d << 5) | (d >> 27))
										+ this.Majority(e, a, b)
										+ this.words[index++]
										+ 0x8f1bbcdcu;
						e = (e << 30) | (e >> 2);
						b += ((c << 5) | (c >> 27))
										+ this.Majority(d, e, a)
										+ this.words[index++]
										+ 0x8f1bbcdcu;
						d = (d << 30) | (d >> 2);
						a += ((b << 5) | (b >> 27))
										+ this.Majority(c, d, e)
										+ this.words[index++]
										+ 0x8f1bbcdcu;
						c = (c << 30) | (c >> 2);
				}

				for (int round = 0; round < 4; round++)
				{

						e += ((a << 5) | (a >> 27))
										+ this.Parity(b, c, d)
										+ this.words[index++]
										+ 0xca62c1d6u;
						b = (b << 30) | (b >> 2);
						d += ((e << 5) | (e >> 27))
										+ this.Parity(a, b, c)
										+ this.words[index++]
										+ 0xca62c1d6u;
						a = (a << 30) | (a >> 2);
						c += ((d << 5) | (d >> 27))
										+ this.Parity(e, a, b)
										+ this.words[index++]
										+ 0xca62c1d6u;
						e = (e << 30) | (e >> 2);
						b += ((c << 5) | (c >> 27))
										+ this.Parity(d, e, a)
										+ this.words[index++]
										+ 0xca62c1d6u;
						d = (d << 30) | (d >> 2);
						a += ((b << 5) | (b >> 27))
										+ this.Parity(c, d, e)
										+ this.words[index++]
										+ 0xca62c1d6u;
						c = (c << 30) | (c >> 2);
				}

				// The working values are added into the chaining values modulo 2^32. Then the word
				// count and slots 0 to 15 are cleared for the next block; slots 16 to 79 are
				// rebuilt on the next call.
				this.h0 += a;
				this.h1 += b;
				this.h2 += c;
				this.h3 += d;
				this.h4 += e;
				this.wordOffset = 0;

				System.Array.Clear(this.words, 0, 16);
		}

		private uint Choose(uint x, uint y, uint z)
		{
				return (x & y) | (~x & z);
		}

		private uint Parity(uint x, uint y, uint z)
		{
				return (x ^ y) ^ z;
		}

		private uint Majority(uint x, uint y, uint z)
		{
				return (x & y) | (x & z) | (y & z);
		}
}
