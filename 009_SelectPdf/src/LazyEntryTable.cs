/*
 * Reads a table of 32-bit offsets from a font-collection stream, then parses each font at its
 * offset the first time the entries are requested.
 */
using System.Collections.Generic;
using System.IO;

sealed class LazyEntryTable
{
    private readonly LayoutBuilder _collection;
    private uint[] _fontstart;
    private FontBase2[] _fonts;

    public LazyEntryTable(LayoutBuilder coll)
    {
        _collection = coll;
    }

    protected BinaryPacketReader GetStream()
    {
        return _collection.GetSurface();
    }

    public FontBase2[] Entries()
    {
        // ReadOffsets must run first, because the array size comes from _fontstart. The parsed
        // fonts are cached, so later calls return the same array.
        if (_fonts == null)
        {
            _fonts = new FontBase2[_fontstart.Length];
            for (int i = 0; i < _fontstart.Length; i++)
            {
                _fonts[i] = ReadEntry(GetStream(), _fontstart[i]);
            }
        }
        return _fonts;
    }

    private static FontFile ReadEntry(BinaryPacketReader stream, uint offset)
    {
        // Saving and restoring the position leaves the shared stream where the caller had it.
        stream.PushPosition();
        stream.Seek((long)offset, SeekOrigin.Begin);
        FontFile result = new FontFile(stream);
        stream.PopPosition();
        return result;
    }

    public void ReadOffsets(BinaryPacketReader stream)
    {
        // The first two header fields are read and discarded. A count of zero gives an empty
        // offset table.
        stream.ReadUInt32();
        stream.ReadFixed32();
        uint num = stream.ReadUInt32();
        List<uint> offsets = new List<uint>();
        for (uint i = 0; i < num; i++)
        {
            offsets.Add(stream.ReadUInt32());
        }
        _fontstart = offsets.ToArray();
    }
}
