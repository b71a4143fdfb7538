/// <summary>
/// Character buffer for parsing. 
/// </summary>
internal sealed class CharBuffer2
{
	private readonly char[] buf;

	/// <summary>
	/// Initializes a new instance of the <see cref="CharBuffer2"/> class.
	/// </summary>
	/// <param name="s">The string to copy to buffer.</param>
	public CharBuffer2(string s)
	{
		// ToCharArray copies the characters, so writes through the indexer leave the source string
		// unchanged.
		buf = s.ToCharArray();
	}

	/// <summary>
	/// Initializes a new instance of the <see cref="CharBuffer2"/> class.
	/// </summary>
	/// <param name="size">The size of the buffer to allocate.</param>
	public CharBuffer2(int size)
	{
		// Every slot starts as the null character until set through the indexer.
		buf = new char[size];
	}

	/// <summary>
	/// Converts character array to string.
	/// </summary>
	/// <returns>The string representation.</returns>
	public string AsText()
	{
		return new string(buf);
	}

	/// <summary>
	/// Gets the length.
	/// </summary>
	public int GetLength()
	{
		return buf.Length;
	}

	/// <summary>
	/// Gets or sets the character at the specified index.
	/// </summary>
	public char this[int index]
	{
		// Any index outside 0 to GetLength() - 1 throws IndexOutOfRangeException.
		get { return buf[index]; }
		set { buf[index] = value; }
	}

	/// <summary>
	/// Gets the contents of the buffer as byte array.
	/// </summary>
	public byte[] ToBytes()
	{
		byte[] bytes = new byte[buf.Length];
		for (int i = 0; i < buf.Length; i++)
		{
			// The cast keeps only the low 8 bits: 'A' (U+0041) becomes 0x41, and U+0141 also
			// becomes 0x41.
			bytes[i] = (byte)buf[i];
		}
		return bytes;
	}

	/// <summary>
	/// Converts buffer to string.
	/// </summary>
	public override string ToString()
	{
		return new string(buf);
	}
}
