/*
 * Holds a font table record whose only stored field is a 16-bit offset to a glyph substitution
 * lookup, read relative to the record's own position. The lookup is parsed on first request and
 * written back after the record's 32-bit offset.
 */
using System.IO;

/// <summary>
/// Font table record whose lookup is read on first use.
/// </summary>
internal sealed class LazyObjectRef : DocumentElement
{
    private ushort _lookupOffset;
    private GlyphSubstitutionLookup _lookup;
    private uint _offset;

    public LazyObjectRef(FontBase2 font, uint offset) : base(font)
    {
        SetOffset(offset);
    }

    public uint GetOffset()
    {
        return _offset;
    }

    private void SetOffset(uint offset)
    {
        _offset = offset;
    }

    public GlyphSubstitutionLookup GetStream()
    {
        // A zero offset means no lookup, so GetStream then returns null every time.
        if (_lookup == null && _lookupOffset != 0)
        {
            _lookup = ReadLookup(GetSource(), _lookupOffset);
        }
        return _lookup;
    }

    private GlyphSubstitutionLookup ReadLookup(BinaryPacketReader reader, ushort offset)
    {
        // Saving and restoring the reader position lets this parse run in the middle of another
        // read.
        reader.PushPosition();
        reader.Seek(Offset() + offset, SeekOrigin.Begin);
        GlyphSubstitutionLookup lookup = new GlyphSubstitutionLookup(GetOwner());
        lookup.ReadFrom(reader);
        reader.PopPosition();
        return lookup;
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        _lookupOffset = reader.ReadUInt16();
    }

    internal override void WriteTo(BinarySerializer writer)
    {
        if (GetStream() != null)
        {
            writer.WriteUInt32(GetOffset());
            GetStream().WriteTo(writer);
            return;
        }
        // Without a lookup, only the KeyTable.HashKey016 value is written.
        writer.WriteUInt32(KeyTable.HashKey016);
    }

    internal override void ReadElements(BinaryPacketReader reader)
    {
        _lookup = new GlyphSubstitutionLookup(GetOwner());
        _lookup.ReadElements(reader);
    }

    public override string ToString()
    {
        return KeyTable.EncodeToString(GetOffset());
    }
}
