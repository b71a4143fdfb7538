/*
 * Reads a record made of a header at one offset and a table of offsets to short-array parts, all
 * relative to the record's own start. The header and parts are decoded lazily on first use from
 * the shared source reader, or loaded eagerly in sequence by ReadElements. Resolve maps each input
 * glyph code through the header to a part index and joins the values of the matched parts.
 */
using System.IO;

internal sealed class IndexedShapeData : RecordFactory2
{
    private ushort headerOffset;
    private ushort[] partOffsets;
    private TaggedRecord header;
    private ShortArrayPayload[] parts;

    protected TaggedRecord GetHeader()
    {
        if (header == null)
            header = ReadBlockAt(GetSource(), headerOffset);
        return header;
    }

    protected ShortArrayPayload[] GetParts()
    {
        if (parts == null)
        {
            parts = new ShortArrayPayload[partOffsets.Length];
            for (int index = 0; index < parts.Length; ++index)
                parts[index] = ReadPart(GetSource(), partOffsets[index]);
        }
        return parts;
    }

    /// <summary>
    /// Saves and restores the reader position around the seek, so lazy loading leaves the shared
    /// stream where the caller had it.
    /// </summary>
    private ShortArrayPayload ReadPart(BinaryPacketReader reader, ushort offset)
    {
        reader.PushPosition();
        reader.Seek(Offset() + offset, SeekOrigin.Begin);
        ShortArrayPayload part = new ShortArrayPayload();
        part.ReadFrom(reader);
        reader.PopPosition();
        return part;
    }

    public override ObjectArray Resolve(ObjectArray source)
    {
        ObjectArray result = new ObjectArray(source.GetCount());
        for (int index = 0; index < source.GetCount(); ++index)
        {
            int partIndex = GetHeader().ParseCode(source[index].GetCode());
            // Codes the header does not match give a negative index and add nothing, so the result
            // can be shorter than the input. A code that maps to index 2 appends every value of
            // the third part.
            if (partIndex >= 0)
                result.AddIndices(GetParts()[partIndex].GetValues());
        }

        return result;
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        // The first 16-bit value is read only to move past it.
        reader.ReadUInt16();
        headerOffset = reader.ReadUInt16();
        ushort count = reader.ReadUInt16();
        partOffsets = new ushort[(int) count];
        for (int index = 0; index < (int) count; ++index)
            partOffsets[index] = reader.ReadUInt16();
    }

    internal override void WriteTo(BinarySerializer writer)
    {
        // Writes header, part count and parts back to back, the order ReadElements reads, not the
        // offset layout ReadFrom parses.
        GetHeader().WriteTo(writer);
        writer.WriteUInt16((ushort) GetParts().Length);
        for (int index = 0; index < GetParts().Length; ++index)
            GetParts()[index].WriteTo(writer);
    }

    internal override void ReadElements(BinaryPacketReader reader)
    {
        header = TaggedRecord.ReadAndDecode(GetOwner(), reader);
        ushort count = reader.ReadUInt16();
        parts = new ShortArrayPayload[(int) count];
        for (int index = 0; index < (int) count; ++index)
        {
            ShortArrayPayload part = new ShortArrayPayload();
            part.Load(reader);
            parts[index] = part;
        }
    }
}
