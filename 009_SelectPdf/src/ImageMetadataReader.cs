/*
 * Tracks which nested metadata section an image directory walk is in, and records section markers
 * as tags are seen. A reader calls PushSection, EnterSectionForTag or TryEnterSubSection to
 * descend, and ReadTag for each entry. Embedded payloads are gathered into one shared
 * MemoryStream. The current section decides how each tag is treated.
 */
using System.Collections.Generic;
using System.IO;

internal sealed class ImageMetadataReader
{
	public ImageMetadataReader()
	{
	}

	internal MemoryStream GetDataStream()
	{
		return this.dataStream;
	}

	/// <summary>
	/// Every pushed section goes into the sections list, and the previous one is pushed onto
	/// parents and linked with SetNext.
	/// </summary>
	internal void PushSection(LinkedName section)
	{
		if (this.current != null)
		{
			this.parents.Push(this.current);
			section.SetNext(this.current);
		}
		this.current = section;
		this.sections.Add(this.current);
	}

	internal void EnterSectionForTag(int tag)
	{
		// Only these tag values open a root section; any other value leaves the state unchanged.
		switch (tag)
		{
		case 42:
		case 20306:
		case 21330:
			this.PushSection(new LinkedName("ff1"));
			return;
		case 85:
			this.PushSection(new LinkedName("ff5"));
			break;
		default:
			return;
		}
	}

	/// <summary>
	/// An IFD entry takes 4 bytes per item, so count 3 gives 12. SHORT returns true with size 0,
	/// and any other kind returns false.
	/// </summary>
	internal bool TryComputeSize(int tag, FieldKind3 kind, uint count, out long size)
	{
		size = 0L;
		if (kind == FieldKind3.IFD)
		{
			size = 4L * count;
			return true;
		}
		return kind == FieldKind3.SHORT;
	}

	internal bool TryEnterSubSection(int tag)
	{
		// Tag 330 opens ff2 whatever the current section is, and it is checked before current is
		// read.
		if (tag == 330)
		{
			this.PushSection(new LinkedName("ff2"));
			return true;
		}
		if (this.current.GetText() == "ff1" || this.current.GetText() == "ff5")
		{
			if (tag == 34665)
			{
				this.PushSection(new LinkedName("ff2"));
				return true;
			}
			if (tag == 34853)
			{
				this.PushSection(new LinkedName(StringResolver.Decode(-75627144)));
				return true;
			}
		}
		else if (this.current.GetText() == "ff2")
		{
			if (tag == 40965)
			{
				this.PushSection(new LinkedName("ff8"));
				return true;
			}
		}
		else if (this.current.GetText() == "ff9")
		{
			switch (tag)
			{
			case 8208:
				this.PushSection(new LinkedName("ffe"));
				return true;
			case 8224:
				this.PushSection(new LinkedName("ffi"));
				return true;
			case 8240:
				this.PushSection(new LinkedName("ffk"));
				return true;
			case 8241:
				this.PushSection(new LinkedName("ffm"));
				return true;
			case 8256:
				this.PushSection(new LinkedName("ffn"));
				return true;
			case 8272:
				this.PushSection(new LinkedName("ffq"));
				return true;
			case 12288:
				this.PushSection(new LinkedName("ffs"));
				return true;
			// Tag 16384 inside ff9 opens another ff9, so these sections can nest repeatedly.
			case 16384:
				this.PushSection(new LinkedName("ff9"));
				return true;
			}
		}
		return false;
	}

	private bool IsKnownTag(LinkedName section, int tag)
	{
		int num = tag;
		// Tag 50341 is accepted in any section, and 3584 only in the sections listed.
		if (num == 50341)
		{
			return true;
		}
		if (num != 3584)
		{
			return false;
		}
		if (section.GetText() == "ffb" || section.GetText() == "ffj" || section.GetText() == StringResolver.Decode(-75627991) || section.GetText() == "ff9" || section.GetText() == "ffc" || section.GetText() == "ffp" || section.GetText() == "ffl" || section.GetText() == "ffd" || section.GetText() == "ffu")
		{
			return true;
		}
		return false;
	}

	internal void ReadTag(int offset, ICollection<int> processedOffsets, BinaryReaderBase reader, int tag, int byteCount)
	{
		// Entries with a zero tag or no data are ignored.
		if (tag == 0 || byteCount == 0)
		{
			return;
		}
		if (tag == 37500 && this.current.GetText() == "ff2")
		{
			return;
		}
		// This tag is skipped only when its first signed byte at offset is 28.
		if (tag == 33723 && this.current.GetText() == "ff1" && reader.ReadSByte(offset) == 28)
		{
			return;
		}
		if (tag == 34377 && this.current.GetText() == "ff1")
		{
			return;
		}
		if (tag == 34675)
		{
			this.sections.Add(new LinkedName("ffr"));
		}
		else if (tag == 700 && (this.current.GetText() == "ff1" || this.current.GetText() == "ff2"))
		{
			byte[] array = reader.ReadNullTerminated(offset, byteCount);
			// The stream is created on first use, so several such tags in ff1 or ff2 append to
			// each other.
			if (this.dataStream == null)
			{
				this.dataStream = new MemoryStream();
			}
			this.dataStream.Write(array, 0, array.Length);
			this.sections.Add(new LinkedName("ffg"));
		}
		else if (this.IsKnownTag(this.current, tag))
		{
			this.sections.Add(new LinkedName("fff"));
		}
		else if (this.current.GetText() == "ff9")
		{
			switch (tag)
			{
			case 8208:
				this.PushSection(new LinkedName("ffe"));
				// The section is pushed before the nested directory at offset is read, so entries
				// read there see it as current.
				TiffDirectoryReader.rop(this, reader, processedOffsets, offset);
				break;
			case 8224:
				this.PushSection(new LinkedName("ffi"));
				TiffDirectoryReader.rop(this, reader, processedOffsets, offset);
				break;
			case 8240:
				this.PushSection(new LinkedName("ffk"));
				TiffDirectoryReader.rop(this, reader, processedOffsets, offset);
				break;
			case 8241:
				this.PushSection(new LinkedName("ffm"));
				TiffDirectoryReader.rop(this, reader, processedOffsets, offset);
				break;
			case 8256:
				this.PushSection(new LinkedName("ffn"));
				TiffDirectoryReader.rop(this, reader, processedOffsets, offset);
				break;
			case 8272:
				this.PushSection(new LinkedName("ffq"));
				TiffDirectoryReader.rop(this, reader, processedOffsets, offset);
				break;
			case 12288:
				this.PushSection(new LinkedName("ffs"));
				TiffDirectoryReader.rop(this, reader, processedOffsets, offset);
				break;
			case 16384:
				this.PushSection(new LinkedName("ff9"));
				TiffDirectoryReader.rop(this, reader, processedOffsets, offset);
				break;
			}
		}
		// This runs after the chain above rather than as part of it, so it checks current as it
		// stands after any push.
		if (this.current.GetText() == "ff5")
		{
			switch (tag)
			{
			case 19:
				this.sections.Add(new LinkedName("ffh"));
				break;
			case 39:
				this.sections.Add(new LinkedName("fft"));
				break;
			case 281:
				this.sections.Add(new LinkedName(StringResolver.Decode(-75627662)));
				break;
			}
		}
		if (tag == 46 && this.current.GetText() == "ff5")
		{
			// Replaces dataStream outright, discarding any bytes appended earlier from tag 700.
			this.dataStream = new JpegExifReader(new MemoryStream(reader.ReadBytes(offset, byteCount)), true).GetMemoryStream();
		}
	}

	private LinkedName current;

	/// <summary>
	/// Stays null until a tag 700 or tag 46 payload is read.
	/// </summary>
	private MemoryStream dataStream;

	/// <summary>
	/// Only PushSection adds to this stack, and it never takes anything off.
	/// </summary>
	private Stack<LinkedName> parents = new Stack<LinkedName>();

	private List<LinkedName> sections = new List<LinkedName>();
}
