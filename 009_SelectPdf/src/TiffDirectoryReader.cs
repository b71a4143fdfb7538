/// <summary>
/// Walks a TIFF-style directory structure and feeds its entries to an ImageMetadataReader,
/// returning the data stream that reader collects. Filter reads the byte-order marker, the header
/// tag and the first directory offset. ProcessDirectory then reads each 12-byte entry, follows
/// sub-directory pointers and the next-directory link recursively, and hands every other entry to
/// the writer. A shared list of visited positions stops cycles.
/// </summary>
internal sealed class TiffDirectoryReader : IStreamProvider2
{
	private BinaryReaderBase source;

	internal TiffDirectoryReader(System.IO.Stream sourceStream)
	{
		source = new StreamBackedBuffer(sourceStream);
	}

	public System.IO.MemoryStream Filter()
	{
		ImageMetadataReader writer = new ImageMetadataReader();
		short byteOrder = source.ReadInt16(0);
		switch (byteOrder)
		{
		case 19789:
			source = source.WithEndian(true);
			break;
		case 18761:
			source = source.WithEndian(false);
			break;
		}
		ushort marker = source.ReadUInt16(2);
		writer.EnterSectionForTag(marker);
		int firstOffset = source.ReadInt32(4);
		// An offset at or past the last byte is replaced by 8, the position just after the
		// eight-byte header.
		if (firstOffset >= source.Size() - 1)
		{
			firstOffset = 8;
		}
		System.Collections.Generic.List<int> processedIFDOffsets = new System.Collections.Generic.List<int>();
		ProcessDirectory(writer, source, processedIFDOffsets, firstOffset);
		return writer.GetDataStream();
	}

	internal static void ProcessDirectory(ImageMetadataReader writer, BinaryReaderBase reader, System.Collections.Generic.ICollection<int> processedIFDOffsets, int offset)
	{
		int position = reader.Tell(offset);
		// A position is recorded before the range checks, so a directory that is reached again
		// returns at once.
		if (processedIFDOffsets.Contains(position))
		{
			return;
		}
		processedIFDOffsets.Add(position);
		if (offset < 0 || offset >= reader.Size())
		{
			return;
		}
		int entryCount = reader.ReadUInt16(offset);
		// A count above 255 with a zero low byte is taken as swapped byte order. For example,
		// 0x0300 becomes 3, and the flipped reader is used for this directory and everything it
		// reaches.
		if (entryCount > 255 && (entryCount & 0xFF) == 0)
		{
			entryCount >>= 8;
			reader = reader.WithEndian(!reader.IsLittleEndian());
		}
		// The count, the entries and the 4-byte next pointer must all fit. Three entries at offset
		// 8 need 2+36+4+8 = 50 bytes.
		if (2 + 12 * entryCount + 4 + offset > reader.Size())
		{
			return;
		}
		int failures = 0;
		for (int i = 0; i < entryCount; i++)
		{
			int entryOffset = EntryOffset(offset, i);
			int tag = reader.ReadUInt16(entryOffset);
			FieldKind3 kind = (FieldKind3)reader.ReadUInt16(entryOffset + 2);
			uint count = reader.ReadUInt32(entryOffset + 4);
			DataType3 dataType = DataType3.FromKind(kind);
			long itemLength;
			if (dataType != null)
			{
				itemLength = (long?)count * (long?)dataType.GetSize() ?? 0L;
			}
			else if (!writer.TryComputeSize(tag, kind, count, out itemLength))
			{
				failures++;
				// Up to five entries of unknown size are skipped; a sixth ends this directory,
				// including its next-directory link.
				if (failures <= 5)
				{
					continue;
				}
				return;
			}
			long valueOffset;
			// Values longer than four bytes are stored elsewhere, with their offset in the entry's
			// last four bytes. Shorter values sit inline at entry offset + 8.
			if (itemLength > 4)
			{
				valueOffset = reader.ReadUInt32(entryOffset + 8);
				if (valueOffset + itemLength > reader.Size())
				{
					continue;
				}
			}
			else
			{
				valueOffset = entryOffset + 8;
			}
			if (valueOffset < 0 || valueOffset > reader.Size() || itemLength < 0 || valueOffset + itemLength > reader.Size())
			{
				continue;
			}
			bool handled = false;
			// Only entries made of 4-byte items can hold sub-directory pointers. Each pointer
			// whose tag the writer accepts is followed recursively.
			if (itemLength == 4L * count)
			{
				for (int j = 0; j < count; j++)
				{
					if (writer.TryEnterSubSection(tag))
					{
						handled = true;
						uint subOffset = reader.ReadUInt32((int)valueOffset + j * 4);
						ProcessDirectory(writer, reader, processedIFDOffsets, (int)subOffset);
					}
				}
			}
			if (!handled)
			{
				writer.ReadTag((int)valueOffset, processedIFDOffsets, reader, tag, (int)itemLength);
			}
		}
		int nextPointerOffset = EntryOffset(offset, entryCount);
		int nextOffset = reader.ReadInt32(nextPointerOffset);
		if (nextOffset != 0)
		{
			// A next pointer past the end, or before this directory, ends the chain.
			if (nextOffset >= reader.Size() || nextOffset < offset)
			{
				return;
			}
			ProcessDirectory(writer, reader, processedIFDOffsets, nextOffset);
		}
	}

	private static int EntryOffset(int ifdEntry, int index)
	{
		return ifdEntry + 2 + 12 * index;
	}
}
