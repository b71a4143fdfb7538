/*
 * Serializes a set of header values, a list of integer items, a trailer and a stamp into a byte
 * list. Set the values through the paired getter/setter methods first, then call WriteTo. WriteTo
 * writes a header block, then every item at a width chosen from MaxIndex, then the trailer at a
 * width chosen from its own size, and finally the stamp. The header records which trailer width
 * was used.
 */
using System;
using System.Collections.Generic;
using System.Linq;

internal sealed class ByteWriter3
{
    private uint stamp;
    private uint maxIndex;
    private int version;
    private int count;
    private int level;
    private List<int> items;
    private uint trailer;
    internal ByteWriter3()
    {
        Items(new List<int>());
    }


    internal uint MaxIndex()
    {
        return maxIndex;
    }

    internal void MaxIndex(uint uval)
    {
        maxIndex = uval;
    }
    internal int Version()
    {
        return version;
    }

    internal void Version(int val)
    {
        version = val;
    }
    internal int Level()
    {
        return level;
    }

    internal void Level(int value)
    {
        level = value;
    }
    internal List<int> Items()
    {
        return items;
    }

    internal void Items(List<int> val)
    {
        items = val;
    }
    internal uint Trailer()
    {
        return trailer;
    }

    internal void Trailer(uint val)
    {
        trailer = val;
    }

    internal uint Stamp()
    {
        return stamp;
    }

    internal void Stamp(uint val)
    {
        stamp = val;
    }


    /// <summary>
    /// Picks the item width from MaxIndex: 256 or less gives 1, 257 to 65536 gives 2, and anything
    /// larger gives 4. For example, 300 gives 2 and 70000 gives 4.
    /// </summary>
    private int GetWordSize()
    {
        int retn;
        if (MaxIndex() <= 256)
        {
            retn = 1;
        }
        else if (MaxIndex() <= 65536)
        {
            retn = 2;
        }
        else
        {
            retn = 4;
        }

        return retn;
    }
    /// <summary>
    /// The trailer takes 4 bytes only above 255. For example, 255 gives 1 and 256 gives 4.
    /// </summary>
    private int GetOffsetSize()
    {
        if (Trailer() > 255)
        {
            return 4;
        }
        else
        {
            return 1;
        }
    }



    internal void WriteTo(List<byte> bytes)
    {
        // The header goes first so a reader can learn the counts and widths before the
        // variable-length body.
        BlockHeader h = new BlockHeader();
        h.SetPackedValue(BitHelpers.ToBits(MaxIndex()));
        h.SetThirdByte((byte)Version());
        h.SetFirstByte((byte)count);
        h.SetFifthByte((byte)Level());
        h.SetFourthByte((byte)Items().Count);
        int glyphIndexTableFormat = GetOffsetSize();
        int wordSize = GetWordSize();

        // The second header byte is raised to 1 only for a 4-byte trailer, which tells a reader
        // how wide the trailer written after the items is.
        if (glyphIndexTableFormat == 4)
        {
            h.SetSecondByte((byte)1);
        }
        bytes.AddRange(h.ToByteArray());


        foreach (int i in Items())
        {
            uint wInt;
            wInt = (uint)i;
            if (wordSize == 4)
            {
                bytes.AddRange(BitHelpers.ToBytes(wInt));
            }
            else if (wordSize == 2)
            {
                bytes.AddRange(BitHelpers.ToBytes(wInt).Skip(2));
            }
            else
            {
                bytes.Add((byte)wInt);
            }
        }


        // Uses the same width decision as the header flag, so the flag and the bytes written here
        // always agree.
        if (glyphIndexTableFormat == 4)
        {
            bytes.AddRange(BitHelpers.ToBytes(Trailer()));
        }
        else
        {
            bytes.Add((byte)Trailer());
        }
        bytes.AddRange(BitHelpers.ToBytes(Stamp()));
    }
}
