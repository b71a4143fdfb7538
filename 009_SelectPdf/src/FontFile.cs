/*
 * Reads a TrueType/OpenType font file whose table directory is parsed once at construction, then
 * loads each table on first request. Every table load saves the shared source position, seeks to
 * the table's offset, reads, and restores the position, so callers never see the cursor move.
 * tableRecords is filled by Initialize and must exist before any getter runs. Glyph outlines are
 * located through the glyph locator plus the glyph table record and cached per glyph index.
 */
using System.Runtime.CompilerServices;
using System.Collections.Generic;
using System.IO;

internal sealed partial class FontFile : FontBase2
{
    /// <summary>
    /// Caches LayoutItem objects by glyph index. Entries are only added after a successful read, so
    /// glyphs with no outline are rebuilt on every call.
    /// </summary>
    private Dictionary<ushort, LayoutItem> entryCache;

    private TableDirectory dataBlock;

    private ChannelTable footerBlock;

    private ValueRuleSet linkBlock;

    private TableDirectory2 directoryTable;

    /// <summary>
    /// Maps each table tag (the record's first value) to its directory record. The third value is
    /// used as the table's offset and the fourth as its length.
    /// </summary>
    private Dictionary<uint, UintQuad> tableRecords;

    private OffsetTable2 glyphLocator;

    private IndexedScale maxpTable;

    private PackedRecord styleRecord;

    private MetricsRecord headerBlock;

    private StructureNode nameNode;

    private CodeReader codeReader;

    private ItemProperty fontProperty;

    private FormatState directory;

    /// <summary>
    /// Added to every record offset before seeking. The constructor sets it to zero before
    /// Initialize reads the directory.
    /// </summary>
    private long tableBase;

    public FontFile(BinaryPacketReader reader)
    :
    base(reader)
    {
        // SetTableBase must run before Initialize, because table loads add the base to record
        // offsets.
        SetTableBase(0L);
        Initialize();
    }

    internal override PathKind GetStorageKind()
    {
        // Returns OpenType when the directory's IsEnabled flag is set and TrueType otherwise.
        // GetPlaceholder tests the same flag.
        if (GetDirectory().IsEnabled())
        {
            return PathKind.OpenType;
        }
        return PathKind.TrueType;
    }

    internal override TableDirectory GetDataBlock()
    {
        // Lazy load: the table object is created and read on the first call and reused afterwards.
        // If its tag is missing from tableRecords, LoadTable leaves it unread and it is still
        // cached.
        if (dataBlock == null)
        {
            dataBlock = new TableDirectory(this);
            LoadTable(dataBlock);
        }
        return dataBlock;
    }

    internal override ChannelTable GetFooterBlock()
    {
        if (footerBlock == null)
        {
            footerBlock = new ChannelTable(this);
            LoadTable(footerBlock);
        }
        return footerBlock;
    }

    internal override ValueRuleSet GetLinkBlock()
    {
        if (linkBlock == null)
        {
            linkBlock = new ValueRuleSet(this);
            LoadTable(linkBlock);
        }
        return linkBlock;
    }

    internal override TableDirectory2 __ndac1403f03c569936cb1f5cd()
    {
        if (directoryTable == null)
        {
            directoryTable = new TableDirectory2(this);
            LoadTable(directoryTable);
        }
        return directoryTable;
    }

    internal override PackedRecord __nb278072b68defe6c595c267d()
    {
        if (styleRecord == null)
        {
            styleRecord = new PackedRecord(this);
            LoadTable(styleRecord);
        }
        return styleRecord;
    }

    internal override MetricsRecord GetHeaderBlock()
    {
        if (headerBlock == null)
        {
            headerBlock = new MetricsRecord(this);
            LoadTable(headerBlock);
        }
        return headerBlock;
    }

    internal OffsetTable2 GetGlyphLocator()
    {
        if (glyphLocator == null)
        {
            glyphLocator = new OffsetTable2(this);
            LoadTable(glyphLocator);
        }
        return glyphLocator;
    }

    internal IndexedScale GetMaxpTable()
    {
        if (maxpTable == null)
        {
            maxpTable = new IndexedScale(this);
            LoadTable(maxpTable);
        }
        return maxpTable;
    }

    internal Dictionary<uint, UintQuad> GetTableRecords()
    {
        return tableRecords;
    }

    internal FormatState GetDirectory()
    {
        return directory;
    }

    private void SetDirectory(FormatState value)
    {
        directory = value;
    }

    internal override ushort GetFlags()
    {
        // Reads the value from the lazily loaded maxp-like table, so the first call triggers that
        // table's load.
        return GetMaxpTable().GetIndex();
    }

    internal long GetTableBase()
    {
        return tableBase;
    }

    internal void SetTableBase(long value)
    {
        tableBase = value;
    }

    public override string GetFamilyName()
    {
        return akpb().GetDisplayName();
    }

    public override bool IsBoldStyle()
    {
        return __nb278072b68defe6c595c267d().IsHidden();
    }

    public override bool IsItalicStyle()
    {
        return __nb278072b68defe6c595c267d().IsLocked();
    }

    internal override ItemProperty GetPlaceholder()
    {
        // Only fonts with the directory flag set carry this property. Others return null and never
        // touch the source.
        if (!GetDirectory().IsEnabled())
        {
            return null;
        }
        if (fontProperty == null)
        {
            fontProperty = LoadFontProperty();
        }
        return fontProperty;
    }

    private void LoadTable<T>(T table)
    where T : NativeHandleBase
    {
        UintQuad record;

        // A missing tag is not an error: the table object is returned to its caller without any
        // data read into it.
        if (!tableRecords.TryGetValue(table.GetHandle(), out record))
        {
            return;
        }
        long offset = GetTableBase() + record.GetThirdValue();
        // Pushing before the seek and popping after the read keeps the shared reader's position
        // unchanged for whoever called in.
        GetSource().PushPosition();
        GetSource().Seek(offset, SeekOrigin.Begin);
        table.ReadFrom(GetSource());
        table.zdy(offset);
        GetSource().PopPosition();
    }

    /// <summary>
    /// Works like LoadTable, but the factory builds the object from the positioned source and
    /// default(T) is returned when the tag is absent.
    /// </summary>
    private T LoadTableByTag<T>(uint tag, ItemFactory<T> factory)
    where T : NativeHandleBase
    {
        UintQuad record;

        if (!tableRecords.TryGetValue(tag, out record))
        {
            return default(T);
        }
        GetSource().PushPosition();
        long offset = GetTableBase() + record.GetThirdValue();
        GetSource().Seek(offset, SeekOrigin.Begin);
        T table = factory(this, GetSource());
        table.zdy(offset);
        GetSource().PopPosition();
        return table;
    }

    /// <summary>
    /// Estimates a table's length as the distance to the nearest table that starts after it, or to
    /// the end of the source if none does. Example: tables at 100, 400 and 900 in a 1200-byte
    /// source; for the table at 400, length starts at 800, then the distance 500 to the table at
    /// 900 replaces it. The table's own distance of 0 and the negative distance are ignored. Throws
    /// KeyNotFoundException if the tag is absent.
    /// </summary>
    private int GetTableLength(uint tag)
    {
        UintQuad record = tableRecords[tag];
        int length = (int)(GetSource().GetLength() - record.GetThirdValue());

        foreach (UintQuad other in tableRecords.Values)
        {
            int distance = (int)(other.GetThirdValue() - record.GetThirdValue());
            if (distance > 0 && distance < length)
            {
                length = distance;
            }
        }
        return length;
    }

    /// <summary>
    /// Copies the raw bytes of the HashKey002 table into a new array and parses them with a
    /// separate FontFile2. The result is cached by GetPlaceholder.
    /// </summary>
    private ItemProperty LoadFontProperty()
    {
        int length = GetTableLength(KeyTable.HashKey002);
        byte[] data = new byte[length];
        GetSource().PushPosition();
        long offset = GetTableBase() + tableRecords[KeyTable.HashKey002].GetThirdValue();
        GetSource().Seek(offset, SeekOrigin.Begin);
        GetSource().ReadBytes(data, length);
        GetSource().PopPosition();
        FontFile2 fontData = new FontFile2(data);
        return fontData.GetFontTable();
    }

    private void ReadTableRecords()
    {
        tableRecords = new Dictionary<uint, UintQuad>();

        // Reads GetLevel() records straight after the directory header. If two records share a
        // tag, the later one replaces the earlier.
        for (int index = 0; index < GetDirectory().GetLevel(); index++)
        {
            UintQuad record = new UintQuad();
            record.ReadFrom(GetSource());
            tableRecords[record.GetFirstValue()] = record;
        }
    }

    /// <summary>
    /// Order matters here: the directory header must be read first because it gives the record
    /// count, and the source must sit right after it when ReadTableRecords starts.
    /// </summary>
    private void Initialize()
    {
        SetDirectory(new FormatState());
        GetDirectory().ApplyFrom(GetSource());
        ReadTableRecords();
        entryCache = new Dictionary<ushort, LayoutItem>();
    }

    internal override LayoutItem CreateEntry(ushort glyphIndex)
    {
        LayoutItem entry;

        // Only a cache miss touches the source.
        if (!entryCache.TryGetValue(glyphIndex, out entry))
        {
            long offset = GetGlyphLocator().GetOffset(glyphIndex);
            UintQuad glyphRecord;
            tableRecords.TryGetValue(KeyTable.HashKey004, out glyphRecord);
            // Returns an uncached, empty LayoutItem in three cases: the locator reports -1, there
            // is no HashKey004 record, or the offset reaches the record's fourth value.
            if (offset == -1L || glyphRecord == null || offset >= glyphRecord.GetFourthValue())
            {
                return new LayoutItem(this, glyphIndex);
            }
            // The locator offset is relative to the glyph table, so the table's start is added.
            // Unlike LoadTable, tableBase is not added here.
            offset += glyphRecord.GetThirdValue();
            GetSource().PushPosition();
            GetSource().Seek(offset, SeekOrigin.Begin);
            entry = LayoutItem.Create(this, glyphIndex);
            GetSource().PopPosition();
            entryCache[glyphIndex] = entry;
        }
        return entry;
    }
}
