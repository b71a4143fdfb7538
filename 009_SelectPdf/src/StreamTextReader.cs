/*
 * Reads a Stream one byte at a time, treating each byte as one character, and adds tokenizing and
 * marker searches on top of the TextReader methods. Peek, the searches and the rewinds all set
 * Position directly, so the stream must be seekable. SeekForward scans backward from the current
 * position, while FindStringPosition scans forward. Both leave the position at the start of the
 * match.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;

internal sealed class StreamTextReader : TextReader
{
	public sealed class ReaderState
	{
		private object value;

		private ReaderHandler handler;

		private int index;

		public ReaderState(object value, ReaderHandler handler, int index)
		{
			this.value = value;
			this.handler = handler;
			this.index = index;
		}
	}

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private Stream stream;

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private string terminators = "\n\r ";

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private Hashtable primaryTable = new Hashtable();

	[global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private Hashtable secondaryTable = new Hashtable();

	public StreamTextReader(Stream stream)
	{
		if (stream == null)
		{
			throw new Exception("\u0001");
		}
		this.stream = stream;
	}

	public long GetPosition()
	{
		return stream.Position;
	}

	public void SetPosition(long position)
	{
		stream.Position = position;
	}

	public Stream GetBaseStream()
	{
		return stream;
	}

	protected override void Dispose(bool disposing)
	{
		// Only the reference is dropped; the stream itself is not closed here, so closing it stays
		// with the caller.
		stream = null;
		base.Dispose(disposing);
	}

	public override void Close()
	{
		Dispose(disposing: true);
	}

	public override string ReadLine()
	{
		string text = string.Empty;
		int current = stream.ReadByte();
		if (current == -1)
		{
			return null;
		}
		while (current != -1 && !IsLineBreak((char)current))
		{
			text = text.Insert(text.Length, ((char)current).ToString());
			current = stream.ReadByte();
		}
		// After a carriage return, a following line feed is consumed as part of the same break;
		// otherwise the extra byte read is given back.
		if (current == 13)
		{
			int next = stream.ReadByte();
			if (next != 10 && next != -1)
			{
				stream.Position--;
			}
		}
		return text;
	}

	public override int Read()
	{
		return stream.ReadByte();
	}

	public override int Peek()
	{
		// Reads one byte and restores the saved position, so nothing is consumed.
		long position = stream.Position;
		int result = Read();
		stream.Position = position;
		return result;
	}

	public override int Read(char[] buffer, int index, int count)
	{
		int position = index;
		while (position < count + index)
		{
			int current = Read();
			if (current == -1)
			{
				break;
			}
			buffer[position] = (char)current;
			position++;
		}
		return position - index;
	}

	public override int ReadBlock(char[] buffer, int index, int count)
	{
		return Read(buffer, index, count);
	}

	public override string ReadToEnd()
	{
		string text = string.Empty;
		int current = Read();
		while (current != -1)
		{
			text = text.Insert(text.Length, ((char)current).ToString());
			current = stream.ReadByte();
		}
		return text;
	}

	public bool IsLineBreak(char character)
	{
		if (character != '\n')
		{
			return character == '\r';
		}
		return true;
	}

	public bool IsSeparator(char character)
	{
		if (char.IsWhiteSpace(character))
		{
			return true;
		}
		return IsLineTerminator(character);
	}

	public bool IsLineTerminator(char character)
	{
		string text = terminators;
		for (int i = 0; i < text.Length; i++)
		{
			if (text[i] == character)
			{
				return true;
			}
		}
		return false;
	}

	public long SeekForward(string text)
	{
		long position = GetPosition();
		// Searching starts just after the last non-whitespace byte before the current position,
		// and each candidate is the text.Length bytes ending at that point.
		RewindPastWhitespace();
		if (GetPosition() < text.Length)
		{
			return -1L;
		}
		string candidate = ReadAsciiString(text.Length);
		position = GetPosition() - text.Length;
		while (candidate.CompareTo(text) != 0)
		{
			if (position < 0)
			{
				throw new Exception("\u0001" + text + " ");
			}
			// Steps back one byte per failed comparison and returns -1 once too few bytes remain.
			// For "xyzEND \n" at position 8, searching "END" rewinds to 6, matches bytes 3 to 5 at
			// once and returns 3.
			SetPosition(GetPosition() - 1);
			if (GetPosition() < text.Length)
			{
				return -1L;
			}
			candidate = ReadAsciiString(text.Length);
			position = GetPosition() - text.Length;
		}
		SetPosition(position);
		return position;
	}

	public long FindStringPosition(string text)
	{
		Encoding ascii = Encoding.ASCII;
		byte[] buffer = new byte[text.Length];
		int current;
		while (true)
		{
			long start = GetPosition();
			current = Read();
			buffer[0] = (byte)current;
			if (buffer[0] != text[0])
			{
				if (current == -1)
				{
					break;
				}
				continue;
			}
			start = GetPosition() - 1;
			// After a first-byte hit, the rest of the candidate is read and the position is
			// restored to its start; on a mismatch the scan resumes one byte later.
			int read = stream.Read(buffer, 1, text.Length - 1);
			SetPosition(start);
			if (read < text.Length - 1)
			{
				throw new Exception("\u0001");
			}
			if (text.CompareTo(ascii.GetString(buffer)) == 0)
			{
				return start;
			}
			SetPosition(GetPosition() + 1);
		}
		throw new Exception("\u0001");
	}

	public string ReadAsciiString(int length)
	{
		byte[] buffer = new byte[length];
		Encoding ascii = Encoding.ASCII;
		if (GetPosition() < length)
		{
			throw new Exception("\u0001");
		}
		// Reads the length bytes that end at the current position, so the position finishes where
		// it started.
		long start = GetPosition() - length;
		SetPosition(start);
		if (stream.Read(buffer, 0, length) < length)
		{
			throw new Exception("\u0001");
		}
		return ascii.GetString(buffer);
	}

	public void RewindPastWhitespace()
	{
		if (GetPosition() == 0L)
		{
			throw new Exception("\u0001");
		}
		SetPosition(GetPosition() - 1);
		while (char.IsWhiteSpace((char)Read()))
		{
			// Read moved forward one byte, so stepping back two lands on the byte before the
			// whitespace just read.
			SetPosition(GetPosition() - 2);
		}
	}

	public void SkipWhitespace()
	{
		if (GetPosition() == stream.Length)
		{
			return;
		}
		int current;
		do
		{
			current = Read();
		}
		while (char.IsWhiteSpace((char)current));
		// A read past the end gives -1, whose char cast U+FFFF is not whitespace, so the loop
		// above always stops there; the position is then pinned to the stream length.
		if (current == -1)
		{
			SetPosition(stream.Length);
		}
		else
		{
			SetPosition(GetPosition() - 1);
		}
	}

	public string ReadToken()
	{
		string token = string.Empty;
		SkipWhitespace();
		int next = Peek();
		if (IsLineTerminator((char)next))
		{
			AppendNextChar(ref token);
			return token;
		}
		// Collects bytes up to the next whitespace or end of stream and leaves the separator
		// unread; "  abc def" gives "abc".
		while (next != -1 && !IsSeparator((char)next))
		{
			AppendNextChar(ref token);
			next = Peek();
		}
		return token;
	}

	public long Seek(long offset, SeekOrigin origin)
	{
		return stream.Seek(offset, origin);
	}

	private int AppendNextChar(ref string text)
	{
		int current = Read();
		if (current != -1)
		{
			text = text.Insert(text.Length, ((char)current).ToString());
		}
		return current;
	}
}
