/*
 * Decodes adaptive binary arithmetic-coded data and assembles an object stream with an offset
 * index. InitRangeCoder must run first to prime the decoder register. DecodeBit then turns each
 * coded decision into a bit and updates a state stored in a Callback2 model entry. DecodeBitTree
 * and DecodeLength build integers from those bits through the shared context field. RecordWriter
 * buffers each written object with its byte offset and, in Apply, puts a text index of keys and
 * offsets before the object bytes.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

internal sealed class LzmaDecoder
{
	private BitReader6 reader;

	private Callback2 isMatch;

	private Callback2 isRep;

	private Callback2 isRepG0;

	private Callback2 isRepG1;

	private Callback2 isRepG2;

	private Callback2 isRep0Long;

	private Callback2 posSlot;

	private Callback2 posDecoder;

	private Callback2 align;

	private Callback2 lenCoder;

	private Callback2 repLenCoder;

	private Callback2 literal;

	private Callback2 distCoder;

	private Callback2 matchLen;

	private Callback2 shortRep;

	private Callback2 lenTree;

	private ArrayAllocator allocator;

	private int[] lowBits;

	internal int[] midBits;

	private long currentByte;

	private long nextByte;

	private long code;

	private long range;

	/// <summary>
	/// Path node used as the model index; reset to 1 at the start of each integer decode.
	/// </summary>
	private long context;

	/// <summary>
	/// Bits of the last fetched byte not yet shifted into code; a new byte is fetched only at zero.
	/// </summary>
	private int bitsLeft;

	/// <summary>
	/// Indexed by a model entry's state; gives the size subtracted from range for each decision.
	/// </summary>
	private int[] probabilities;

	private int[] nextMps;

	private int[] nextLps;

	private int[] switchFlags;

	internal Callback2 IsMatchModel()
	{
		return this.isMatch;
	}

	internal Callback2 IsRepModel()
	{
		return this.isRep;
	}

	internal Callback2 IsRepG0Model()
	{
		return this.isRepG0;
	}

	internal Callback2 IsRepG1Model()
	{
		return this.isRepG1;
	}

	internal Callback2 IsRepG2Model()
	{
		return this.isRepG2;
	}

	internal Callback2 IsRep0LongModel()
	{
		return this.isRep0Long;
	}

	internal Callback2 PosSlotModel()
	{
		return this.posSlot;
	}

	internal Callback2 PosDecoderModel()
	{
		return this.posDecoder;
	}

	internal Callback2 AlignModel()
	{
		return this.align;
	}

	internal Callback2 LenCoderModel()
	{
		return this.lenCoder;
	}

	internal Callback2 RepLenCoderModel()
	{
		return this.repLenCoder;
	}

	internal Callback2 LiteralModel()
	{
		return this.literal;
	}

	internal Callback2 DistCoderModel()
	{
		return this.distCoder;
	}

	internal Callback2 MatchLenModel()
	{
		return this.matchLen;
	}

	internal Callback2 ShortRepModel()
	{
		return this.shortRep;
	}

	internal Callback2 LenTreeModel()
	{
		return this.lenTree;
	}

	/// <summary>
	/// Resets every model except isMatch and isRep, which the two Update methods manage. Since +
	/// binds tighter than &lt;&lt;, lenTree needs size 1 &lt;&lt; (bits + 1): bits 3 needs 16, and
	/// any other size is replaced.
	/// </summary>
	internal void ResetLenCoder(int bits)
	{
		this.isRepG0.aqly();
		this.isRepG1.aqly();
		this.isRepG2.aqly();
		this.isRep0Long.aqly();
		this.posSlot.aqly();
		this.posDecoder.aqly();
		this.align.aqly();
		this.lenCoder.aqly();
		this.repLenCoder.aqly();
		this.literal.aqly();
		this.distCoder.aqly();
		this.matchLen.aqly();
		this.shortRep.aqly();
		if (this.lenTree.aqlx() == 1 << bits + 1)
		{
			this.lenTree.aqly();
		}
		else
		{
			this.lenTree = new Callback2(1 << bits + 1);
		}
	}

	internal void UpdateDistCoder(int index, Callback2 source)
	{
		int size = this.lowBits[index];
		if (source != null && source.aqlx() == size)
		{
			if (this.isMatch.aqlx() == size)
			{
				this.isMatch.aqlx(source);
			}
			else
			{
				this.isMatch = source.aqlz();
			}
		}
		else if (this.isMatch.aqlx() == size)
		{
			this.isMatch.aqly();
		}
		else
		{
			this.isMatch = new Callback2(1 << size);
		}
	}

	/// <summary>
	/// Selects isRep the same way UpdateDistCoder selects isMatch, sized from midBits[index].
	/// </summary>
	internal void UpdateAlignCoder(int index, Callback2 source)
	{
		int size = this.midBits[index];
		if (source != null && source.aqlx() == size)
		{
			if (this.isRep.aqlx() == size)
			{
				this.isRep.aqlx(source);
			}
			else
			{
				this.isRep = source.aqlz();
			}
		}
		else if (this.isRep.aqlx() == size)
		{
			this.isRep.aqly();
		}
		else
		{
			this.isRep = new Callback2(1 << size);
		}
	}

	/// <summary>
	/// Loads two lookahead bytes and puts the first byte's complement into code. It then fetches
	/// once more and shifts by 7, taking those 7 bits off bitsLeft.
	/// </summary>
	internal void InitRangeCoder()
	{
		this.currentByte = this.reader.ReadByte();
		this.nextByte = this.reader.ReadByte();
		this.code = this.allocator.agdd(this.currentByte ^ 0xFF, 16, 0);
		this.ReadNextByte();
		this.code = this.allocator.agdd(this.code, 7, 0);
		this.bitsLeft -= 7;
		// Range starts with its top bit set, the normalised state that DecodeBit tests with
		// 0x80000000.
		this.range = 2147483648L;
	}

	/// <summary>
	/// A sign bit, then a prefix of up to five 1s, picks a width and an offset so the ranges join:
	/// 2 bits cover 0–3, 4 bits plus 4 cover 4–19, 6 plus 20 cover 20–83, 8 plus 84 cover 84–339,
	/// 12 plus 340 cover 340–4435, 32 plus 4436 the rest.
	/// </summary>
	internal ProbeResult DecodeLength(Callback2 model)
	{
		this.context = 1L;
		int sign = this.DecodeContextBit(model);
		long value;
		if (this.DecodeContextBit(model) != 0)
		{
			if (this.DecodeContextBit(model) != 0)
			{
				if (this.DecodeContextBit(model) != 0)
				{
					if (this.DecodeContextBit(model) != 0)
					{
						if (this.DecodeContextBit(model) != 0)
						{
							value = 0L;
							for (int i = 0; i < 32; i++)
							{
								value = (this.allocator.agdd(value, 1, 0) | (long)this.DecodeContextBit(model));
							}
							value += 4436L;
						}
						else
						{
							value = 0L;
							for (int i = 0; i < 12; i++)
							{
								value = (this.allocator.agdd(value, 1, 0) | (long)this.DecodeContextBit(model));
							}
							value += 340L;
						}
					}
					else
					{
						value = 0L;
						for (int i = 0; i < 8; i++)
						{
							value = (this.allocator.agdd(value, 1, 0) | (long)this.DecodeContextBit(model));
						}
						value += 84L;
					}
				}
				else
				{
					value = 0L;
					for (int i = 0; i < 6; i++)
					{
						value = (this.allocator.agdd(value, 1, 0) | (long)this.DecodeContextBit(model));
					}
					value += 20L;
				}
			}
			else
			{
				value = this.DecodeContextBit(model);
				value = (this.allocator.agdd(value, 1, 0) | (long)this.DecodeContextBit(model));
				value = (this.allocator.agdd(value, 1, 0) | (long)this.DecodeContextBit(model));
				value = (this.allocator.agdd(value, 1, 0) | (long)this.DecodeContextBit(model));
				value += 4L;
			}
		}
		else
		{
			value = this.DecodeContextBit(model);
			value = (this.allocator.agdd(value, 1, 0) | (long)this.DecodeContextBit(model));
		}
		// Sign 1 with value 0 is the only result with a false flag; otherwise a set sign negates
		// the value, so sign 1 and value 5 give -5.
		if (sign != 0)
		{
			if (value == 0L)
			{
				return new ProbeResult((int)value, false);
			}
			return new ProbeResult((int)(0L - value), true);
		}
		return new ProbeResult((int)value, true);
	}

	/// <summary>
	/// Reads bitCount bits, most significant first, under the path so far. The leading 1 is
	/// subtracted at the end: bits 1,0,1 take context 1→3→6→13, returning 13 − 8 = 5.
	/// </summary>
	internal long DecodeBitTree(long bitCount, Callback2 model)
	{
		this.context = 1L;
		for (long i = 0L; i < bitCount; i++)
		{
			int bit = this.DecodeBit(this.context, model);
			this.context = (this.allocator.agdd(this.context, 1, 0) | bit);
		}
		return this.context - (1 << (int)bitCount);
	}

	internal int DecodeBit(long index, Callback2 model)
	{
		// A model entry packs the state above bit 0 and the more probable bit in bit 0.
		int state = this.allocator.agdd(model.aqlx((int)index), 1, 1);
		int mps = model.aqlx((int)index) & 1;
		int probability = this.probabilities[state];
		this.range -= probability;
		int result;
		if (this.code < this.range)
		{
			// While range keeps its top bit, the more probable bit is returned with no state
			// change or renormalisation.
			if ((this.range & 0x80000000u) != 0L)
			{
				result = mps;
			}
			else
			{
				// When the kept part is smaller than probability the symbols swap, so this branch
				// yields the less probable bit.
				if (this.range < probability)
				{
					result = 1 - mps;
					// On a less probable outcome the state moves to nextLps, and switchFlags
					// decides whether the stored bit flips.
					if (this.switchFlags[state] != 0)
					{
						model.aqlx((int)index, this.nextLps[state] << 1 | (1 - mps));
					}
					else
					{
						model.aqlx((int)index, this.nextLps[state] << 1 | mps);
					}
				}
				else
				{
					result = mps;
					model.aqlx((int)index, this.nextMps[state] << 1 | mps);
				}
				// Shifts range and code together until range's top bit is set again, fetching a
				// byte whenever bitsLeft reaches zero.
				do
				{
					if (this.bitsLeft == 0)
					{
						this.ReadNextByte();
					}
					this.range = this.allocator.agdd(this.range, 1, 0);
					this.code = this.allocator.agdd(this.code, 1, 0);
					this.bitsLeft--;
				}
				while ((this.range & 0x80000000u) == 0L);
			}
		}
		else
		{
			// Code at or above the reduced range falls in the probability-sized part, which
			// becomes the new range.
			this.code -= this.range;
			if (this.range < probability)
			{
				result = mps;
				model.aqlx((int)index, this.nextMps[state] << 1 | mps);
			}
			else
			{
				result = 1 - mps;
				if (this.switchFlags[state] != 0)
				{
					model.aqlx((int)index, this.nextLps[state] << 1 | (1 - mps));
				}
				else
				{
					model.aqlx((int)index, this.nextLps[state] << 1 | mps);
				}
			}
			this.range = probability;
			do
			{
				if (this.bitsLeft == 0)
				{
					this.ReadNextByte();
				}
				this.range = this.allocator.agdd(this.range, 1, 0);
				this.code = this.allocator.agdd(this.code, 1, 0);
				this.bitsLeft--;
			}
			while ((this.range & 0x80000000u) == 0L);
		}
		return result;
	}

	private void ReadNextByte()
	{
		// After a 0xFF byte, a following byte above 143 is not consumed and code is unchanged;
		// bitsLeft is refilled to 8. Any other byte is taken shifted by 9, giving only 7 new bits.
		if (this.currentByte == 255)
		{
			if (this.nextByte > 143)
			{
				this.bitsLeft = 8;
				return;
			}
			this.currentByte = this.nextByte;
			this.nextByte = this.reader.ReadByte();
			this.code = this.code + 65024L - this.allocator.agdd(this.currentByte, 9, 0);
			this.bitsLeft = 7;
		}
		else
		{
			this.currentByte = this.nextByte;
			this.nextByte = this.reader.ReadByte();
			// 65280 is 0xFF shifted by 8, so this adds the byte's complement, matching the
			// complemented first byte in InitRangeCoder.
			this.code = this.code + 65280L - this.allocator.agdd(this.currentByte, 8, 0);
			this.bitsLeft = 8;
		}
	}

	/// <summary>
	/// Once context reaches 256 it keeps nine bits with bit 8 set: context 300 and bit 1 give 601
	/// &amp; 0x1FF | 0x100 = 345, so the index stays within 256–511.
	/// </summary>
	private int DecodeContextBit(Callback2 model)
	{
		int bit = this.DecodeBit(this.context, model);
		if (this.context < 256)
		{
			this.context = (this.allocator.agdd(this.context, 1, 0) | bit);
		}
		else
		{
			this.context = ((this.allocator.agdd(this.context, 1, 0) | bit) & 0x1FF | 0x100);
		}
		return bit;
	}
}
public sealed class RecordWriter : PdfStream2
{
	private KeyedStore entries;

	private MemoryStream buffer;

	private StreamWriter writer;

	private IValueAccessor output;

	private Document3 document;

	internal RecordWriter(Document3 document)
	{
		if (document == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75618441));
		}
		this.document = document;
		this.buffer = new MemoryStream(1000);
		this.output = new BufferedWriter2(this.buffer);
		this.output.SetPayload(this.document);
		this.entries = new KeyedStore(16);
	}

	internal int EntryCount()
	{
		return this.entries.Count;
	}

	public void AddEntry(PdfObject2 obj, IKey key)
	{
		// The offset is taken before writing, so it marks where obj's bytes start in buffer.
		long position = this.output.GetPosition();
		this.entries[position] = key.ith;
		EncryptionSettings settings = this.document.apnu();
		bool encryptMetadata = settings.GetEncryptMetadata();
		// Encrypt-metadata is off only while obj writes, then restored; writes holding the same
		// lock object never overlap.
		settings.SetEncryptMetadata(false);
		lock (PdfDocument2.GetThreadCache())
		{
			obj.Apply(this.output);
		}
		settings.SetEncryptMetadata(encryptMetadata);
		this.output.SetLabel(StringResolver.Decode(-75751888));
	}

	public int GetEntryIndex(long position)
	{
		return this.entries.__n760767c42e988296a56ef1d4(position);
	}

	public override void Apply(IValueAccessor target)
	{
		// The capacity leaves 100 bytes beyond the object bytes for the index text.
		using (MemoryStream stream = new MemoryStream((int)this.buffer.Length + 100))
		{
			StreamWriter streamWriter = new StreamWriter((Stream)stream);
			this.writer = streamWriter;
			using (streamWriter)
			{
				this.WriteIndex();
				// StreamWriter holds text in its buffer, so without this flush Position would miss
				// index bytes.
				this.writer.Flush();
				((PropertyBag3)this)[StringResolver.Decode(-75618437)] = new NumericValue(this.writer.BaseStream.Position);
				// WriteBuffer writes to BaseStream directly, so it must follow the flush or the
				// index text would come after the object bytes.
				this.WriteBuffer();
				this.writer.Flush();
				this.SetBytes(stream.ToArray());
			}
		}
		((PropertyBag3)this)[StringResolver.Decode(-75685673)] = new NumericValue(this.entries.Count);
		((PropertyBag3)this)[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75618558));
		base.Apply(target);
	}

	/// <summary>
	/// Output is dropped, so AddEntry cannot be used on this instance afterwards.
	/// </summary>
	internal void Reset()
	{
		this.entries.Clear();
		if (this.buffer != null)
		{
			this.buffer.Close();
		}
		if (this.writer != null)
		{
			this.writer.Close();
		}
		if (this.output != null)
		{
			this.output = null;
		}
		this.ClearContent();
	}

	private void WriteBuffer()
	{
		byte[] array = this.buffer.ToArray();
		this.writer.BaseStream.Write(array, 0, array.Length);
	}

	private void WriteIndex()
	{
		// Writes one entry per key in enumeration order: key, a separator, then the offset within
		// the object bytes.
		foreach (long position in this.entries.Keys)
		{
			this.writer.Write(this.entries[position]);
			this.writer.Write(StringResolver.Decode(-75665965));
			this.writer.Write(position);
			this.writer.Write(StringResolver.Decode(-75751888));
		}
	}

	private sealed class PendingEntry
	{
		internal PdfObject2 Value;

		internal int Index;

		internal PendingEntry(PdfObject2 value)
		{
			this.Value = value;
			this.Index = 0;
		}
	}
}
/// <summary>
/// Follows the field order of the Win32 LOGFONTW structure, so fields must not be reordered. The
/// flags marshal as one byte each and FaceName as an inline 32-character buffer.
/// </summary>
[StructLayout(LayoutKind.Sequential, CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
internal sealed class LogFont
{
	public int Height;

	public int Width;

	public int Escapement;

	public int Orientation;

	public eue Weight = eue.FW_NORMAL;

	[MarshalAs(UnmanagedType.U1)]
	public bool Italic;

	[MarshalAs(UnmanagedType.U1)]
	public bool Underline;

	[MarshalAs(UnmanagedType.U1)]
	public bool StrikeOut;

	public byte CharSet;

	public byte OutPrecision;

	public byte ClipPrecision;

	public byte Quality;

	public byte PitchAndFamily;

	[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
	public string FaceName;
}
