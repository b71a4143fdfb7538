/*
 * Turns big-endian font-table fields into glyph-positioning objects, with coordinates rescaled
 * from font design units to a 1000-unit em. The readers that take an offset first collect every
 * offset in a list and then seek to each one in turn, because ReadSamplePair moves the shared
 * reader. In ReadOffsetInts, a zero offset means "absent": it stays zero, and ReadSamplePair turns
 * it into null. The grouped readers store flat offset lists and cut them into rows of groupSize.
 */
using System.Collections.Generic;

internal sealed partial class StreamReaders
{
	/// <summary>
	/// Adds every value from start through end, both included, so 5 and 7 give 5, 6, 7; if end is
	/// below start nothing is added. The third 16-bit field is read only to move past it.
	/// </summary>
	private static void ReadRange(ByteStreamReader reader, IList<int> values)
	{
		int start = reader.ReadUInt16();
		int end = reader.ReadUInt16();
		reader.ReadInt16();
		for (int i = start; i <= end; i = checked(i + 1))
		{
			values.Add(i);
		}
	}

	/// <summary>
	/// A nonzero entry becomes an absolute position by adding the base, so 0x20 with offset 100
	/// gives 132.
	/// </summary>
	public static int[] ReadOffsetInts(ByteStreamReader reader, int count, int offset)
	{
		int[] array = new int[count];
		for (int i = 0; i < count; i = checked(i + 1))
		{
			int num = reader.ReadUInt16();
			array[i] = ((num != 0) ? (num + offset) : num);
		}
		return array;
	}

	public static int[] ReadInts(ByteStreamReader reader, int count)
	{
		return ReadOffsetInts(reader, count, 0);
	}

	public static void ReadHashSets(ByteStreamReader reader, int[] codes, IList<ICollection<int>> sets)
	{
		int[] array = codes;
		foreach (int glyphCode in array)
		{
			sets.Add(new HashSet<int>(ReadIndexSet(reader, glyphCode)));
		}
	}

	/// <summary>
	/// Flag bits 1, 2, 4 and 8 select X placement, Y placement, X advance and Y advance, read in
	/// that order; each is scaled as value*1000/unitsPerEm, so 512 at 2048 units gives 250, and
	/// -100 gives -48 because integer division truncates toward zero.
	/// </summary>
	public static TimeSpanRecord ReadStats(ISampleSource source, int flags)
	{
		TimeSpanRecord record = new TimeSpanRecord();
		if ((flags & 1) != 0)
		{
			record.XPlacement = checked(source.Reader.ReadInt16() * 1000 / source.GetUnitsPerEm());
		}
		if ((flags & 2) != 0)
		{
			record.YPlacement = checked(source.Reader.ReadInt16() * 1000 / source.GetUnitsPerEm());
		}
		if ((flags & 4) != 0)
		{
			record.XAdvance = checked(source.Reader.ReadInt16() * 1000 / source.GetUnitsPerEm());
		}
		if ((flags & 8) != 0)
		{
			record.YAdvance = checked(source.Reader.ReadInt16() * 1000 / source.GetUnitsPerEm());
		}
		// Fields for bits 0x10 to 0x80 are not kept, but their two bytes each must still be
		// skipped so the reader ends just past the record.
		if ((flags & 0x10) != 0)
		{
			source.Reader.Skip(2L);
		}
		if ((flags & 0x20) != 0)
		{
			source.Reader.Skip(2L);
		}
		if ((flags & 0x40) != 0)
		{
			source.Reader.Skip(2L);
		}
		if ((flags & 0x80) != 0)
		{
			source.Reader.Skip(2L);
		}
		return record;
	}

	public static GridPoint ReadSamplePair(ISampleSource source, int offset)
	{
		if (offset == 0)
		{
			return null;
		}
		source.Reader.Seek(offset);
		// The leading format word is read only to reach the coordinates.
		source.Reader.ReadUInt16();
		GridPoint point = new GridPoint();
		point.X = checked(source.Reader.ReadInt16() * 1000 / source.GetUnitsPerEm());
		point.Y = checked(source.Reader.ReadInt16() * 1000 / source.GetUnitsPerEm());
		return point;
	}

	public static IList<RangeEntry> ReadSegments(ISampleSource source, int offset)
	{
		source.Reader.Seek(offset);
		int count = source.Reader.ReadUInt16();
		int[] values = new int[count];
		int[] offsets = new int[count];
		// All pairs are read before any point, since ReadSamplePair seeks away from this list.
		for (int i = 0; i < count; i = checked(i + 1))
		{
			values[i] = source.Reader.ReadUInt16();
			int relative = source.Reader.ReadUInt16();
			offsets[i] = checked(offset + relative);
		}
		List<RangeEntry> list = new List<RangeEntry>();
		for (int j = 0; j < count; j = checked(j + 1))
		{
			RangeEntry entry = new RangeEntry();
			entry.Index = values[j];
			entry.Point = ReadSamplePair(source, offsets[j]);
			list.Add(entry);
		}
		return list;
	}

	public static Extent[] ReadIndexPairs(ByteStreamReader reader, int count)
	{
		Extent[] array = new Extent[count];
		for (int i = 0; i < count; i = checked(i + 1))
		{
			Extent extent = new Extent();
			extent.Start = reader.ReadUInt16();
			extent.End = reader.ReadUInt16();
			array[i] = extent;
		}
		return array;
	}

	public static Bounds[] ReadRangePairs(ByteStreamReader reader, int count)
	{
		Bounds[] array = new Bounds[count];
		for (int i = 0; i < count; i = checked(i + 1))
		{
			Bounds bounds = new Bounds();
			bounds.Low = reader.ReadUInt16();
			bounds.High = reader.ReadUInt16();
			array[i] = bounds;
		}
		return array;
	}

	/// <summary>
	/// Fills the half-open range [start, end) of offsets, so the result has end - start entries.
	/// </summary>
	public static GridPoint[] ReadSampleRow(ISampleSource source, int[] offsets, int start, int end)
	{
		GridPoint[] array = new GridPoint[checked(end - start)];
		for (int i = start; i < end; i = checked(i + 1))
		{
			array[i - start] = ReadSamplePair(source, offsets[i]);
		}
		return array;
	}

	public static IList<GridPoint[]> ReadSampleGroups(ISampleSource source, int groupSize, int offset)
	{
		int position = 0;
		IList<GridPoint[]> list = new List<GridPoint[]>();
		source.Reader.Seek(offset);
		int count = source.Reader.ReadUInt16();
		// For count 2 and groupSize 3, six offsets are read and split into rows [0,3) and [3,6).
		int[] array = ReadOffsetInts(source.Reader, checked(count * groupSize), offset);
		for (int i = 0; i < count; i = checked(i + 1))
		{
			int next = checked(position + groupSize);
			list.Add(ReadSampleRow(source, array, position, next));
			position = next;
		}
		return list;
	}

	public static IList<IList<GridPoint[]>> ReadNestedSampleGroups(ISampleSource source, int groupSize, int offset)
	{
		IList<IList<GridPoint[]>> list = new List<IList<GridPoint[]>>();
		source.Reader.Seek(offset);
		int count = source.Reader.ReadUInt16();
		int[] array = ReadOffsetInts(source.Reader, count, offset);
		for (int i = 0; i < count; i = checked(i + 1))
		{
			int groupOffset = array[i];
			IList<GridPoint[]> group = new List<GridPoint[]>();
			source.Reader.Seek(groupOffset);
			int rowCount = source.Reader.ReadUInt16();
			// Offsets inside a group are relative to that group's own position, not to the outer
			// table.
			int[] values = ReadOffsetInts(source.Reader, checked(groupSize * rowCount), groupOffset);
			int position = 0;
			for (int j = 0; j < rowCount; j = checked(j + 1))
			{
				int next = checked(position + groupSize);
				group.Add(ReadSampleRow(source, values, position, next));
				position = next;
			}
			list.Add(group);
		}
		return list;
	}
}
