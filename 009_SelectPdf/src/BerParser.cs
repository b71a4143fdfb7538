/*
 * Decodes a stream of BER/DER elements one at a time. ReadNextElement reads the tag byte, the tag
 * number and the length. It hands definite-length content to BuildObject through a LimitedStream
 * bounded to that length, and sends indefinite-length constructed content to stream-based readers.
 * CreateElement turns primitive content into a typed value keyed on the universal tag number,
 * while constructed content is parsed by a nested BerParser over the bounded stream. The limit
 * caps any long-form length, and tmpBuffers lets small reads share one array per length.
 */
using System;
using System.IO;

internal sealed class BerParser
{
	/// <summary>
	/// Upper bound for a long-form length; ReadLength rejects any encoded length equal to or above
	/// it.
	/// </summary>
	private int limit;

	/// <summary>
	/// One reusable array per content length from 0 to 15, created on first use by ReadCachedBytes.
	/// </summary>
	private byte[][] tmpBuffers;

	private Stream stream;

	/// <summary>
	/// Takes the limit from the bytes left in the input, or int.MaxValue when RemainingLength
	/// cannot tell.
	/// </summary>
	internal BerParser(Stream input)
	: this(input, RemainingLength(input))
	{
		this.stream = input;
	}

	public BerParser(Stream stream, int limit)
	{
		this.stream = stream;
		this.limit = limit;
		this.tmpBuffers = new byte[16][];
	}

	private EncodedValue BuildObject(int tagByte, int tagNumber, int length)
	{
		// Bit 0x20 of the tag byte marks constructed encoding, and bit 0x80 marks a non-universal
		// class, which is handled before any tag number is checked; for example 0x30 is
		// constructed, universal, tag 16.
		bool isConst = (tagByte & 32) != 0;
		LimitedStream limited = new LimitedStream(this.stream, length);
		if ((tagByte & 128) != 0)
		{
			return (new DefiniteLengthStream(limited)).hsy(isConst, tagNumber);
		}
		if (isConst)
		{
			switch (tagNumber)
			{
				case 4:
				{
					return new ChunkedBytes(ReadVector(limited));
				}
				case 16:
				{
					return ReadSetOf(limited);
				}
				case 17:
				{
					return ReadOctetString(limited);
				}
			}
		}
		// Primitive content, and constructed forms with other tag numbers, fall through to the
		// tag-number switch.
		return CreateElement(tagNumber, limited, this.tmpBuffers);
	}

	/// <summary>
	/// Collects elements until ReadNextElement returns null at end of stream, so an empty stream
	/// gives an empty list.
	/// </summary>
	internal ElementList4 ReadAllElements()
	{
		EncodedValue element = null;
		ElementList4 list = new ElementList4(Array.Empty<DerEncodableBase>());
		var first = this.ReadNextElement();
		element = first;
		if (first != null)
		{
			do
			{
				list.AddRange(new DerEncodableBase[] { element });
			}
			while ((element = this.ReadNextElement()) != null);
		}
		return list;
	}

	/// <summary>
	/// Parses the bounded content as a list of elements with a nested parser.
	/// </summary>
	internal ElementList4 ReadVector(LimitedStream input)
	{
		return (new BerParser(input)).ReadAllElements();
	}

	internal ElementCollection2 ReadSetOf(LimitedStream input)
	{
		return ElementCollection2.Create(this.ReadVector(input));
	}

	internal ItemCollection2 ReadOctetString(LimitedStream input)
	{
		return ItemCollection2.Create(this.ReadVector(input), false);
	}

	internal EncodedValue ReadNextElement()
	{
		EncodedValue result;
		// ReadByte returns -1 at end of stream, which ends reading with null; a zero tag byte is
		// rejected below.
		int tagByte = this.stream.ReadByte();
		if (tagByte > 0)
		{
			int tagNumber = BerParser.ReadTagNumber(this.stream, tagByte);
			DefiniteLengthStream inner;
			bool isConstructed = (tagByte & 32) != 0;
			// A negative length means the indefinite form (0x80), which is allowed only for
			// constructed elements.
			int length = BerParser.ReadLength(this.stream, this.limit);
			if (length >= 0)
			{
				try
				{
					return this.BuildObject(tagByte, tagNumber, length);
				}
				catch (ArgumentException argumentException)
				{
					// An ArgumentException raised while building the value is rethrown as a plain
					// Exception with the same message.
					throw new Exception(argumentException.Message);
				}
			}
			else if (!isConstructed)
			{
				throw new IOException(StringResolver.Decode(-75587067));
			}
			else
			{
				// Indefinite content has no known end, so it is read through stream readers
				// bounded only by the parser limit.
				inner = new DefiniteLengthStream(new PrefixedStream(this.stream, this.limit), this.limit);
				if ((tagByte & 128) != 0)
				{
					return (new DeferredResolver(true, tagNumber, inner)).GetMetadata();
				}
				switch (tagNumber)
				{
					case 4:
					{
						return (new StreamLoader(inner)).GetMetadata();
					}
					case 16:
					{
						return (new ViewAdapter(inner)).GetMetadata();
					}
					default:
					{
						throw new IOException(StringResolver.Decode(-75587013));
					}
				}
			}
		}
		else if (tagByte != 0)
		{
			result = null;
		}
		else
		{
			throw new IOException(StringResolver.Decode(-75586972));
		}
		return result;
	}

	/// <summary>
	/// For a MemoryStream of length 100 at position 40, this gives 60.
	/// </summary>
	internal static int RemainingLength(Stream input)
	{
		if (input is StreamWrapper)
		{
			return ((StreamWrapper)input).GetBufferSize();
		}
		if (input is MemoryStream)
		{
			MemoryStream memoryStream = (MemoryStream)input;
			return (int)(memoryStream.Length - memoryStream.Position);
		}
		return 2147483647;
	}

	/// <summary>
	/// The low five bits give the tag number, and 31 means it continues in the following bytes,
	/// seven bits each, with the high bit set on all but the last. For 0x1F 0x81 0x01 the loop ORs
	/// 1 and shifts to 128, then the last byte gives 129.
	/// </summary>
	internal static int ReadTagNumber(Stream input, int tagByte)
	{
		int tagNumber;
		tagNumber = tagByte & 31;
		if (tagNumber == 31)
		{
			tagNumber = 0;
			int next = input.ReadByte();
			// A first continuation byte with no value bits is rejected.
			if ((next & 127) == 0)
			{
				throw new IOException(StringResolver.Decode(-75586596));
			}
			while (next >= 0 && (next & 128) != 0)
			{
				tagNumber = tagNumber | next & 127;
				tagNumber = tagNumber << 7;
				next = input.ReadByte();
			}
			if (next < 0)
			{
				throw new EndOfStreamException(StringResolver.Decode(-75586573));
			}
			tagNumber = tagNumber | next & 127;
		}
		return tagNumber;
	}

	/// <summary>
	/// In the short form, a first byte up to 127 is the length itself and skips the limit check.
	/// 0x80 returns -1 for the indefinite form. Otherwise the low seven bits count up to four
	/// big-endian length bytes, so 0x82 0x01 0x00 gives 256.
	/// </summary>
	internal static int ReadLength(Stream input, int limit)
	{
		int length = input.ReadByte();
		if (length < 0)
		{
			throw new EndOfStreamException(StringResolver.Decode(-75586573));
		}
		if (length == 128)
		{
			return -1;
		}
		else if (length > 127)
		{
			int size = length & 127;
			if (size > 4)
			{
				throw new IOException(StringResolver.Decode(-75586658) + size.ToString());
			}
			length = 0;
			for (int i = 0; i < size; i++)
			{
				int next = input.ReadByte();
				if (next < 0)
				{
					throw new EndOfStreamException(StringResolver.Decode(-75586573));
				}
				length = (int)((length << 8) + next);
			}
			// A four-byte length with the top bit set overflows int and turns negative.
			if (length < 0)
			{
				throw new IOException(StringResolver.Decode(-75586631));
			}
			else if (length >= limit)
			{
				throw new IOException(StringResolver.Decode(-75586719));
			}
		}
		return length;
	}

	/// <summary>
	/// Content shorter than the buffer table goes into the shared array for that length, so every
	/// read of that size returns the same instance and the next read overwrites it. Longer content
	/// gets a fresh array from ReadRemaining.
	/// </summary>
	internal static byte[] ReadCachedBytes(LimitedStream input, byte[][] buffers)
	{
		byte[] result;
		int remaining = input.GetRemaining();
		if (remaining >= (int)buffers.Length)
		{
			result = input.ReadRemaining();
		}
		else
		{
			byte[] buffer = buffers[remaining];
			if (buffer == null)
			{
				buffer = new byte[remaining];
				buffers[remaining] = buffer;
			}
			input.ReadExact(buffer);
			result = buffer;
		}
		return result;
	}

	/// <summary>
	/// Tag 5 consumes its content and returns BinaryChunk.reg, and any unlisted tag has its content
	/// skipped and yields null.
	/// </summary>
	internal static EncodedValue CreateElement(int tagNumber, LimitedStream input, byte[][] buffers)
	{
		switch (tagNumber)
		{
			case 1:
			{
				return new PdfBoolean(BerParser.ReadCachedBytes(input, buffers));
			}
			case 2:
			{
				return new BinaryValue(input.ReadRemaining());
			}
			case 3:
			{
				return BitString.syp(input.ReadRemaining());
			}
			case 4:
			{
				return new PayloadWriter(input.ReadRemaining());
			}
			case 5:
			{
				input.ReadRemaining();
				return BinaryChunk.reg;
			}
			case 6:
			{
				return ObjectIdentifier.FromBytesCached(BerParser.ReadCachedBytes(input, buffers));
			}
			case 10:
			{
				return new ByteArrayValue(BerParser.ReadCachedBytes(input, buffers));
			}
			case 12:
			{
				return new TextValue2(input.ReadRemaining());
			}
			case 19:
			{
				return new AsciiText(input.ReadRemaining());
			}
			case 20:
			{
				return new EncodedStringValue(input.ReadRemaining());
			}
			case 22:
			{
				return new AsciiName(input.ReadRemaining());
			}
			case 23:
			{
				return new PdfDate(input.ReadRemaining());
			}
			case 24:
			{
				return new GeneralizedTime(input.ReadRemaining());
			}
			case 30:
			{
				return new EncodedText(input.ReadRemaining());
			}
			default:
			{
				input.ReadRemaining();
				return null;
			}
		}
	}
}
