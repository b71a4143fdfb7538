/*
 * Builds a map from glyph index to replacement index out of a substitution table, then applies it
 * while walking a span list one position at a time. ReadTable fills the map, while TryAdvance and
 * IsMapped only read it.
 */
using System;
using System.Collections;
using System.Collections.Generic;

internal sealed class IndexMapDecoder : CacheBase
{
    /// <summary>
    /// TryAdvance treats a lookup result of 0 as no entry, so a mapping to index 0 is never
    /// applied.
    /// </summary>
    private ByteMap map;

    public IndexMapDecoder(ISampleSource lineLengths, int from, int[] lineStarts)
        : base(lineLengths, from, lineStarts)
    {
        // The base constructor runs before this body, so map is still null during it; map is
        // created before fkv() is called.
        map = new ByteMap();
        fkv();
    }

    /// <summary>
    /// At the end of input, returns false without moving. Otherwise the current part is skipped
    /// when kbt.rtf(...) is true, a lookup result of 0 counts as unmapped, and a replacement equal
    /// to the original is not applied. The cursor always moves one step, and true means a
    /// replacement was made.
    /// </summary>
    public override bool TryAdvance(TextSpanList input)
    {
        if (input.Cursor >= input.End)
        {
            return false;
        }

        Bit ip = input.GetPart(input.Cursor);
        bool pokus = false;
        if (!kbt.rtf(ip.nhw(), kbr)) {
            int tokus = map.abus(ip.nhw());
            if (tokus != 0)
            {
                if (tokus != ip.nhw())
                {
                    input.ApplyTransform(kbt, tokus);
                    pokus = true;
                }
            }
        }

        input.Cursor++;

        return pokus;
    }

    /// <summary>
    /// The first value read is the table format. Format 1 adds one delta to every index in the list
    /// read at offset + count; for example, index 40 with delta 3 maps to 43. Format 2 pairs the
    /// i-th listed index with the i-th stored replacement, so that list needs at least mapSize
    /// entries. Any other format throws ArgumentException with the format appended.
    /// </summary>
    protected internal override void ReadTable(int offset)
    {
        kbt.rsx.rat(offset);
        int type = kbt.rsx.rbb();

        if (type == 1)
        {
            int count = kbt.rsx.rbd();
            int delta = kbt.rsx.rbb();
            IList<int> places = kbt.rtl(offset + count);
            foreach (int line in places)
            {
                int destination = line + delta;
                map.abuq(line, destination);
            }
        }
        else if (type == 2)
        {
            int count = kbt.rsx.rbd();
            int mapSize = kbt.rsx.rbd();
            int[] mapIndexes = new int[mapSize];
            for (int i = 0; i < mapSize; i++)
            {
                mapIndexes[i] = kbt.rsx.rbd();
            }
            IList<int> places = kbt.rtl(offset + count);
            for (int i = 0; i < mapSize; i++)
            {
                map.abuq(places[i], mapIndexes[i]);
            }
        }
        else
        {
            throw new ArgumentException(
                StringTable.qdu(-1702965085) + type);
        }
    }

    public override bool IsMapped(int from)
    {
        return map.abuo(from);
    }
}
