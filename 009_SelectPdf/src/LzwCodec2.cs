/*
 * Decodes LZW-compressed bytes into a stream. The byte-array, string and stream overloads of
 * Decode copy their input into a byte array and call Decode(byte[], Stream). That method resets
 * the dictionary and bit reader, then loops over the codes returned by ReadCode. The dictionary,
 * read position, bit buffer and code width are instance fields, so one instance must not decode
 * two inputs at once. _earlyChange is set only through CompressWithMode and decides whether the
 * code width grows before or after a new entry is stored.
 */
using System;
using System.IO;
using System.Text;

internal sealed class LzwCodec2 : IBlobStore
{
	private byte[][] _table;

	private byte[] _input;

	private Stream _output;

	private int _nextCode;

	private int _codeWidth;

	private int _inputPosition;

	private int _bitBuffer;

	private int _bitCount;

	/// <summary>
	/// Masks for code widths of 9 to 12 bits, indexed by width minus 9; for example, width 10 uses
	/// 1023.
	/// </summary>
	private int[] _masks = new int[] { 511, 1023, 2047, 4095 };

	private bool _earlyChange;

	public Alphabet Open()
	{
		return Alphabet.LZW;
	}

	public void Decode(byte[] data, Stream output)
	{
		if (output == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75525575));
		}
		if (data == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75525580));
		}
		this.ResetTable();
		this._input = data;
		this._output = output;
		this._inputPosition = 0;
		this._bitBuffer = 0;
		this._bitCount = 0;
		this._codeWidth = 9;
		int code = 0;
		int previousCode = 0;
		// 257 ends the data and -1 means the input ran out. 256 clears the dictionary, and the
		// code after it is written directly with no entry added.
		while ((code = this.ReadCode()) != 257)
		{
			if (code == -1)
			{
				break;
			}
			byte[] entry;
			if (code == 256)
			{
				this.ResetTable();
				code = this.ReadCode();
				if (code == 257 || code == -1)
				{
					break;
				}
				entry = this._table[code];
				if (entry != null)
				{
					this.WriteEntry(this._table[code]);
				}
				previousCode = code;
			}
			else if (code < this._nextCode)
			{
				entry = this._table[code];
				if (entry != null && this._table[previousCode] != null)
				{
					this.WriteEntry(entry);
					this.AddEntry(this._table[previousCode], entry[0]);
					previousCode = code;
				}
			}
			else
			{
				// A code not yet in the table stands for the previous string plus that string's
				// own first byte, which is written and stored.
				entry = this._table[previousCode];
				if (entry != null)
				{
					entry = this.Append(entry, entry[0]);
					this.WriteEntry(entry);
					this.AddEntry(entry);
					previousCode = code;
				}
			}
		}
	}

	public string Name()
	{
		return null;
	}

	public byte[] Encode(byte[] data)
	{
		return null;
	}

	public byte[] Encode(string data)
	{
		return null;
	}

	public Stream Encode(Stream data)
	{
		return null;
	}

	public byte[] Decode(string data)
	{
		byte[] result;
		// The string is turned into UTF-8 bytes before decoding, so characters above 127 become
		// several input bytes.
		byte[] bytes = Encoding.UTF8.GetBytes(data);
		MemoryStream stream = new MemoryStream();
		this.Decode(bytes, (Stream)stream);
		result = new byte[stream.Length];
		stream.Position = 0L;
		if (stream.Length > 0L)
		{
			stream.Read(result, 0, (int)stream.Length);
		}
		return result;
	}

	public byte[] CompressWithMode(byte[] data, bool earlyChange)
	{
		// _earlyChange stays set on the instance and also governs later Decode calls.
		this._earlyChange = earlyChange;
		return this.Decode(data);
	}

	public byte[] Decode(byte[] data)
	{
		MemoryStream stream = new MemoryStream();
		this.Decode(data, (Stream)stream);
		byte[] result = new byte[stream.Length];
		stream.Position = 0L;
		if (stream.Length > 0L)
		{
			stream.Read(result, 0, (int)stream.Length);
		}
		return result;
	}

	public Stream Decode(Stream data)
	{
		MemoryStream stream = new MemoryStream();
		// Reads the whole stream from position 0, whatever its current position. The returned
		// MemoryStream is left positioned at its end.
		byte[] bytes = new byte[data.Length];
		data.Position = 0L;
		if (data.Length > 0L)
		{
			data.Read(bytes, 0, (int)data.Length);
		}
		this.Decode(bytes, (Stream)stream);
		return stream;
	}

	private void ResetTable()
	{
		// Slots 0 to 255 hold single bytes, and 256 and 257 are the clear and end codes with no
		// entry, so new entries start at 258 with 9-bit codes.
		this._table = new byte[8192][];
		for (int i = 0; i < 256; i++)
		{
			this._table[i] = new byte[1];
			this._table[i][0] = (byte)i;
		}
		this._nextCode = 258;
		this._codeWidth = 9;
	}

	private void WriteEntry(byte[] entry)
	{
		this._output.Write(entry, 0, entry.Length);
	}

	private void AddEntry(byte[] prefix, byte value)
	{
		int length = prefix.Length;
		byte[] entry = new byte[length + 1];
		Array.Copy(prefix, 0, entry, 0, length);
		entry[length] = value;
		this.AddEntry(entry);
	}

	private void AddEntry(byte[] entry)
	{
		// With early change the entry is stored first and the width checks see the incremented
		// code: storing at 510 makes _nextCode 511 and switches to 10 bits. Without early change
		// the checks see the slot about to be filled, so the width switches as entry 511 is
		// stored.
		if (this._earlyChange && this._nextCode < this._table.Length)
		{
			this._table[this._nextCode++] = entry;
		}
		if (this._nextCode == 511)
		{
			this._codeWidth = 10;
		}
		else if (this._nextCode == 1023)
		{
			this._codeWidth = 11;
		}
		else if (this._nextCode == 2047)
		{
			this._codeWidth = 12;
		}
		if (!this._earlyChange && this._nextCode < this._table.Length)
		{
			this._table[this._nextCode++] = entry;
		}
	}

	private byte[] Append(byte[] prefix, byte value)
	{
		int length = prefix.Length;
		byte[] entry = new byte[length + 1];
		Array.Copy(prefix, 0, entry, 0, length);
		entry[length] = value;
		return entry;
	}

	private int ReadCode()
	{
		if (this._inputPosition < this._input.Length)
		{
			// Pulls one byte, plus a second when fewer bits than the code width are buffered. It
			// then takes the top _codeWidth of the buffered bits, and the mask strips the older
			// bits above them.
			this._bitBuffer = (this._bitBuffer << 8) | this._input[this._inputPosition++];
			this._bitCount += 8;
			if (this._bitCount < this._codeWidth)
			{
				if (this._inputPosition < this._input.Length)
				{
					this._bitBuffer = (this._bitBuffer << 8) | this._input[this._inputPosition++];
					this._bitCount += 8;
				}
				else
				{
					return -1;
				}
			}
			int code = (this._bitBuffer >> (this._bitCount - this._codeWidth)) & this._masks[this._codeWidth - 9];
			this._bitCount -= this._codeWidth;
			return code;
		}
		return -1;
	}
}
