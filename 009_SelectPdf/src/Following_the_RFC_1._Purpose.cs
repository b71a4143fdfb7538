/*
 * Reads a font from a byte array: ParseFont checks the first four bytes for a single font or a
 * collection, then ReadTableDirectory fills per-slot checksum, offset and length arrays and a
 * slot-to-record map. The cmap, loca, hmtx, head and glyph data table objects are created lazily,
 * and each reads its data through ApplyTableReader, which moves the shared ByteReader3 to the
 * table and then back. The GetGlyphPath methods turn a character into a glyph index, fetch and
 * cache that glyph through GetGlyphByIndex, and append each contour to the shared Outline path,
 * scaled and with y flipped. A second cursor, readPosition, serves the class's own big-endian Read
 * methods, and the Write methods emit index tables into a MemoryStream.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.IO.Compression;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Drawing.Drawing2D;
using System.Drawing;

/// <summary>
/// Handles TrueType font data
/// </summary>
internal sealed class OpenTypeFontReader
{
    /// <summary>
    /// Table checksums per table slot and font
    /// </summary>
    protected internal int[][] Checksums;
    /// <summary>
    /// Table offsets per table slot and font
    /// </summary>
    protected internal int[][] Offsets;
    /// <summary>
    /// Table lengths per table slot and font
    /// </summary>
    protected internal int[][] Lengths;
    protected internal int[][] Extents;
    /// <summary>
    /// Byte array holding font binary data
    /// </summary>
    public byte[] FontData;
    /// <summary>
    /// Current table offset
    /// </summary>
    private int currentOffset;
    /// <summary>
    /// Index of the last requested table
    /// </summary>
    private int lastTableIndex;
    /// <summary>
    /// Set from a.Mode() by the GetGlyphPath methods; TryMapByteToGlyph uses its high byte, and
    /// both Write table methods emit it as their second value.
    /// </summary>
    private int glyphCount;
    /// <summary>
    /// Parallel arrays read together by WriteGlyphIndexTable, indexed from 0 to glyphEntryCount -
    /// 1, so each must hold at least glyphEntryCount entries.
    /// </summary>
    private ushort[] contourCounts;
    private ushort[] glyphIds;
    private short[] xMins;
    private ushort[] reservedCounts;
    /// <summary>
    /// Emitted in order by WriteShortIndexTable, preceded by its length.
    /// </summary>
    private ushort[] glyphIndexes;
    /// <summary>
    /// Entry count for WriteGlyphIndexTable; glyphIndexLists must also hold this many lists.
    /// </summary>
    private ushort glyphEntryCount;
    private int reservedValue;
    /// <summary>
    /// Table tags in the order they were read
    /// </summary>
    protected internal System.Collections.Generic.List<string> tableTags = new System.Collections.Generic.List<string>();
    /// <summary>
    /// Every directory record in read order, duplicates included; for a collection it gathers the
    /// records of all fonts.
    /// </summary>
    internal System.Collections.Generic.List<TableRecord> tableRecords = new System.Collections.Generic.List<TableRecord>();
    /// <summary>
    /// Maps a table slot to its record; a repeated tag replaces the earlier record, and in a
    /// collection the last font read wins, since the key is the slot alone.
    /// </summary>
    internal System.Collections.Generic.Dictionary<int, TableRecord> recordsByIndex = new System.Collections.Generic.Dictionary<int, TableRecord>();
    private System.Collections.Generic.List<ushort[]> glyphIndexLists = new System.Collections.Generic.List<ushort[]>();
    private uint[] contourEndIndices;
    /// <summary>
    /// MemoryStream the index tables are written to
    /// </summary>
    private MemoryStream outputStream = new MemoryStream();
    /// <summary>
    /// These table objects start null and are built on first request by their getters, which is why
    /// callers should use the getters.
    /// </summary>
    private ChunkRecord cmapTable;
    private HeaderRecord headTable;
    private LocaTable locaTable;
    private ResourceTable hmtxTable;
    private ByteReader3 reader;
    private PathNode glyphData;
    /// <summary>
    /// Cache of the glyphs already read
    /// </summary>
    private Dictionary<ushort, PathNode> glyphCache = new Dictionary<ushort, PathNode>();
    /// <summary>
    /// Set to true only by the byte-array constructor; SetReading can change it afterwards.
    /// </summary>
    private bool isReading;
    private bool useCmap = true;
    /// <summary>
    /// Shared path that each GetGlyphPath method replaces and BuildContourPath appends to, so
    /// BuildContourPath called alone adds to whatever path is current.
    /// </summary>
    public GraphicsPath Outline;
    /// <summary>
    /// Font format: 1 for 'OTTO', 3 for a 'ttcf' collection
    /// </summary>
    protected internal int formatVersion = 2;
    /// <summary>
    /// Column of the per-slot arrays being filled or read; ParseFont resets it to 0 after a
    /// collection, so lookups then use the first font.
    /// </summary>
    public int currentTable;
    /// <summary>
    /// Number of tables in the table directory
    /// </summary>
    protected internal int numTables = 11;
    /// <summary>
    /// These three and numTables hold the defaults until ReadTableDirectory overwrites them with
    /// the values in the directory header.
    /// </summary>
    protected internal int searchRange = 128;
    protected internal int entrySelector = 3;
    protected internal int rangeShift = 48;
    /// <summary>
    /// Number of fonts: 1 for a single font, read from the header for a collection; it sizes the
    /// second dimension of the per-slot arrays.
    /// </summary>
    internal int tableCount = 1;
    private ushort reservedShort;
    public int pendingCount;

    public List<VertexPoint[]> OutlineContours;

    /// <summary>
    /// Cursor for this class's own ReadByte, ReadInt32 and similar methods; it is separate from the
    /// position of the ByteReader3 that GetReader returns.
    /// </summary>
    internal int readPosition;
    private JaggedArrayFactory arrayFactory = new JaggedArrayFactory();
    /// <summary>
    /// Number of table slots
    /// </summary>
    protected internal int slotCount = 37;
    /// <summary>
    /// The reader is created once, over whatever FontData holds at the first call; later assigning
    /// FontData does not replace it.
    /// </summary>
    public ByteReader3 GetReader()
    {
        if (reader == null)
            reader = new ByteReader3(FontData);
        return reader;
    }
    /// <summary>
    /// Constructor for font binary data
    /// </summary>
    /// <param name="a">The font binary data</param>
    public OpenTypeFontReader(byte[] a)
    {
        // Parsing runs at once, so an InvalidDataException for a bad collection count, or any read
        // error, comes out of the constructor.
        isReading = true;
        useCmap = true;

        FontData = a;
        ParseFont();
    }
    /// <summary>
    /// Leaves FontData and the per-slot arrays null, so table and glyph lookups need FontData set
    /// first.
    /// </summary>
    public OpenTypeFontReader() { }
    public bool IsReading() => isReading;

    public void SetReading(bool a) => isReading = a;

    /// <summary>
    /// Full binary data of the Font
    /// </summary>
    public byte[] GetFontData() => FontData;

    public ChunkRecord GetCmapTable()
    {
        if (cmapTable == null)
        {
            cmapTable = new ChunkRecord(this);
            ApplyTableReader(cmapTable);
        }
        return cmapTable;
    }

    public LocaTable GetLocaTable()
    {
        if (locaTable == null)
        {
            locaTable = new LocaTable(this);
            ApplyTableReader(locaTable);
        }
        return locaTable;
    }

    public ResourceTable GetHmtxTable()
    {
        if (hmtxTable == null)
        {
            hmtxTable = new ResourceTable(this);
            ApplyTableReader(hmtxTable);
        }
        return hmtxTable;
    }
    public HeaderRecord GetHeadTable()
    {
        if (headTable == null)
        {
            headTable = new HeaderRecord(this);
            ApplyTableReader(headTable);
        }
        return headTable;
    }
    public ResourceTable PeekHmtxTable() => hmtxTable;
    internal List<ushort[]> GetGlyphIndexLists() => glyphIndexLists;

    internal void SetGlyphIndexLists(List<ushort[]> a) => glyphIndexLists = a;

    public PathNode GetGlyphData()
    {
        if (glyphData == null)
        {
            glyphData = new PathNode(this);
            ApplyTableReader(glyphData);
        }
        return glyphData;
    }

    public int GetGlyphCount() => glyphCount;

    public void SetGlyphCount(int a) => glyphCount = a;

    public int MapCharacterToGlyph() => GetCmapTable().GetFlags();
    /// <summary>
    /// Sets the current offset to the offset of the last requested table
    /// </summary>
    public int ReadCurrentOffset()
    {
        currentOffset = GetOffsetAt(lastTableIndex);
        return currentOffset;
    }

    /// <summary>
    /// Sets the current offset
    /// </summary>
    /// <param name="a"></param>
    public void SetCurrentOffset(int a)
    {
        currentOffset = a;
    }

    /// <summary>
    /// Reads the font header and the table directories
    /// </summary>
    private void ParseFont()
    {
        // Any signature other than the two checked keeps formatVersion at its default of 2 and is
        // read as a single font.
        int i, j;
        int k = GetReader().ReadInt32BigEndian();
        if (k == 0x4F54544F) //OTTO
        {
            formatVersion = 1;
        }
        else if (k == 0x74746366) //ttcf
        {
            formatVersion = 3;
        }

        // For a collection, the header version is skipped, then the font count and one 32-bit
        // offset per font are read.
        if (formatVersion == 3)
        {
            GetReader().ReadInt32BigEndian();
            tableCount = GetReader().ReadInt32BigEndian();
            // Each font offset takes four bytes, so a count above the remaining bytes divided by
            // 4, or a negative one, cannot be valid and is rejected before any array is sized by
            // it.
            if (tableCount < 0 || tableCount > (FontData.Length - GetReader().GetPosition()) / 4)
                throw new InvalidDataException("Invalid number of fonts in font collection.");
            // Each per-slot array gets slotCount rows of tableCount columns, one column per font.
            Checksums = arrayFactory.NewIntJagged(slotCount, tableCount);
            Offsets = arrayFactory.NewIntJagged(slotCount, tableCount);
            Lengths = arrayFactory.NewIntJagged(slotCount, tableCount);
            int[] y = new int[tableCount];
            for (i = 0; i < tableCount; i++)
            {
                currentTable = i;
                int v = GetReader().ReadInt32BigEndian();
                y[i] = v;
            }

            // Each font's directory is read into its own column: currentTable selects the column
            // and readPosition is set to that font's stored offset.
            for (j = 0; j < tableCount; j++)
            {
                currentTable = j;
                readPosition = y[j];
                GetReader().SetPosition(y[j]);

                k = GetReader().ReadInt32BigEndian();
                ReadTableDirectory();
            }

            currentTable = 0;
            return;
        }
        // A single font uses one column, so currentTable stays 0.
        Checksums = arrayFactory.NewIntJagged(slotCount, 1);
        Offsets = arrayFactory.NewIntJagged(slotCount, 1);
        Lengths = arrayFactory.NewIntJagged(slotCount, 1);

        ReadTableDirectory();
    }

    private void ReadTableDirectory()
    {
        // The header holds four 16-bit values; the records that follow are 16 bytes each: tag,
        // checksum, offset and length.
        numTables = GetReader().ReadInt16BigEndian();
        searchRange = GetReader().ReadInt16BigEndian();
        entrySelector = GetReader().ReadInt16BigEndian();
        rangeShift = GetReader().ReadInt16BigEndian();

        int i;
        for (int j = 0; j < numTables; j++)
        {
            // abkp receives the tag, abkq the checksum, abkr the offset and abks the length, in
            // that read order.
            TableRecord a = new TableRecord {
                abkp = GetReader().ReadTag(),
                abkq = GetReader().ReadInt32BigEndian(),
                abkr = GetReader().ReadInt32BigEndian(),
                abks = GetReader().ReadInt32BigEndian()
            };
            tableTags.Add(a.abkp);
            tableRecords.Add(a);

            // Tags GetTableIndex does not know return -1; they stay in tableTags and tableRecords
            // but get no slot.
            i = GetTableIndex(a.abkp);
            if (i != -1)
            {
                // Removing before Add keeps a repeated tag from throwing and lets the later record
                // win.
                if (recordsByIndex.ContainsKey(i))
                    recordsByIndex.Remove(i);
                recordsByIndex.Add(i, a);

                Checksums[i][currentTable] = a.abkq;
                Offsets[i][currentTable] = a.abkr;
                Lengths[i][currentTable] = a.abks;
            }
        }
    }
    /// <summary>
    /// Lets the given table read its data if the font contains that table.
    /// </summary>
    public void ApplyTableReader(SymbolLayout a)
    {
        if (recordsByIndex.TryGetValue(a.Width(), out TableRecord b))
        {
            // The reader position is saved and restored so a lazy table read in the middle of
            // another read does not move that read's position.
            int i = GetReader().GetPosition();
            GetReader().SetPosition(b.abkr);

            a.ApplyShape(GetReader());
            a.SetIndex(b.abkr);

            GetReader().SetPosition(i);
        }
    }

    /// <summary>
    /// Only the low byte of c is used, so U+0141 becomes 0x41. The byte is combined with the high
    /// byte of the glyph count, passed through a.Mode, and the resulting glyph's contours are
    /// appended to a fresh Outline.
    /// </summary>
    public GraphicsPath GetGlyphPath(Segment2 a, char c)
    {
        Outline = new GraphicsPath();
        // Must run before TryMapByteToGlyph, which reads the glyph count this call sets.
        SetGlyphCount((int)a.Mode());

        ushort ushActualCharacterCode = 0;

        byte[] create = new byte[1];
        create[0] = (byte)c;

        for (int i = 0; i < create.Length; i++)
        {
            byte bytCharogStr = create[i];

            if (TryMapByteToGlyph(bytCharogStr, out ushort ushCharCode))
            {
                ushActualCharacterCode = a.Mode(ushCharCode);
            }
            else
            {
                // A failed mapping falls back to glyph 0.
                ushActualCharacterCode = 0;
            }

        }


        PathNode bhsDes = GetGlyphByIndex(ushActualCharacterCode);
        // A glyph whose GetPathType() is 0 adds nothing, leaving an empty path.
        if (bhsDes.GetPathType() != 0)
        {
            foreach (VertexPoint[] p in bhsDes.GetLayers())
            {
                BuildContourPath(p, 100f);
            }
        }

        return Outline;
    }

    /// <summary>
    /// Like GetGlyphPath but without combining with the glyph count: the low byte of c goes
    /// straight to a.Mode.
    /// </summary>
    public GraphicsPath GetGlyphPathSimple(Segment2 a, char c)
    {
        Outline = new GraphicsPath();
        SetGlyphCount((int)a.Mode());

        ushort ushActualCharacterCode = 0;

        byte[] create = new byte[1];
        create[0] = (byte)c;

        for (int i = 0; i < create.Length; i++)
        {
            byte bytCharogStr = create[i];

            ushActualCharacterCode = a.Mode(bytCharogStr);
        }


        PathNode bhsDes = GetGlyphByIndex(ushActualCharacterCode);
        if (bhsDes.GetPathType() != 0)
        {
            foreach (VertexPoint[] p in bhsDes.GetLayers())
            {
                BuildContourPath(p, 100f);
            }
        }

        return Outline;
    }

    /// <summary>
    /// Get the glyph outline of a given character based on the embedded font that it has Glyphs Names
    /// </summary>
    internal GraphicsPath GetGlyphPathByVariant(Segment2 a, char c, bool e)
    {
        Outline = new GraphicsPath();
        SetGlyphCount((int)a.Mode());

        ushort ushActualCharacterCode = 0;

        byte[] create = new byte[1];
        create[0] = (byte)c;

        for (int i = 0; i < create.Length; i++)
        {
            byte bytCharogStr = create[i];
            // The returned value is not kept; the byte itself is used below.
            GetGlyphIndexFromByte(bytCharogStr);

            //Get Glyph Name from glyph proccesor and map to actualFont
            string glyphName = GetNameFromTable(bytCharogStr, (e) ? StringResolver.Decode(-75517404) : StringResolver.Decode(-75517411));

            byte test = ResourceTable2.GetExtended().IndexOf(glyphName);
            ushActualCharacterCode = a.Mode(test);
        }


        PathNode bhsDes = GetGlyphByIndex(ushActualCharacterCode);
        if (bhsDes.GetPathType() != 0)
        {
            foreach (VertexPoint[] p in bhsDes.GetLayers())
            {
                BuildContourPath(p, 100f);
            }
        }

        return Outline;
    }

    /// <summary>
    /// Get the glyph outline of a given character based on the embedded font
    /// </summary>
    public GraphicsPath GetGlyphPathFromNames(Segment2 a, char c, string[] e)
    {
        Outline = new GraphicsPath();
        SetGlyphCount((int)a.Mode());

        ushort ushActualCharacterCode = 0;

        byte[] bytes = new byte[1];
        bytes[0] = (byte)c;

        for (int i = 0; i < bytes.Length; i++)
        {
            byte bytCharogStr = bytes[i];
            GetGlyphIndexFromByte(bytCharogStr);

            //Get Glyph Name from glyph proccesor and map to actualFont
            string glyphName = GetNameFromTable(bytCharogStr, StringResolver.Decode(-75517404));

            string test2 = string.Empty;
            // A non-empty e must have an entry at the byte value, or the indexer throws
            // IndexOutOfRangeException.
            if (e != null && e.Length != 0)
                test2 = e[bytCharogStr];
            if (GlyphNameResolver.ContainsGlyph(test2)
                && test2 != null && test2 != string.Empty)
                ushActualCharacterCode = a.Mode((ushort)GlyphNameResolver.GetGlyphChar(test2));
            else if (GlyphNameResolver.ContainsGlyph(glyphName))
                ushActualCharacterCode = a.Mode((ushort)GlyphNameResolver.GetGlyphChar(glyphName));
        }

        PathNode bhsDes = GetGlyphByIndex(ushActualCharacterCode);
        if (bhsDes.GetPathType() != 0)
        {
            foreach (VertexPoint[] p in bhsDes.GetLayers())
            {
                BuildContourPath(p, 100f);
            }
        }

        return Outline;
    }

    /// <summary>
    /// Get the mapped name for a given character code from the given table.
    /// </summary>
    /// <param name="a">the actual character to be mapped</param>
    public string GetNameFromTable(byte a, string c)
    {
        string e = c;
        string[] i = ResourceTable2.ForCulture(e).CopyEntries();

        byte p = a;
        string s = i[p];

        return s;
    }




    /// <summary>
    /// Returns the byte unchanged, widened to ushort: 0x41 gives 65.
    /// </summary>
    public ushort GetGlyphIndexFromByte(byte a)
    {
        byte[] c = new byte[1];
        c[0] = a;
        return c[0];
    }
    /// <summary>
    /// Combines the glyph count's byte with the given byte to a glyph code.
    /// </summary>
    /// <returns></returns>
    private bool TryMapByteToGlyph(byte a, out ushort c)
    {
        c = 0;
        try
        {
            byte[] i;
            byte[] p;
            byte[] x = ToBigEndianBytes(GetGlyphCount());
            i = x;
            byte[] y = new byte[] { i[0], a };
            p = y;
            int s = ReadBigEndianInt(p);
            c = (ushort)s;
            return true;
        }
        catch
        {
            return false;
        }
    }

    /// <summary>
    /// Reads an int from a byte array
    /// first value is the most significant byte
    /// </summary>
    /// <param name="a"></param>
    /// <returns></returns>
    public int ReadBigEndianInt(byte[] a)
    {
        int c = 0;
        int e = a.Length;
        for (int i = 0; i < e; i++)
        {
            c |= e <= i ? 0 : (a[i] & 0xff);
            if (i < (e - 1))
                c <<= 8;
        }
        return c;
    }

    /// <summary>
    /// Returns the two low bytes of the value, most significant byte first
    /// </summary>
    /// <param name="a">The value</param>
    public byte[] ToBigEndianBytes(int a)
    {
        // BitConverter is little-endian on the usual hosts, so c[0] and c[1] are the low two
        // bytes; reversing them puts the higher one first, so 0x0123 gives {0x01, 0x23}.
        byte[] c = BitConverter.GetBytes(a);
        byte[] e = new byte[2] { c[0], c[1] };
        byte[] i = e;
        Array.Reverse(i);
        return e;
    }

    /// <summary>
    /// Only a zero count is replaced, so a count already set is kept.
    /// </summary>
    public void EnsureGlyphCount(Segment2 a)
    {
        if (glyphCount == 0)
            glyphCount = a.Mode();
    }

    /// <summary>
    /// Converts a character code to Type 3 font glyph
    /// </summary>
    public GraphicsPath GetGlyphPathWithMaps(char a, Dictionary<string, double> c, Dictionary<int, int> e)
    {
        Outline = new GraphicsPath();

        ushort i = a;

        if (c.Count > 0 && (c.ContainsValue((double)i) || (e != null && e.ContainsKey((int)i))))
        {
            //Check if font has displayable characters
            if (c.ContainsValue((double)i) || e.ContainsKey((int)i))
            {
                PathNode bhsDes2 = GetGlyphByIndex(i);
                if (bhsDes2.GetPathType() != 0)
                {
                    foreach (VertexPoint[] p in bhsDes2.GetLayers())
                    {
                        BuildContourPath(p, 100f);
                    }
                }
            }
        }
        else
        {
            PathNode bhsDes = GetGlyphByIndex(i);
            if (bhsDes.GetPathType() != 0)
            {
                foreach (VertexPoint[] p in bhsDes.GetLayers())
                {
                    BuildContourPath(p, 100f);
                }
            }
        }
        return Outline;
    }

    /// <summary>
    /// Converts a character code to Type 3 font glyph
    /// </summary>
    public GraphicsPath GetGlyphPathIfMapped(char a, Dictionary<double, string> c)
    {
        Outline = new GraphicsPath();

        ushort i = a;

        if (c.ContainsKey((double)i))
        {
            PathNode bhsDes2 = GetGlyphByIndex(i);
            if (bhsDes2.GetPathType() != 0)
            {
                foreach (VertexPoint[] p in bhsDes2.GetLayers())
                {
                    BuildContourPath(p, 100f);
                }
            }
        }

        return Outline;
    }

    /// <summary>
    /// Returns the table slot for the given table tag, or -1
    /// </summary>
    /// <param name="a"></param>
    /// <returns></returns>
    protected internal int GetTableIndex(string a)
    {
        //Set the table index depending on the table Tag
        lastTableIndex = -1; //if test remains -1 table is not present

        if (a.Equals(StringResolver.Decode(-75516978)))
            lastTableIndex = 1;
        else if (a.Equals(StringResolver.Decode(-75516987)))
            lastTableIndex = 0;
        else if (a.Equals(StringResolver.Decode(-75516976)))
            lastTableIndex = 2;
        else if (a.Equals(StringResolver.Decode(-75516945)))
            lastTableIndex = 3;
        else if (a.Equals(StringResolver.Decode(-75516934)))
            lastTableIndex = 4;
        else if (a.Equals(StringResolver.Decode(-75516943)))
            lastTableIndex = 5;
        else if (a.Equals(StringResolver.Decode(-75517044)))
            lastTableIndex = 6;
        else if (a.Equals(StringResolver.Decode(-75667581)))
            lastTableIndex = 7;
        else if (a.Equals(StringResolver.Decode(-75517029)))
            lastTableIndex = 8;
        else if (a.Equals(StringResolver.Decode(-75517034)))
            lastTableIndex = 9;
        else if (a.Equals(StringResolver.Decode(-75517011)))
            lastTableIndex = 10;
        else if (a.Equals(StringResolver.Decode(-75517000)))
            lastTableIndex = 11;
        else if (a.Equals(StringResolver.Decode(-75517001)))
            lastTableIndex = 12;
        else if (a.Equals(StringResolver.Decode(-75517118)))
            lastTableIndex = 13;
        else if (a.Equals(StringResolver.Decode(-75517095)))
            lastTableIndex = 14;
        else if (a.Equals(StringResolver.Decode(-75517100)))
            lastTableIndex = 15;
        else if (a.Equals(StringResolver.Decode(-75517085)))
            lastTableIndex = 18;
        else if (a.Equals(StringResolver.Decode(-75517058)))
            lastTableIndex = 16;
        else if (a.Equals(StringResolver.Decode(-75517067)))
            lastTableIndex = 17;
        else if (a.Equals(StringResolver.Decode(-75517184)))
            lastTableIndex = 19;
        else if (a.Equals(StringResolver.Decode(-75517153)))
            lastTableIndex = 20;
        else if (a.Equals(StringResolver.Decode(-75517142)))
            lastTableIndex = 21;
        else if (a.Equals(StringResolver.Decode(-75517151)))
            lastTableIndex = 22;
        else if (a.Equals(StringResolver.Decode(-75517124)))
            lastTableIndex = 23;
        else if (a.Equals(StringResolver.Decode(-75517749)))
            lastTableIndex = 24;
        else if (a.Equals(StringResolver.Decode(-75517754)))
            lastTableIndex = 25;
        else if (a.Equals(StringResolver.Decode(-75517731)))
            lastTableIndex = 26;
        else if (a.Equals(StringResolver.Decode(-75517720)))
            lastTableIndex = 27;
        else if (a.Equals(StringResolver.Decode(-75517721)))
            lastTableIndex = 28;
        else if (a.Equals(StringResolver.Decode(-75517710)))
            lastTableIndex = 30;
        else if (a.Equals(StringResolver.Decode(-75517815)))
            lastTableIndex = 29;
        else if (a.Equals(StringResolver.Decode(-75517820)))
            lastTableIndex = 31;
        else if (a.Equals(StringResolver.Decode(-75517805)))
            lastTableIndex = 32;
        else if (a.Equals(StringResolver.Decode(-75517778)))
            lastTableIndex = 33;
        else if (a.Equals(StringResolver.Decode(-75517787)))
            lastTableIndex = 34;
        else if (a.Equals(StringResolver.Decode(-75517776)))
            lastTableIndex = 35;
        else if (a.Equals(StringResolver.Decode(-75517873)))
            lastTableIndex = 36;

        return lastTableIndex;
    }

    /// <summary>
    /// Returns the glyph with the given index, reading it on first use
    /// </summary>
    /// <param name="a"></param>
    /// <returns></returns>
    public PathNode GetGlyphByIndex(ushort a)
    {
        PathNode bhsDes;

        if (glyphCache.ContainsKey(a) == false) {
            long test = GetLocaTable().GetOffset(a);

            recordsByIndex.TryGetValue(GetGlyphData().Width(), out TableRecord b);
            if (test == -1 || b == null || test >= b.abks) {
                return new PathNode(this, a);
            }

            int initLoc = GetReader().GetPosition();
            // The offset from the loca table is relative to the start of the glyph data table, so
            // the table offset abkr is added before PathNode.Create reads there.
            GetReader().SetPosition((int)test + b.abkr);

            bhsDes = PathNode.Create(this, a);
            // The reader position is put back so that reading a glyph leaves earlier reads
            // undisturbed.
            GetReader().SetPosition(initLoc);
            glyphCache[a] = bhsDes;
        }else {
             bhsDes = glyphCache[a];
        }

        return bhsDes;
    }

    /// <summary>
    /// Add the glyphs points to the GraphicsPath
    /// </summary>
    public GraphicsPath BuildContourPath(VertexPoint[] a, float c)
    {
        Outline.StartFigure();

        PointF y = a[0].GetPoint();

        //Add the first point of the curve
        PointF yy = ScalePoint(new PointF(y.X, y.Y), 100);

        for (int i = 1; i < a.Length; i++)
        {
            if (a[i].HasLowBitSet())
            {
                //Straight line
                PointF[] ptrs = new PointF[] { yy, ScalePoint(a[i].GetPoint(), 100) };

                Outline.AddLine(ptrs[0], ptrs[1]);
                yy = new PointF(ptrs[1].X, ptrs[1].Y);
            }
            else
            {
                //Curve 
                PointF[] points = new PointF[3];

                // If the next point is on the curve, it is the segment's end and is consumed by
                // the i++ so it is not drawn again.
                if (a[(i + 1) % a.Length].HasLowBitSet())
                {
                    points[0] = yy;
                    points[1] = ScalePoint(a[i].GetPoint(), 100);
                    points[2] = ScalePoint(a[(i + 1) % a.Length].GetPoint(), 100);
                    i++;
                    Outline.AddBezier(points[0], TwoThirdsToward(points[0], points[1]), TwoThirdsToward(points[2], points[1]), points[2]);
                    yy = new PointF(points[2].X, points[2].Y);
                }
                else
                {
                    // Two control points in a row: the segment ends halfway between them, e.g.
                    // (0,0) and (10,20) give (5,10), and the next segment starts from there.
                    points[0] = yy;
                    points[1] = ScalePoint(a[i].GetPoint(), 100);
                    points[2] = ScalePoint(MidPoint(a[i].GetPoint(), a[(i + 1) % a.Length].GetPoint()), 100);

                    Outline.AddBezier(points[0], TwoThirdsToward(points[0], points[1]), TwoThirdsToward(points[2], points[1]), points[2]);
                    yy = new PointF(points[2].X, points[2].Y);
                }
            }
        }

        // Alternate filling makes overlapping inner contours, such as a counter, cut holes;
        // CloseAllFigures joins each contour back to its first point.
        Outline.FillMode = FillMode.Alternate;
        Outline.CloseAllFigures();
        return Outline;
    }

    private PointF MidPoint(PointF a, PointF c) => new PointF((float)((a.X + c.X) / 2d), (float)((a.Y + c.Y) / 2d));

    internal static PointF TwoThirdsToward(PointF a, PointF c) => new PointF((float)(a.X + 2d * (c.X - a.X) / 3d), (float)(a.Y + 2d * (c.Y - a.Y) / 3d));

    /// <summary>
    /// Convert the em unit values to pdf point size unit values.
    /// </summary>
    /// <param name="a"></param>
    /// <param name="c"></param>
    /// <returns></returns>
    public PointF ScalePoint(PointF a, float c)
    {
        // The 72 factors cancel, leaving value * c / GetTracking(): with c = 100 and a tracking
        // value of 1000, x = 500 becomes 50.
        double i = a.X * 72d * c / (72d * GetHeadTable().GetTracking());
        double e = a.Y * 72d * c / (72d * GetHeadTable().GetTracking());

        // Y is negated because font units grow upward while GDI+ coordinates grow downward.
        PointF p = new PointF((float)i, (float)(-e));
        return p;
    }

    /// <summary>
    /// Tests a bit of the byte at the given location
    /// </summary>
    /// <param name="bytes"></param>
    /// <param name="a"></param>
    /// <returns></returns>
    private static bool IsFlagBit1Set(byte[] bytes, int a) => TestBit((int)bytes[a], (byte)0x01);

    private static bool IsFlagBit2Set(byte[] bytes, int a) => TestBit((int)bytes[a], (byte)2);

    private static bool IsFlagBit4Set(byte[] bytes, int a) => TestBit((int)bytes[a], (byte)4);

    private static bool IsFlagBit5Set(byte[] bytes, int a) => TestBit((int)bytes[a], (byte)5);

    private static bool IsFlagBit3Set(byte[] bytes, int a) => TestBit((int)bytes[a], (byte)3);

    /// <summary>
    /// index is a bit position, not a mask, so IsFlagBit4Set tests the value 16 and IsFlagBit5Set
    /// tests 32.
    /// </summary>
    internal static bool TestBit(int buf, byte index) => (buf & (1 << index)) != 0;
    /// <summary>
    /// Returns the offset of the table in the given slot
    /// </summary>
    /// <param name="a"></param>
    /// <returns></returns>
    public int GetOffsetAt(int a)
    {
        currentOffset = Offsets[a][currentTable];
        return currentOffset;
    }

    public MemoryStream GetOutputStream() => outputStream;

    /// <summary>
    /// Writes a byte
    /// </summary>
    /// <param name="a"></param>
    private void WriteByte(byte a)
    {
        byte[] b = new byte[1];
        b[0] = a;
        outputStream.Write(b, 0, 1);
    }
    /// <summary>
    /// Writes a signed short
    /// </summary>
    /// <param name="a"></param>
    private void WriteInt16(short a)
    {
        byte[] bytes = new byte[2];
        bytes = BitConverter.GetBytes(a);
        for (int i = 1; i >= 0; i--)
        {
            WriteByte(bytes[i]);
        }
    }

    /// <summary>
    /// Writes an unsigned short
    /// </summary>
    /// <param name="a"></param>
    private void WriteUInt16(ushort a)
    {
        byte[] bytes = new byte[2];
        bytes = BitConverter.GetBytes(a);
        for (int i = 1; i >= 0; i--)
        {
            WriteByte(bytes[i]);
        }
    }

    /// <summary>
    /// Writes the four low bytes of an unsigned long 
    /// </summary>
    /// <param name="a"></param>
    private void WriteUInt32(ulong a)
    {
        byte[] bytes = new byte[4];
        bytes = BitConverter.GetBytes(a);
        for (int i = 3; i >= 0; i--)
        {
            WriteByte(bytes[i]);
        }
    }

    /// <summary>
    /// Writes the glyph index table
    /// </summary>
    private void WriteGlyphIndexTable()
    {
        // The layout is the value 4, the glyph count, the entry count, then for each entry its id,
        // contour count, signed value, list length and list contents.
        WriteUInt16((ushort)4);
        WriteUInt16((ushort)glyphCount);
        WriteUInt16(glyphEntryCount);
        for (int i = 0; i < glyphEntryCount; i++)
        {
            WriteUInt16(glyphIds[i]);
            WriteUInt16(contourCounts[i]);
            WriteInt16(xMins[i]);
            WriteUInt16((ushort)glyphIndexLists[i].Length);
            for (int j = 0; j < glyphIndexLists[i].Length; j++)
            {
                WriteUInt16(glyphIndexLists[i][j]);
            }
        }
    }

    /// <summary>
    /// Writes the short glyph index table
    /// </summary>
    public void WriteShortIndexTable()
    {
        WriteUInt16((ushort)6);
        WriteUInt16((ushort)glyphCount);
        WriteUInt16((ushort)glyphIndexes.Length);
        for (int i = 0; i < glyphIndexes.Length; i++)
        {
            WriteUInt16(glyphIndexes[i]);
        }
    }

    /// <summary>
    /// No bounds check: reading past the end of FontData throws IndexOutOfRangeException.
    /// </summary>
    public byte ReadByte()
    {
        byte a = FontData[readPosition];
        readPosition++;
        return a;
    }
    public int ReadInt32()
    {
        int a = 0;
        int c = 0;
        for (int i = 0; i < 4; i++)
        {
            // Bytes past the end read as zero, but readPosition still advances by four.
            if (readPosition < FontData.Length)
                c = (int)(FontData[readPosition] & 0xff);
            else
                c = 0;
            a += c << (8 * (3 - i));
            readPosition++;
        }

        return a;
    }
    /// <summary>
    /// Reads eight bytes from readPosition and advances it by eight.
    /// </summary>
    public long ReadInt64()
    {
        long a = 0;
        int c = 0;
        for (int i = 0; i < 8; i++)
        {
            c = (int)(FontData[readPosition]);
            if (c < 0)
                c = (int)(256 + c);
            a += (long)c << (8 * (7 - i));
            readPosition++;
        }
        return a;
    }
    /// <summary>
    /// Each byte becomes one char, so a tag is always four characters; readPosition advances by
    /// four.
    /// </summary>
    public string ReadTag()
    {
        System.Text.StringBuilder sb = new System.Text.StringBuilder();

        char bt;
        for (int i = 0; i < 4; i++)
        {
            bt = (char)FontData[readPosition];
            sb.Append(bt);

            readPosition++;
        }
        return sb.ToString();
    }
    public int ReadUInt16AsInt()
    {
        int a = 0;
        int c;
        for (int i = 0; i < 2; i++)
        {
            // The Length check only guards an empty array, where the result is 0 and the cursor
            // still moves; past the end of a non-empty array the access throws.
            if (FontData.Length != 0)
            {
                c = (int)(FontData[readPosition] & 0xff);
                a += c << (8 * (1 - i));
            }
            readPosition++;
        }
        return a;
    }

    public ushort ReadUInt16()
    {
        byte[] bytes = new byte[2];
        // Filling bytes[1] before bytes[0] turns the big-endian file bytes into the host order
        // BitConverter expects on the usual little-endian hosts.
        for (int i = 1; i >= 0; i--)
        {
            if (FontData.Length != 0)
            {
                bytes[i] = (byte)FontData[readPosition];
            }
            readPosition++;
        }
        return (ushort)(BitConverter.ToUInt16(bytes, 0));
    }

    public ulong ReadUInt32()
    {
        byte[] bytes = new byte[4];
        for (int i = 3; i >= 0; i--)
        {
            if (FontData.Length != 0)
            {
                bytes[i] = (byte)FontData[readPosition];
            }
            readPosition++;
        }
        // The uint result is widened to ulong, so the value never exceeds 0xFFFFFFFF.
        return BitConverter.ToUInt32(bytes, 0);
    }

    public uint ReadUInt32Raw()
    {
        byte[] bytes = new byte[4];
        for (int i = 3; i >= 0; i--)
        {
            if (FontData.Length != 0)
            {
                bytes[i] = (byte)FontData[readPosition];
            }
            readPosition++;
        }
        return BitConverter.ToUInt32(bytes, 0);
    }

    public short ReadInt16()
    {
        byte[] bytes = new byte[2];

        bytes[0] = 0;
        bytes[1] = 0;

        for (int i = 1; i >= 0; i--)
        {
            if (FontData.Length != 0)
            {
                bytes[i] = (byte)FontData[readPosition];
            }
            readPosition++;
        }
        return BitConverter.ToInt16(bytes, 0);
    }

    /// <summary>
    /// Returns a copy of the table in the given slot, or the output buffer
    /// </summary>
    public byte[] GetTableBytes(int a)
    {

        // The choice follows lastTableIndex, not the slot a: when the last looked-up tag mapped to
        // slot 2, the output buffer is returned instead of a copy.
        if (lastTableIndex != 2)
        {
            int clone = Offsets[a][currentTable];
            int form = Lengths[a][currentTable];

            return CopyTableRange(clone, form);
        }
        else
        {
            // GetBuffer returns the stream's internal array, whose length is its capacity and can
            // exceed the bytes written.
            return outputStream.GetBuffer();
        }

    }

    /// <summary>
    /// Returns a copy of the table in the given slot or the output buffer, depending on the second parameter
    /// </summary>
    internal byte[] GetTableBytesOrStream(int a, bool c)
    {
        // An unknown last tag gives null; passing c as true forces a copy even for slot 2.
        if (lastTableIndex == -1)
        {
            return null;
        }
        else if (lastTableIndex != 2 || c)
        {
            int test = Offsets[a][currentTable];
            int form = Lengths[a][currentTable];

            return CopyTableRange(test, form);
        }
        else
        {
            return outputStream.GetBuffer();
        }

    }

    /// <summary>
    /// Copies the given range of the font data after checking that it lies inside the data
    /// </summary>
    private byte[] CopyTableRange(int offset, int length)
    {
        // Comparing offset with FontData.Length - length keeps offset + length from overflowing:
        // with 1000 bytes of data, offset 900 and length 200 fail because 900 > 800.
        if (offset < 0 || length < 0 || offset > FontData.Length - length)
            throw new ArgumentOutOfRangeException(nameof(offset), "Table range lies outside the font data.");
        byte[] g = new byte[length];
        System.Array.Copy(FontData, offset, g, 0, length);
        return g;
    }

}
