/*
 * Base reader for a font table that lives in an EndianReader at baseOffset. Load reads the header,
 * builds a NameIndex and an OffsetTable at their offsets, and turns each item of the entry list
 * into a ContextRule through the subclass's CreateEntry. The remaining helpers decode shared
 * layouts for subclass readers: offset arrays, integer lists, value pairs and tagged links. All of
 * them read from the current position of one shared reader, so each caller must seek and read in
 * the order the data is laid out.
 */
using System;
using System.Collections.Generic;
using System.IO;

abstract class BinaryTableReader
{
    EndianReader reader;
    int baseOffset;
    CmapTable2 metricsTable;
    IList<ContextRule> entries;
    NameIndex nameIndex;
    OffsetTable encodingTable;
    /// <summary>
    /// Source of glyph cells for GetGlyph.
    /// </summary>
    internal FontSubsetter2 glyphSource;

    /// <summary>
    /// Called by LoadEntries once per entry, with the entry's two leading uint16 values and its
    /// offsets already made absolute.
    /// </summary>
    internal abstract ContextRule CreateEntry(int first, int second, int[] offsets);

    protected internal BinaryTableReader(EndianReader reader, int baseOffset, CmapTable2 metricsTable, FontSubsetter2 glyphSource)
    {
        this.reader = reader;
        this.baseOffset = baseOffset;
        this.metricsTable = metricsTable;
        this.glyphSource = glyphSource;
    }

    internal OffsetTable GetEncodingTable()
    {
        return encodingTable;
    }

    internal void SetEncodingTable(OffsetTable value)
    {
        encodingTable = value;
    }

    internal IList<ContextRule> GetEntries()
    {
        return entries;
    }

    internal void SetEntries(IList<ContextRule> value)
    {
        entries = value;
    }

    internal EndianReader GetReader()
    {
        return reader;
    }

    internal void SetReader(EndianReader value)
    {
        reader = value;
    }

    internal int GetBaseOffset()
    {
        return baseOffset;
    }

    internal void SetBaseOffset(int value)
    {
        baseOffset = value;
    }

    internal CmapTable2 GetMetricsTable()
    {
        return metricsTable;
    }

    internal void SetMetricsTable(CmapTable2 value)
    {
        metricsTable = value;
    }

    /// <summary>
    /// Wraps the cell that FindGlyph returns for index into a new Glyph built from its flags, id
    /// and cluster.
    /// </summary>
    internal virtual Glyph GetGlyph(int index)
    {
        GlyphCell cell = glyphSource.FindGlyph(index, true);
        return new Glyph(cell.Flags, cell.GlyphId, (float)cell.Cluster);
    }

    /// <summary>
    /// Returns the entries whose indices the payloads list, one entry per index. Each index must be
    /// unique across all payloads, because Dictionary.Add throws on a repeat. Each index must also
    /// fall within the entries that Load built.
    /// </summary>
    internal virtual IList<ContextRule> CollectEntries(FontPayload[] payloads)
    {
        Dictionary<int, int> used = new Dictionary<int, int>();
        foreach (FontPayload payload in payloads)
        {
            foreach (int index in payload.GlyphWidths())
            {
                used.Add(index, 1);
            }
        }

        IList<ContextRule> result = new List<ContextRule>();
        foreach (KeyValuePair<int, int> pair in used)
        {
            result.Add(entries[pair.Key]);
        }
        return result;
    }

    /// <summary>
    /// Returns the head of the first segment whose text equals name under an ordinal,
    /// case-sensitive comparison. It returns null when name is null or nothing matches. nameIndex
    /// is set only by Load, so Load must run first.
    /// </summary>
    internal virtual Column FindByName(string name)
    {
        Column result = null;
        if (name != null)
        {
            foreach (Segment segment in nameIndex.jjl())
            {
                if (!name.Equals(segment.GetText()))
                    continue;
                result = segment.GetHead();
                break;
            }
        }
        return result;
    }

    /// <summary>
    /// Reads count uint16 values and makes each absolute by adding offset. A stored zero stays
    /// zero, marking a missing target. Example: offset 100 with stored values 0 and 8 gives 0 and
    /// 108.
    /// </summary>
    internal int[] ReadOffsets(int count, int offset)
    {
        int[] result = new int[count];
        for (int i = 0; i < count; i++)
        {
            int value = GetReader().ReadUInt16();
            result[i] = value == 0 ? value : value + offset;
        }
        return result;
    }

    /// <summary>
    /// Returns the raw uint16 values with nothing added.
    /// </summary>
    internal int[] ReadIndexArray(int count)
    {
        return ReadOffsets(count, 0);
    }

    /// <summary>
    /// Appends one list per offset, in order. Each read seeks, so the reader ends just after the
    /// last list.
    /// </summary>
    internal virtual void ReadIntSets(int[] offsets, IList<ICollection<int>> sets)
    {
        foreach (int offset in offsets)
        {
            sets.Add(new List<int>(ReadIntList(offset)));
        }
    }

    /// <summary>
    /// Seeks to offset and reads a format number. Format 1 is a count followed by that many values.
    /// Format 2 is a count of ranges, each expanded by AddRange. Any other format throws.
    /// </summary>
    internal IList<int> ReadIntList(int offset)
    {
        GetReader().SeekTo(offset);
        IList<int> result;
        int format = GetReader().ReadInt16();
        if (format == 1)
        {
            int count = GetReader().ReadInt16();
            result = new List<int>(count);
            for (int i = 0; i < count; i++)
            {
                int value = GetReader().ReadInt16();
                result.Add(value);
            }
        }
        else if (format == 2)
        {
            int rangeCount = GetReader().ReadInt16();
            result = new List<int>();
            for (int i = 0; i < rangeCount; i++)
            {
                AddRange(GetReader(), result);
            }
        }
        else
        {
            throw new Exception(string.Format(StringResolver.Decode(-75596870), format));
        }
        return result;
    }

    /// <summary>
    /// Reads a start, an end and a third value that is skipped, then adds every value from start to
    /// end inclusive. Example: 5 and 7 add 5, 6 and 7. An end below start adds nothing.
    /// </summary>
    void AddRange(EndianReader source, IList<int> result)
    {
        short start = source.ReadInt16();
        short end = source.ReadInt16();
        source.ReadInt16();
        for (int i = start; i <= end; i++)
        {
            result.Add(i);
        }
    }

    /// <summary>
    /// Each pair is two uint16 values read in order, the first into jjn and the second into jjo.
    /// </summary>
    internal virtual Node2[] ReadNodePairs(int count)
    {
        Node2[] result = new Node2[count];
        for (int i = 0; i < count; i++)
        {
            Node2 node = default(Node2);
            node.jjn = GetReader().ReadUInt16();
            node.jjo = GetReader().ReadUInt16();
            result[i] = node;
        }
        return result;
    }

    /// <summary>
    /// Reads a count, then for each entry a 4-byte string and a uint16 made absolute by adding
    /// offset. Unlike ReadOffsets, a stored zero also gets offset added.
    /// </summary>
    internal virtual GlyphEntry[] ReadLinks(int offset)
    {
        int count = GetReader().ReadUInt16();
        GlyphEntry[] result = new GlyphEntry[count];
        for (int i = 0; i < count; i++)
        {
            GlyphEntry entry = default(GlyphEntry);
            entry.jij = GetReader().ReadUtf8String(4);
            entry.jik = GetReader().ReadUInt16() + offset;
            result[i] = entry;
        }
        return result;
    }

    /// <summary>
    /// The header at baseOffset holds a 32-bit value that is skipped, then offsets to the name
    /// index, the encoding table and the entry list, each relative to baseOffset. An IOException is
    /// wrapped in a new Exception that keeps the original as its inner exception; other exceptions
    /// pass through unchanged.
    /// </summary>
    internal void Load()
    {
        try
        {
            GetReader().SeekTo(GetBaseOffset());
            GetReader().ReadInt32();
            ushort nameOffset = GetReader().ReadUInt16();
            ushort encodingOffset = GetReader().ReadUInt16();
            ushort entriesOffset = GetReader().ReadUInt16();
            nameIndex = new NameIndex(this, GetBaseOffset() + nameOffset);
            encodingTable = new OffsetTable(this, GetBaseOffset() + encodingOffset);
            LoadEntries(GetBaseOffset() + entriesOffset);
        }
        catch (IOException ex)
        {
            throw new Exception(StringResolver.Decode(-75596992), ex);
        }
    }

    /// <summary>
    /// Replaces entries. Entry offsets are relative to the start of the list, and each entry's own
    /// offsets are relative to that entry's start.
    /// </summary>
    void LoadEntries(int offset)
    {
        entries = new List<ContextRule>();
        GetReader().SeekTo(offset);
        int count = GetReader().ReadUInt16();
        // ReadOffsets is evaluated once, before the loop starts, so all entry offsets are read
        // before the first seek moves the reader away.
        foreach (int entryOffset in ReadOffsets(count, offset))
        {
            GetReader().SeekTo(entryOffset);
            int first = GetReader().ReadUInt16();
            int second = GetReader().ReadUInt16();
            int offsetCount = GetReader().ReadUInt16();
            int[] entryOffsets = ReadOffsets(offsetCount, entryOffset);
            entries.Add(CreateEntry(first, second, entryOffsets));
        }
    }
}
