/*
 * Rebuilds the glyph data and its offset table so that only the chosen glyphs keep their outlines.
 * Build runs six steps in a fixed order and always closes the reader afterwards, ignoring any
 * error from that close. CreateNewGlyphTables copies the chosen glyphs into a new glyph table and
 * records an offset for every glyph id. CreateLocaTable then encodes those offsets in short or
 * long form. The write helpers share outputBuffer and outputPosition, so whichever array
 * outputBuffer points at receives their bytes.
 */
using System;
using System.Collections.Generic;

sealed partial class OffsetTableBuilder
{
    private static readonly string[] extendedTableNames;
    private static readonly string[] basicTableNames;
    private static readonly int[] searchSelectors;
    private global::System.Collections.Generic.IDictionary<string, int[]> tableDirectory;
    protected internal ByteStreamReader reader;
    private string fileName;
    private bool useShortOffsets;
    /// <summary>
    /// Glyph g's data spans locaOffsets[g] to locaOffsets[g + 1], relative to glyfTableOffset.
    /// Equal neighbouring values mean an empty glyph.
    /// </summary>
    private int[] locaOffsets;
    private global::System.Collections.Generic.ICollection<int> glyphsUsed;
    private global::System.Collections.Generic.IList<int> glyphsInList;
    private int glyfTableOffset = 0;
    private int[] newLocaOffsets;
    private byte[] newLocaTable;
    private byte[] newGlyfTable;
    private int glyfTableSize;
    private int locaTableSize;
    private byte[] outputBuffer;
    private int outputPosition;
    private int directoryOffset;
    private readonly string[] tableNames;
    internal OffsetTableBuilder(string fileName, ByteStreamReader reader, global::System.Collections.Generic.ICollection<int> glyphs, int directoryOffset, bool includeExtraTables)
    {
        this.fileName = fileName;
        this.reader = reader;
        // Both collections are copies, so adding component glyphs never changes the caller's
        // collection.
        glyphsUsed = new global::System.Collections.Generic.HashSet<int>(glyphs);
        this.directoryOffset = directoryOffset;
        if (includeExtraTables)
        {
            tableNames = extendedTableNames;
        }
        else
        {
            tableNames = basicTableNames;
        }

        glyphsInList = new global::System.Collections.Generic.List<int>(glyphs);
    }

    internal byte[] Build()
    {
        try
        {
            acjp();
            acjq();
            acjt();
            CreateNewGlyphTables();
            CreateLocaTable();
            acjo();
            return outputBuffer;
        }
        finally
        {
            try
            {
                reader.rav();
            }
            catch (global::System.Exception)
            {
            }
        }
    }

    private void CreateNewGlyphTables()
    {
        newLocaOffsets = new int[locaOffsets.Length];
        int index;
        int[] glyphs = new int[glyphsInList.Count];
        int size, position, k;
        for (k = 0;k < glyphs.Length;k++)
        {
            glyphs[k] = glyphsInList[k];
        }

        // Offsets are matched in one ascending pass over glyph ids, so the ids must be sorted
        // first.
        DataHelper.Sort<int>(glyphs);
        size = 0;
        int listIndex, length;
        foreach (int glyph in glyphs)
        {
            size += locaOffsets[glyph + 1] - locaOffsets[glyph];
        }

        glyfTableSize = size;
        // Rounds up to a multiple of 4, so 30 becomes 32; glyfTableSize keeps the unpadded 30.
        size = size + 3 & -4;
        newGlyfTable = new byte[size];
        position = 0;
        listIndex = 0;
        // Every glyph id, used or not, gets the current position, and the extra last entry closes
        // the final glyph. With locaOffsets [0, 10, 10, 30] and only glyph 2 kept, the new offsets
        // are [0, 0, 0, 20], and glyphs 0 and 1 become empty.
        for (index = 0;index < newLocaOffsets.Length;index++)
        {
            newLocaOffsets[index] = position;
            if (listIndex < glyphs.Length && glyphs[listIndex] == index)
            {
                listIndex++;
                newLocaOffsets[index] = position;
                int start = locaOffsets[index];
                length = locaOffsets[index + 1] - start;
                if (length > 0)
                {
                    reader.rat((long)(glyfTableOffset + start));
                    reader.rat(newGlyfTable, position, length);
                    position += length;
                }
            }
        }
    }

    private void CreateLocaTable()
    {
        // The short form stores each offset halved in two bytes, so offsets must be even and at
        // most 131070. The long form stores the full offset in four bytes.
        if (useShortOffsets)
        {
            locaTableSize = newLocaOffsets.Length * 2;
        }
        else
        {
            locaTableSize = newLocaOffsets.Length * 4;
        }

        newLocaTable = new byte[locaTableSize + 3 & -4];
        outputBuffer = newLocaTable;
        outputPosition = 0;
        foreach (int offset in newLocaOffsets)
        {
            if (useShortOffsets)
            {
                WriteShort(offset / 2);
            }
            else
            {
                WriteInt(offset);
            }
        }
    }

    /// <summary>
    /// Adds the components of a composite glyph to both collections, skipping ids already present.
    /// An empty glyph returns at once, and a non-negative contour count marks a simple glyph. For a
    /// composite, 8 bounding-box bytes are skipped, then each component record is read as flags and
    /// glyph id.
    /// </summary>
    private void CheckGlyphComposite(int glyph)
    {
        int start = locaOffsets[glyph];
        if (start == locaOffsets[glyph + 1])
        {
            return;
        }

        reader.rat((long)(glyfTableOffset + start));
        if (reader.rbb() >= 0)
        {
            return;
        }

        reader.ras(8);
        while (true)
        {
            int flags = reader.rbd();
            int componentGlyph = reader.rbd();
            if (!glyphsUsed.Contains(componentGlyph))
            {
                glyphsUsed.Add(componentGlyph);
                glyphsInList.Add(componentGlyph);
            }

            // Flag 32 means another component follows; without it, the last record has been read.
            if ((flags & 32) == 0)
            {
                return;
            }

            int skip;
            if ((flags & 1) != 0)
            {
                skip = 4;
            }
            else
            {
                skip = 2;
            }

            // Argument bytes are 4 with flag 1, else 2. Then flag 8 adds 2, or else flag 64 adds
            // 4, and flag 128 adds 8; for example, flags 1 and 8 together skip 6 bytes.
            if ((flags & 8) != 0)
            {
                skip += 2;
            }
            else if ((flags & 64) != 0)
            {
                skip += 4;
            }

            if ((flags & 128) != 0)
            {
                skip += 8;
            }

            reader.ras(skip);
        }
    }

    /// <summary>
    /// Decodes the bytes with a fixed named encoding, and any decoding error is rethrown as
    /// LoadException.
    /// </summary>
    private string ReadStandardString(int length)
    {
        byte[] buffer = new byte[length];
        reader.rat(buffer);
        try
        {
            return DataHelper.BytesToStringByName(buffer, StringTable.qdu(-1703006556));
        }
        catch (global::System.Exception e)
        {
            throw new LoadException(StringTable.qdu(-1702962495), e);
        }
    }

    private void WriteShort(int value)
    {
        outputBuffer[outputPosition++] = (byte)(value >> 8);
        outputBuffer[outputPosition++] = (byte)value;
    }

    private void WriteInt(int value)
    {
        outputBuffer[outputPosition++] = (byte)(value >> 24);
        outputBuffer[outputPosition++] = (byte)(value >> 16);
        outputBuffer[outputPosition++] = (byte)(value >> 8);
        outputBuffer[outputPosition++] = (byte)value;
    }

    private void WriteString(string text)
    {
        byte[] bytes = ace.kng(text, StringTable.qdu(-1703006556));
        global::System.Array.Copy(bytes, 0, outputBuffer, outputPosition, bytes.Length);
        outputPosition += bytes.Length;
    }

    /// <summary>
    /// Sums the data as big-endian 32-bit words by adding each byte position into its own lane and
    /// then shifting the lanes together. For example, bytes 00 00 01 02 give 258. Bytes past the
    /// last whole group of four are ignored.
    /// </summary>
    private int CalculateChecksum(byte[] data)
    {
        int pointer, sum0, sum1, sum2, sum3, k;
        int count = data.Length / 4;
        sum0 = 0;
        sum1 = 0;
        sum2 = 0;
        sum3 = 0;
        pointer = 0;
        for (k = 0;k < count;k++)
        {
            sum3 += data[pointer++] & 255;
            sum2 += data[pointer++] & 255;
            sum1 += data[pointer++] & 255;
            sum0 += data[pointer++] & 255;
        }

        return sum0 + (sum1 << 8) + (sum2 << 16) + (sum3 << 24);
    }
}
