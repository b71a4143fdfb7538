/// <summary>
/// Describes one word transform as a prefix, a kind and a suffix, and applies it by copying bytes
/// into a caller's buffer. Table is a fixed array of 121 such transforms, and the constructor turns
/// their strings into bytes once through ToBytes. Encode writes the prefix, then the word after
/// dropping the leading and trailing byte counts that PatternKind gives for the kind. For kinds 10
/// and 11 it then changes the case of the copied word. Last it writes the suffix and returns the
/// number of bytes written.
/// </summary>
internal sealed class EncodingPattern
{
	/// <summary>
	/// Each transform's index is its position in this array, so inserting or reordering an entry
	/// shifts every later index.
	/// </summary>
	internal static readonly EncodingPattern[] Table = new EncodingPattern[]
	{
		new EncodingPattern(string.Empty, 0, string.Empty),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703176974)),
		new EncodingPattern(StringTable.Get(-1703176974), 0, StringTable.Get(-1703176974)),
		new EncodingPattern(string.Empty, 12, string.Empty),
		new EncodingPattern(string.Empty, 10, StringTable.Get(-1703176974)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703012232)),
		new EncodingPattern(StringTable.Get(-1703176974), 0, string.Empty),
		new EncodingPattern(StringTable.Get(-1703012236), 0, StringTable.Get(-1703176974)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703236413)),
		new EncodingPattern(string.Empty, 10, string.Empty),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703178406)),
		new EncodingPattern(string.Empty, 13, string.Empty),
		new EncodingPattern(string.Empty, 1, string.Empty),
		new EncodingPattern(StringTable.Get(-1703221007), 0, StringTable.Get(-1703176974)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703221007)),
		new EncodingPattern(StringTable.Get(-1703176974), 10, StringTable.Get(-1703176974)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703012349)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703012328)),
		new EncodingPattern(StringTable.Get(-1703012331), 0, StringTable.Get(-1703176974)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703392167)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703252805)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703012308)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703382927)),
		new EncodingPattern(string.Empty, 3, string.Empty),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703258339)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703394612)),
		new EncodingPattern(string.Empty, 14, string.Empty),
		new EncodingPattern(string.Empty, 2, string.Empty),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703012293)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703012303)),
		new EncodingPattern(StringTable.Get(-1703176974), 10, string.Empty),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010356)),
		new EncodingPattern(StringTable.Get(-1703252805), 0, string.Empty),
		new EncodingPattern(StringTable.Get(-1703176974), 0, StringTable.Get(-1703221007)),
		new EncodingPattern(string.Empty, 15, string.Empty),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010341)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703259469)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010346)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010335)),
		new EncodingPattern(string.Empty, 16, string.Empty),
		new EncodingPattern(string.Empty, 17, string.Empty),
		new EncodingPattern(StringTable.Get(-1703012232), 0, string.Empty),
		new EncodingPattern(string.Empty, 4, string.Empty),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010306)),
		new EncodingPattern(string.Empty, 11, string.Empty),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010423)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010426)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010413)),
		new EncodingPattern(string.Empty, 7, string.Empty),
		new EncodingPattern(string.Empty, 1, StringTable.Get(-1703010392)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010395)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703252327)),
		new EncodingPattern(StringTable.Get(-1703176974), 0, StringTable.Get(-1703010356)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010372)),
		new EncodingPattern(string.Empty, 20, string.Empty),
		new EncodingPattern(string.Empty, 18, string.Empty),
		new EncodingPattern(string.Empty, 6, string.Empty),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703161654)),
		new EncodingPattern(string.Empty, 10, StringTable.Get(-1703221007)),
		new EncodingPattern(string.Empty, 8, string.Empty),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010486)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010489)),
		new EncodingPattern(StringTable.Get(-1703012232), 0, StringTable.Get(-1703236413)),
		new EncodingPattern(string.Empty, 5, string.Empty),
		new EncodingPattern(string.Empty, 9, string.Empty),
		new EncodingPattern(StringTable.Get(-1703176974), 10, StringTable.Get(-1703221007)),
		new EncodingPattern(string.Empty, 10, StringTable.Get(-1703392167)),
		new EncodingPattern(StringTable.Get(-1703252805), 0, StringTable.Get(-1703161654)),
		new EncodingPattern(string.Empty, 11, StringTable.Get(-1703176974)),
		new EncodingPattern(string.Empty, 10, StringTable.Get(-1703012308)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010467)),
		new EncodingPattern(StringTable.Get(-1703176974), 0, StringTable.Get(-1703252805)),
		new EncodingPattern(StringTable.Get(-1703010476), 0, string.Empty),
		new EncodingPattern(StringTable.Get(-1703012232), 0, StringTable.Get(-1703010464)),
		new EncodingPattern(string.Empty, 10, StringTable.Get(-1703259469)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010447)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703388248)),
		new EncodingPattern(StringTable.Get(-1703252805), 0, StringTable.Get(-1703176974)),
		new EncodingPattern(string.Empty, 10, StringTable.Get(-1703161654)),
		new EncodingPattern(string.Empty, 10, StringTable.Get(-1703252805)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010557)),
		new EncodingPattern(StringTable.Get(-1703176974), 0, StringTable.Get(-1703010467)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010529)),
		new EncodingPattern(StringTable.Get(-1703176974), 11, StringTable.Get(-1703176974)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010539)),
		new EncodingPattern(StringTable.Get(-1703176974), 11, string.Empty),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010525)),
		new EncodingPattern(string.Empty, 11, StringTable.Get(-1703392167)),
		new EncodingPattern(string.Empty, 10, StringTable.Get(-1703010356)),
		new EncodingPattern(StringTable.Get(-1703176974), 0, StringTable.Get(-1703161654)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010502)),
		new EncodingPattern(StringTable.Get(-1703176974), 10, StringTable.Get(-1703010356)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010505)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010612)),
		new EncodingPattern(string.Empty, 11, StringTable.Get(-1703259469)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010600)),
		new EncodingPattern(StringTable.Get(-1703176974), 10, StringTable.Get(-1703252805)),
		new EncodingPattern(string.Empty, 11, StringTable.Get(-1703012308)),
		new EncodingPattern(StringTable.Get(-1703176974), 0, StringTable.Get(-1703010525)),
		new EncodingPattern(string.Empty, 10, StringTable.Get(-1703388248)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010603)),
		new EncodingPattern(string.Empty, 11, StringTable.Get(-1703252805)),
		new EncodingPattern(StringTable.Get(-1703010590), 0, string.Empty),
		new EncodingPattern(StringTable.Get(-1703176974), 0, StringTable.Get(-1703388248)),
		new EncodingPattern(string.Empty, 10, StringTable.Get(-1703010467)),
		new EncodingPattern(string.Empty, 11, StringTable.Get(-1703010467)),
		new EncodingPattern(string.Empty, 0, StringTable.Get(-1703010567)),
		new EncodingPattern(string.Empty, 11, StringTable.Get(-1703221007)),
		new EncodingPattern(string.Empty, 10, StringTable.Get(-1703010525)),
		new EncodingPattern(StringTable.Get(-1703176974), 10, StringTable.Get(-1703388248)),
		new EncodingPattern(StringTable.Get(-1703176974), 11, StringTable.Get(-1703010467)),
		new EncodingPattern(StringTable.Get(-1703176974), 11, StringTable.Get(-1703221007)),
		new EncodingPattern(string.Empty, 11, StringTable.Get(-1703388248)),
		new EncodingPattern(string.Empty, 11, StringTable.Get(-1703161654)),
		new EncodingPattern(string.Empty, 11, StringTable.Get(-1703010356)),
		new EncodingPattern(StringTable.Get(-1703176974), 11, StringTable.Get(-1703252805)),
		new EncodingPattern(string.Empty, 11, StringTable.Get(-1703010525)),
		new EncodingPattern(StringTable.Get(-1703176974), 11, StringTable.Get(-1703010356)),
		new EncodingPattern(StringTable.Get(-1703176974), 10, StringTable.Get(-1703010467)),
		new EncodingPattern(StringTable.Get(-1703176974), 11, StringTable.Get(-1703010525)),
		new EncodingPattern(StringTable.Get(-1703176974), 10, StringTable.Get(-1703010525))
	};

	/// <summary>
	/// Bytes written before the word; may be empty.
	/// </summary>
	private readonly byte[] prefix;

	/// <summary>
	/// PatternKind maps this kind to counts of bytes cut from the word's start and end, and kinds
	/// 10 and 11 also switch on the case change in Encode.
	/// </summary>
	private readonly int type;

	/// <summary>
	/// Bytes written after the word; may be empty.
	/// </summary>
	private readonly byte[] suffix;

	/// <summary>
	/// Both strings are converted once here, so Encode copies ready-made bytes on every call.
	/// </summary>
	internal EncodingPattern(string prefix, int type, string suffix)
	{
		this.prefix = ToBytes(prefix);
		this.type = type;
		this.suffix = ToBytes(suffix);
	}

	/// <summary>
	/// Keeps only the low eight bits of each UTF-16 code unit, one byte per char, so "ab" becomes
	/// {97, 98}; an empty string gives an empty array, and null throws at text.Length.
	/// </summary>
	internal static byte[] ToBytes(string text)
	{
		byte[] bytes = new byte[text.Length];
		for (int i = 0; i < bytes.Length; i++)
		{
			bytes[i] = (byte)text[i];
		}
		return bytes;
	}

	/// <summary>
	/// destination must have room from destinationOffset for the prefix, the trimmed word and the
	/// suffix, because each byte is stored with no check other than the array's own bounds; word is
	/// read from wordOffset for length bytes.
	/// </summary>
	internal static int Encode(byte[] destination, int destinationOffset, byte[] word, int wordOffset, int length, EncodingPattern pattern)
	{
		int offset = destinationOffset;
		byte[] bytes = pattern.prefix;
		int count = bytes.Length;
		int i = 0;
		while (i < count)
		{
			destination[offset++] = bytes[i++];
		}
		int kind = pattern.type;
		// The leading cut is capped at length, so a cut of 3 on a 2-byte word skips only 2 bytes.
		count = PatternKind.GetOmitFirst(kind);
		if (count > length)
		{
			count = length;
		}
		wordOffset += count;
		length -= count;
		// The trailing cut is not capped, so length can drop to zero or below, and then the copy
		// loop writes nothing.
		length -= PatternKind.GetOmitLast(kind);
		i = length;
		while (i > 0)
		{
			destination[offset++] = word[wordOffset++];
			i--;
		}
		// The case change starts at the first copied word byte. Kind 11 walks all copied bytes,
		// while kind 10 sets length to 1 so that exactly one character, of whatever width, is
		// changed.
		if (kind == 11 || kind == 10)
		{
			int upperOffset = offset - length;
			if (kind == 10)
			{
				length = 1;
			}
			while (length > 0)
			{
				// count is reused to hold the current lead byte as a value from 0 to 255.
				count = destination[upperOffset] & 0xFF;
				// Below 192 the byte is a single-byte character: a to z (97 to 122) flip bit 32
				// into A to Z, so 97 'a' becomes 65 'A', and any other byte stays as it is.
				if (count < 192)
				{
					if (count >= 97 && count <= 122)
					{
						destination[upperOffset] ^= 32;
					}
					upperOffset++;
					length--;
				}
				else if (count < 224)
				{
					// A lead byte from 192 to 223 starts a two-byte UTF-8 sequence; XOR 32 on its
					// second byte turns, for example, C3 A9 (é) into C3 89 (É), and the walk moves
					// on two bytes.
					destination[upperOffset + 1] ^= 32;
					upperOffset += 2;
					length -= 2;
				}
				else
				{
					// Lead bytes of 224 and above are treated as three-byte sequences: XOR 5 is
					// applied to the third byte and the walk moves on three bytes, which can take
					// length below zero and end the loop.
					destination[upperOffset + 2] ^= 5;
					upperOffset += 3;
					length -= 3;
				}
			}
		}
		// The suffix is written after any case change, so the case change never alters it.
		bytes = pattern.suffix;
		count = bytes.Length;
		i = 0;
		while (i < count)
		{
			destination[offset++] = bytes[i++];
		}
		// Returns the count written: a 1-byte prefix, a 5-byte word trimmed to 4 and a 2-byte
		// suffix give 7.
		return offset - destinationOffset;
	}
}
