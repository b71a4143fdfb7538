/*
 * Reads text from a seekable byte stream with one byte per character, for a parser that needs both
 * sequential reads and free movement of the position. Token reading skips whitespace, then returns
 * either one delimiter or special character, or a run of characters up to a boundary. Backward
 * search steps back over whitespace and then moves one byte at a time, comparing the bytes that
 * precede the position with a marker. Forward search scans byte by byte. The stream position is
 * shared by every method, and a byte returned by Peek is cached, so the stream is already past
 * that byte.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;

internal sealed class SeekableStreamReader : TextReader
{
	public SeekableStreamReader(Stream stream)
	{
		if (stream == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75571798));
		}
		this.stream = stream;
	}

	public long GetPosition()
	{
		return this.stream.Position;
	}

	public void SetPosition(long position)
	{
		this.hasPeeked = false;
		this.stream.Position = position;
	}

	public Stream GetBaseStream()
	{
		return this.stream;
	}

	/// <summary>
	/// Drops the stream reference without closing the stream, so the caller still owns it; any
	/// later call that uses the stream throws.
	/// </summary>
	protected override void Dispose(bool disposing)
	{
		this.stream = null;
		base.Dispose(disposing);
	}

	public override void Close()
	{
		this.Dispose(true);
	}

	/// <summary>
	/// Ends at CR or LF, which is not included in the result; a CR followed by LF consumes both,
	/// and any other byte after a CR is pushed back by one.
	/// </summary>
	public override string ReadLine()
	{
		string text = string.Empty;
		int num = this.Read();
		while (num != -1 && !this.IsNewLineChar((char)num))
		{
			string text2 = text;
			int startIndex = text.Length;
			char c = (char)num;
			text = text2.Insert(startIndex, c.ToString());
			num = this.stream.ReadByte();
		}
		if (num == 13 && (num = this.stream.ReadByte()) != 10 && num != -1)
		{
			this.stream.Position -= 1L;
		}
		return text;
	}

	public override int Read()
	{
		int result;
		if (this.hasPeeked)
		{
			this.TakePeeked(out result);
		}
		else
		{
			result = this.stream.ReadByte();
		}
		return result;
	}

	/// <summary>
	/// The peeked value stays cached until Read takes it; -1 at end of stream is never cached, so
	/// Peek keeps asking the stream there.
	/// </summary>
	public override int Peek()
	{
		int result;
		if (this.hasPeeked)
		{
			this.TakePeeked(out result);
		}
		else
		{
			this.peekedChar = this.Read();
			result = this.peekedChar;
		}
		if (this.peekedChar != -1)
		{
			this.hasPeeked = true;
		}
		return result;
	}

	/// <summary>
	/// A cached peeked character fills the first slot; each remaining byte is widened directly to a
	/// char. The result counts both, so with a peek, count 4 and 2 bytes left it returns 3.
	/// </summary>
	public override int Read(char[] buffer, int index, int count)
	{
		if (count < 0)
		{
			throw new ArgumentException(StringResolver.Decode(-75571807), StringResolver.Decode(-75571879));
		}
		int i = index;
		if (this.hasPeeked && count > 0)
		{
			buffer[i] = (char)this.peekedChar;
			this.hasPeeked = false;
			count--;
			i++;
		}
		if (count > 0)
		{
			byte[] array = new byte[count];
			count = this.stream.Read(array, 0, count);
			for (int j = 0; j < count; j++)
			{
				char c2 = (char)array[j];
				buffer[i + j] = c2;
			}
			i += count;
		}
		return i - index;
	}

	public override int ReadBlock(char[] buffer, int index, int count)
	{
		return this.Read(buffer, index, count);
	}

	public override string ReadToEnd()
	{
		string text = string.Empty;
		int num = this.Read();
		while (num != -1)
		{
			string text2 = text;
			int startIndex = text.Length;
			char c = (char)num;
			text = text2.Insert(startIndex, c.ToString());
			num = this.stream.ReadByte();
		}
		return text;
	}

	/// <summary>
	/// Decodes the rest of the stream with a new StreamReader, so unlike the other reads it is not
	/// byte-per-char, and a cached peeked character is not included.
	/// </summary>
	internal string ReadRemaining()
	{
		return new StreamReader(this.stream).ReadToEnd();
	}

	public bool IsNewLineChar(char ch)
	{
		return ch == '\n' || ch == '\r';
	}

	public bool IsBoundary(char ch)
	{
		return char.IsWhiteSpace(ch) || this.IsDelimiter(ch);
	}

	internal bool IsBoundaryInternal(char ch)
	{
		return char.IsWhiteSpace(ch) || this.IsSpecialChar(ch);
	}

	public bool IsDelimiter(char ch)
	{
		string text = this.delimiters;
		for (int i = 0; i < text.Length; i++)
		{
			if (text[i] == ch)
			{
				return true;
			}
		}
		return false;
	}

	internal bool IsSpecialChar(char ch)
	{
		string text = this.specialChars;
		for (int i = 0; i < text.Length; i++)
		{
			if (text[i] == ch)
			{
				return true;
			}
		}
		return false;
	}

	/// <summary>
	/// Returns the offset where the marker starts and leaves the position there, or -1 when fewer
	/// than marker.Length bytes lie before the position. With a 3-byte marker and the position at
	/// 10, bytes 7..9 are compared first; after a miss the position moves to 9 and bytes 6..8 are
	/// compared.
	/// </summary>
	public long FindPrevious(string marker)
	{
		long num = this.GetPosition();
		this.SkipWhitespaceBackward();
		if (this.GetPosition() < (long)marker.Length)
		{
			return -1L;
		}
		string text = this.ReadPrecedingText(marker.Length);
		num = this.GetPosition() - (long)marker.Length;
		while (text.CompareTo(marker) != 0)
		{
			if (num < 0L)
			{
				throw new LayoutException(StringResolver.Decode(-75571884) + marker + StringResolver.Decode(-75668445));
			}
			this.SetPosition(this.GetPosition() - 1L);
			if (this.GetPosition() < (long)marker.Length)
			{
				return -1L;
			}
			text = this.ReadPrecedingText(marker.Length);
			num = this.GetPosition() - (long)marker.Length;
		}
		// For this one marker, a match is kept only if the second string is not found exactly 5
		// bytes before it; otherwise the search goes on backward. The recursive FindPrevious call
		// moves the position.
		while (marker == StringResolver.Decode(-75618608))
		{
			long num2 = num;
			if (this.FindPrevious(StringResolver.Decode(-75618019)) == num2 - 5L)
			{
				text = StringResolver.Decode(-75618019);
				while (text.CompareTo(marker) != 0)
				{
					if (num < 0L)
					{
						throw new LayoutException(StringResolver.Decode(-75571884) + marker + StringResolver.Decode(-75668445));
					}
					this.SetPosition(this.GetPosition() - 1L);
					if (this.GetPosition() < (long)marker.Length)
					{
						return -1L;
					}
					text = this.ReadPrecedingText(marker.Length);
					num = this.GetPosition() - (long)marker.Length;
				}
			}
			else
			{
				num = num2;
				break;
			}
		}
		this.SetPosition(num);
		return num;
	}

	/// <summary>
	/// While the flag is set, bytes that match the marker's first character are passed over without
	/// a full comparison; the flag is reset each time the second string's first character is seen.
	/// </summary>
	public long FindNext(string marker)
	{
		Encoding utf = Encoding.UTF8;
		byte[] array = new byte[marker.Length];
		string @string = StringResolver.Decode(-75618019);
		bool flag = false;
		long position;
		for (;;)
		{
			position = this.GetPosition();
			int num = this.Read();
			array[0] = (byte)num;
			if (array[0] == marker[0])
			{
				if (!flag)
				{
					position = this.GetPosition() - 1L;
					int num2 = this.stream.Read(array, 1, marker.Length - 1);
					this.SetPosition(position);
					// Fewer bytes than the marker needs are left, so no match can follow.
					if (num2 < marker.Length - 1)
					{
						break;
					}
					if (marker.CompareTo(utf.GetString(array, 0, array.Length)) == 0)
					{
						return position;
					}
					// The position was restored to the candidate start, so this resumes the scan
					// one byte after it.
					this.SetPosition(this.GetPosition() + 1L);
				}
			}
			else if (array[0] == @string[0])
			{
				flag = false;
				position = this.GetPosition() - 1L;
				this.stream.Position = position;
				long num3 = position;
				byte[] array2 = new byte[@string.Length];
				this.stream.Read(array2, 0, @string.Length);
				if (@string.CompareTo(utf.GetString(array2, 0, array2.Length)) == 0)
				{
					flag = true;
				}
				this.SetPosition(num3 + 1L);
			}
			else if (num == -1)
			{
				return -1L;
			}
		}
		return -1L;
	}

	/// <summary>
	/// Leaves the position where it was, because it steps back by length and then reads the same
	/// length forward.
	/// </summary>
	public string ReadPrecedingText(int length)
	{
		Encoding utf = Encoding.UTF8;
		byte[] array = new byte[length];
		if (this.GetPosition() < (long)length)
		{
			throw new LayoutException(StringResolver.Decode(-75618656));
		}
		this.SetPosition(this.GetPosition() - (long)length);
		if (this.stream.Read(array, 0, length) < length)
		{
			throw new LayoutException(StringResolver.Decode(-75571948));
		}
		return utf.GetString(array, 0, array.Length);
	}

	/// <summary>
	/// Ends just after the nearest non-whitespace byte. From position 4 over "ab  ", it reads index
	/// 3 and then index 2 (both spaces), then reads 'b' and stops at position 2. At position 0 it
	/// throws.
	/// </summary>
	public void SkipWhitespaceBackward()
	{
		if (this.GetPosition() == 0L)
		{
			throw new LayoutException(StringResolver.Decode(-75618656));
		}
		this.SetPosition(this.GetPosition() - 1L);
		while (char.IsWhiteSpace((char)this.Read()))
		{
			this.SetPosition(this.GetPosition() - 2L);
		}
	}

	public void SkipWhitespace()
	{
		if (this.GetPosition() == this.stream.Length)
		{
			return;
		}
		int num;
		// At end of stream Read returns -1, which becomes U+FFFF, which is not whitespace, so the
		// loop stops.
		while (char.IsWhiteSpace((char)(num = this.Read())))
		{
		}
		if (num == -1)
		{
			this.SetPosition(this.stream.Length);
			return;
		}
		// Steps back one byte so the non-whitespace byte just read is returned by the next read.
		this.SetPosition(this.GetPosition() - 1L);
	}

	public string ReadToken()
	{
		string text = string.Empty;
		this.SkipWhitespace();
		int num = this.Peek();
		if (this.IsDelimiter((char)num))
		{
			num = this.ReadAndAppend(ref text);
			return text;
		}
		// Peek followed by ReadAndAppend consumes the peeked character, so each character is read
		// from the stream only once.
		while (num != -1 && !this.IsBoundary((char)num) && !(text == StringResolver.Decode(-75685263)))
		{
			num = this.ReadAndAppend(ref text);
			num = this.Peek();
		}
		return text;
	}

	internal string ReadSpecialToken()
	{
		string text = string.Empty;
		this.SkipWhitespace();
		int num = this.Peek();
		if (this.IsSpecialChar((char)num))
		{
			num = this.ReadAndAppend(ref text);
			return text;
		}
		while (num != -1 && !this.IsBoundaryInternal((char)num) && !(text == StringResolver.Decode(-75685263)))
		{
			num = this.ReadAndAppend(ref text);
			num = this.Peek();
		}
		return text;
	}

	public long Seek(long offset, SeekOrigin origin)
	{
		return this.stream.Seek(offset, origin);
	}

	private int ReadAndAppend(ref string text)
	{
		int num = this.Read();
		if (num != -1)
		{
			string text2 = text;
			int startIndex = text.Length;
			char c = (char)num;
			text = text2.Insert(startIndex, c.ToString());
		}
		return num;
	}

	/// <summary>
	/// Returns whether a value was cached and clears the cache; value is 0 when nothing was cached.
	/// </summary>
	private bool TakePeeked(out int value)
	{
		bool result = this.hasPeeked;
		if (this.hasPeeked)
		{
			value = this.peekedChar;
			this.hasPeeked = false;
			return result;
		}
		value = 0;
		return result;
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Stream stream;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int peekedChar;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool hasPeeked;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string delimiters = StringResolver.Decode(-75571727);

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string specialChars = StringResolver.Decode(-75571834);
}
