/// <summary>
/// Replaces glyphs one by one. For each input glyph, the element from GetElement gives a position:
/// a negative position keeps the glyph as it is, and any other position adds the cids entry at that
/// position through AddIndex, so there is one add per input glyph. WriteTo emits a leading 2, then
/// the base data, a count and the cids. ReadFrom and ReadElements read the base data, count and
/// cids without that leading value.
/// </summary>
internal sealed class GlyphSubstitution2 : ElementBase
{
    private ushort[] cids;

    public override ObjectArray Resolve(ObjectArray glyphs)
    {
        ObjectArray array = new ObjectArray(glyphs.GetCount());
        for (int i = 0; i < glyphs.GetCount(); i++)
        {
            int num = this.GetElement().__n187226ac1048c85fa88f007a(glyphs[i].apjb());
            if (num < 0)
            {
                array.Add(glyphs[i]);
            }
            else
            {
                array.AddIndex(this.cids[num]);
            }
        }
        return array;
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        base.ReadFrom(reader);
        ushort num = reader.ReadUInt16();
        this.cids = new ushort[(int)num];
        for (int i = 0; i < num; i++)
        {
            this.cids[i] = reader.ReadUInt16();
        }
    }

    internal override void WriteTo(BinarySerializer writer)
    {
        writer.WriteUInt16((ushort)2);
        base.WriteTo(writer);
        writer.WriteUInt16((ushort)this.cids.Length);
        for (int i = 0; i < this.cids.Length; i++)
        {
            writer.WriteUInt16(this.cids[i]);
        }
    }

    internal override void ReadElements(BinaryPacketReader reader)
    {
        base.ReadElements(reader);
        ushort num = reader.ReadUInt16();
        this.cids = new ushort[(int)num];
        for (int i = 0; i < num; i++)
        {
            this.cids[i] = reader.ReadUInt16();
        }
    }
}
