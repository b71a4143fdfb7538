/// <summary>
/// Holds a list of unsigned 16-bit indices linked to a parent SubstitutionRule inside a font.
/// ReadFrom skips one leading 16-bit value, then reads a count and that many indices. ReadElements
/// reads the count and the indices with nothing skipped. WriteTo writes the parent's
/// __n3f233bb5c7da661e3a2ca732 value as 32 bits, then the count cast to ushort, then each index.
/// ToString shows that parent value through KeyTable.EncodeToString, or a fixed string when there
/// is no parent.
/// </summary>
internal sealed class VertexList : DocumentElement
{
    private ushort[] indices;

    private SubstitutionRule parent;

    public VertexList(FontBase2 font, SubstitutionRule rule)
        : base(font)
    {
        SetParent(rule);
    }

    public SubstitutionRule GetParent()
    {
        return parent;
    }

    private void SetParent(SubstitutionRule value)
    {
        parent = value;
    }

    public ushort[] GetIndices()
    {
        return indices;
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        reader.ReadUInt16();
        ushort count = reader.ReadUInt16();
        indices = new ushort[count];
        for (int i = 0; i < count; i++)
        {
            indices[i] = reader.ReadUInt16();
        }
    }

    internal override void WriteTo(BinarySerializer writer)
    {
        writer.WriteUInt32(GetParent().__n3f233bb5c7da661e3a2ca732());
        writer.WriteUInt16((ushort)indices.Length);
        for (int i = 0; i < indices.Length; i++)
        {
            writer.WriteUInt16(indices[i]);
        }
    }

    internal override void ReadElements(BinaryPacketReader reader)
    {
        ushort count = reader.ReadUInt16();
        indices = new ushort[count];
        for (int i = 0; i < count; i++)
        {
            indices[i] = reader.ReadUInt16();
        }
    }

    public override string ToString()
    {
        if (GetParent() == null)
        {
            return StringResolver.Decode(-75687570);
        }

        return KeyTable.EncodeToString(GetParent().__n3f233bb5c7da661e3a2ca732());
    }
}
