/*
 * Reads the header of a TIFF stream, checks its byte order and version, and follows the chain of
 * image file directories to a requested one, then hands the reader, positioned there, to jwl. Each
 * directory is a 2-byte entry count, 12 bytes per entry and a 4-byte offset to the next directory,
 * so walking the chain only needs the counts and the next offsets. Once BigEndian is set from the
 * header, it picks which variant every instance read helper calls. The two stream constructors and
 * CountDirectories save the reader's offset on entry and restore it before returning.
 */
using System;
using System.Collections.Generic;
using System.IO;

/// <summary>
/// Internal structure for tag directory of a TIFF file.
/// </summary>
internal sealed partial class TiffReader
{
	private const int BigEndianMarker = 0x4D4D;
	private const int LittleEndianMarker = 0x4949;
	private const int TiffVersion = 42;

	internal bool BigEndian;
	internal int PageCount;
	internal ImageDirectory[] Directories;
	internal long StreamLength;

	/// <summary>
	/// Keyed by tag id; HasTag and GetTagIds read only the keys.
	/// </summary>
	internal IDictionary<int, int?> Tags = new Dictionary<Int32, Int32?>();

	// offset, in bytes, of the first image file directory
	internal long FirstIfdOffset = 8L;

	internal TiffReader()
	{ }

	/// <summary> 
	/// Create a TiffReader object positioned on the requested image file directory
	/// </summary>
	/// <param name="input">inputs stream</param>
	/// <param name="directoryIndex">index of the image file directory</param>
	public TiffReader(ByteStreamReader input, int directoryIndex)
	{
		long currentOffset = input.rax();
		input.rat(0L);
		// Both markers repeat the same byte twice, so the value reads the same in either byte
		// order, which lets it be read before the order is known.
		int byteOrder = input.rbd();
		if (!isValidByteOrder(byteOrder))
		{
			throw new LoadException("File has invalid TIFF byteorder");
		}

		BigEndian = (byteOrder == BigEndianMarker);
		if (readShort(input) != TiffVersion)
		{
			throw new LoadException("File is not a TIFF");
		}

		// In this constructor the walk starts from the first-directory offset stored in the
		// header.
		long imageFileDirectoryOffset = readUnsignedInt(input);

		// Skips directoryIndex directories. With index 2, it reads directory 0's count, skips its
		// entries and takes its next offset, does the same for directory 1, and stops at directory
		// 2's offset. A zero offset met before then ends the chain too early and throws.
		for (int i = 0; i < directoryIndex; i++)
		{
			if (imageFileDirectoryOffset == 0L)
			{
				throw new LoadException("File has missing image directory offset");
			}

			input.rat(imageFileDirectoryOffset);
			int count = readShort(input);
			input.ras(12 * count);
			imageFileDirectoryOffset = readUnsignedInt(input);
		}
		input.rat(imageFileDirectoryOffset);
		this.jwl(input);
		input.rat(currentOffset);
	}

	/// <summary>
	/// Like the constructor above, but the walk starts at an offset the caller gives and the
	/// version is not checked. Each hop seeks to offset + 2 + 12 × count, so a count of 10 at
	/// offset 8 puts the next-offset field at 130.
	/// </summary>
	public TiffReader(ByteStreamReader input, long offset, int directoryIndex)
	{
		long currentOffset = input.rax();
		input.rat(0L);
		int byteOrder = input.rbd();
		if (!isValidByteOrder(byteOrder))
		{
			throw new LoadException("File has invalid TIFF byteorder");
		}
		BigEndian = (byteOrder == BigEndianMarker);
		input.rat(offset);
		for (int i = 0; i < directoryIndex; i++)
		{
			int count = readShort(input);
			input.rat(offset + 2 + 12 * count);
			offset = readUnsignedInt(input);
			input.rat(offset);
		}
		this.jwl(input);
		input.rat(currentOffset);
	}

	private static bool isValidByteOrder(int v)
	{
		return v == LittleEndianMarker || v == BigEndianMarker;
	}

	public int GetPageCount()
	{
		return PageCount;
	}

	public bool HasTag(int tag)
	{
		return Tags.ContainsKey(tag);
	}

	/// <summary>
	/// Copies the tag ids in the dictionary's enumeration order, which is not guaranteed to be
	/// sorted.
	/// </summary>
	public int[] GetTagIds()
	{
		int[] tags = new int[Tags.Count];
		int ntags = 0;
		foreach (int i in Tags.Keys)
		{
			Int32? val = new Int32?(i);
			tags[ntags++] = val.Value;
		}
		return tags;
	}

	public ImageDirectory[] GetDirectories()
	{
		return Directories;
	}

	/// <summary>
	/// The four accessors forward the tag with a fixed second argument of 0 to jwm, jwn, jwo and
	/// jwp respectively.
	/// </summary>
	public byte ReadByteAt(int tag)
	{
		return jwm(tag, 0);
	}

	public long ReadLongAt(int tag)
	{
		return jwn(tag, 0);
	}

	public float ReadSingleAt(int tag)
	{
		return jwo(tag, 0);
	}

	public double ReadDoubleAt(int tag)
	{
		return jwp(tag, 0);
	}

	/// <summary>
	/// Each read helper calls the first of its pair of reader methods for little-endian data and
	/// the second for big-endian data. getShort returns a short, while readShort returns an int.
	/// </summary>
	private short getShort(ByteStreamReader input)
	{
		if (!BigEndian)
		{
			return input.rbc();
		}
		return input.rbb();
	}

	private int readShort(ByteStreamReader input)
	{
		if (!BigEndian)
		{
			return input.rbe();
		}
		return input.rbd();
	}

	private int readInt(ByteStreamReader input)
	{
		if (!BigEndian)
		{
			return input.rbi();
		}
		return input.rbh();
	}

	private long readUnsignedInt(ByteStreamReader input)
	{
		if (!BigEndian)
		{
			return input.rbk();
		}
		return input.rbj();
	}

	private long readLong(ByteStreamReader input)
	{
		if (!BigEndian)
		{
			return input.rbm();
		}
		return input.rbl();
	}

	private float readFloat(ByteStreamReader input)
	{
		if (!BigEndian)
		{
			return input.rbo();
		}
		return input.rbn();
	}

	private double readDouble(ByteStreamReader input)
	{
		if (!BigEndian)
		{
			return input.rbq();
		}
		return input.rbp();
	}

	/// <summary>
	/// These static overloads take the byte order as an argument for CountDirectories, which has no
	/// instance BigEndian to read.
	/// </summary>
	private static int readShort(ByteStreamReader input, bool bigEndian)
	{
		if (!bigEndian)
		{
			return input.rbe();
		}
		return input.rbd();
	}

	private static long readUnsignedInt(ByteStreamReader input, bool bigEndian)
	{
		if (!bigEndian)
		{
			return input.rbk();
		}
		return input.rbj();
	}

	/// <summary>
	/// Counts directories by following next-offset links from the header until a zero offset.
	/// </summary>
	public static int CountDirectories(ByteStreamReader input)
	{
		long savedPos = input.rax();
		input.rat(0L);

		// read and test byte order
		int byteOrder = input.rbd();
		if (!isValidByteOrder(byteOrder))
		{
			throw new LoadException("File has invalid TIFF byteorder");
		}
		bool newIsBigEndian = (byteOrder == BigEndianMarker);

		// read and test version
		if (readShort(input, newIsBigEndian) != TiffVersion)
		{
			throw new LoadException("File is not a TIFF");
		}

		// Seeks explicitly to the first-directory offset field, which follows the 2-byte order
		// mark and the 2-byte version.
		input.rat(4L);
		long currdirectoryoffset = readUnsignedInt(input, newIsBigEndian);
		int count = 0;
		// Offsets already seen stop the walk, so a chain that links back, such as a directory
		// whose next offset points to itself, is counted once instead of looping forever.
		HashSet<long> visitedOffsets = new HashSet<long>();
		while (currdirectoryoffset != 0L)
		{
			if (!visitedOffsets.Add(currdirectoryoffset))
			{
				break;
			}
			++count;
			try
			{
				input.rat(currdirectoryoffset);
				int tagcount = readShort(input, newIsBigEndian);
				input.ras(12 * tagcount);
				currdirectoryoffset = readUnsignedInt(input, newIsBigEndian);
			}
			catch (EndOfStreamException)
			{
				// A directory whose reads raise EndOfStreamException is not counted, and the walk
				// stops there.
				--count;
				break;
			}
		}

		input.rat(savedPos);

		return count;
	}

	public bool IsBigEndian()
	{
		return BigEndian;
	}

	/// <summary>
	/// Defaults to 8, the length of the TIFF header, unless the field is reassigned.
	/// </summary>
	public long GetFirstIfdOffset()
	{
		return FirstIfdOffset;
	}

	public long GetStreamLength()
	{
		return StreamLength;
	}
}
