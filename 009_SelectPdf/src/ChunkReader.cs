/*
 * Scans a box-structured image container. Parse checks three fixed 32-bit words at the start,
 * reads the header box through ReadHeader, then walks the following boxes by their length fields.
 * It records the content offset and size of every box of one type. isValid reports whether the
 * signature matched, and ToLongArray, GetFirstOffset and GetFirstSize need Parse to have recorded
 * at least one box.
 */
using System.Collections.Generic;
using System.IO;

internal sealed class ChunkReader
{
	internal ChunkReader(BufferedStreamReader a)
	{
		this.reader = a;
	}

	public long[] ToLongArray()
	{
		int count = this.offsets.Count;
		long[] array = new long[count];
		for (int i = 0; i < count; i++)
		{
			// The values are stored as boxed ints, so each is unboxed to int and then widened to
			// long.
			array[i] = (long)((int)this.offsets[i]);
		}
		return array;
	}

	public int GetFirstOffset()
	{
		return (int)this.offsets[0];
	}

	public int GetFirstSize()
	{
		return (int)this.sizes[0];
	}

	public void Parse()
	{
		long extendedLength = 0L;
		bool headerSeen = false;
		bool done = false;
		// Running out of data ends the scan quietly, and the boxes recorded so far are kept.
		try
		{
			// Once one word differs, the later reads are skipped. The stream is rewound and a
			// 16-bit value is checked. isValid becomes false only if that value also differs, and
			// the reader is left at 0 either way.
			if (this.reader.ReadInt32() != 12 || this.reader.ReadInt32() != 1783636000 || this.reader.ReadInt32() != 218793738)
			{
				this.reader.Seek(0);
				if (this.reader.ReadInt16() != -177)
				{
					this.isValid = false;
				}
				this.reader.Seek(0);
				return;
			}
			this.isValid = true;
			this.ReadHeader();
			while (!done)
			{
				// Each box starts with a 32-bit length that covers the whole box, followed by a
				// 32-bit type.
				int position = this.reader.GetPosition();
				int length = this.reader.ReadInt32();
				// When position plus length equals the value from ReadAll, this box is the last
				// one.
				if (position + length == this.reader.ReadAll())
				{
					done = true;
				}
				int type = this.reader.ReadInt32();
				// A length of 0 means the box runs to the end. Its length is recomputed from the
				// box start, and the scan stops after it.
				if (length == 0)
				{
					done = true;
					length = this.reader.ReadAll() - position;
				}
				else
				{
					// A length of 1 announces a 64-bit length, which is read and then rejected
					// with an IOException.
					if (length == 1)
					{
						extendedLength = this.reader.ReadInt64();
						throw new IOException(StringResolver.Decode(-75565390));
					}
					extendedLength = 0L;
				}
				switch (type)
				{
				// Boxes of this type are recorded. For the second type, the first box only sets
				// headerSeen, and later ones go to SkipChunk, which changes nothing.
				case 1785737827:
					this.RecordChunk((long)position, length, extendedLength);
					break;
				case 1785737832:
					if (headerSeen)
					{
						this.SkipChunk((long)position, length, extendedLength);
					}
					headerSeen = true;
					break;
				}
				// Seeking past the whole box skips any unread content. For example, a box at 40
				// with length 25 puts the next header at 65.
				if (!done)
				{
					this.reader.Seek(position + length);
				}
			}
		}
		catch (EndOfStreamException)
		{
		}
		int count = (this.offsets == null) ? 0 : this.offsets.Count;
	}

	/// <summary>
	/// Reads one box and returns false if its type differs, leaving the reader just after the type.
	/// It rejects 64-bit lengths, skips two words, then scans (length - 16) / 4 words for one
	/// value. For example, a length of 24 gives 2 entries.
	/// </summary>
	public bool ReadHeader()
	{
		bool flag = false;
		this.reader.GetPosition();
		int length = this.reader.ReadInt32();
		if (this.reader.ReadInt32() != 1718909296)
		{
			return false;
		}
		if (length == 1)
		{
			this.reader.ReadInt64();
			throw new IOException(StringResolver.Decode(-75565390));
		}
		this.reader.ReadInt32();
		this.reader.ReadInt32();
		for (int i = (length - 16) / 4; i > 0; i--)
		{
			// The loop does not stop at a match, so every entry is consumed and the reader ends at
			// the box's end.
			if (this.reader.ReadInt32() == 1785737760)
			{
				flag = true;
			}
		}
		return flag;
	}

	public bool SkipChunk(long a, int c, long e)
	{
		return true;
	}

	public bool RecordChunk(long a, int c, long e)
	{
		// The recorded offset is the reader position after length and type, which is where the
		// content starts, not the box start a. For example, a box at 40 with length 25 is recorded
		// as 48 with size 17, the content that follows the header.
		int value = this.reader.GetPosition();
		if (this.offsets == null)
		{
			this.offsets = new List<object>(10);
		}
		this.offsets.Add(value);
		if (this.sizes == null)
		{
			this.sizes = new List<object>(10);
		}
		this.sizes.Add((int)a + c - value);
		return true;
	}

	public bool isValid;

	private BufferedStreamReader reader;

	private List<object> offsets;

	private List<object> sizes;
}
