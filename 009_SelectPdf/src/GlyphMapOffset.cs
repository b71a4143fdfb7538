/*
 * Rewrites a list of glyph entries: an entry whose glyph is in the element's coverage is replaced
 * by the glyph plus a stored 16-bit delta, and any other entry is kept. The delta is stored after
 * the base fields.
 */
using System;

/// <summary>
/// Element that shifts covered glyph indices by a fixed delta.
/// </summary>
internal sealed class GlyphMapOffset : ElementBase
{
    private ushort delta;

    public override ObjectArray Resolve(ObjectArray items)
    {
        ObjectArray result = new ObjectArray(items.GetCount());

        for (int index = 0; index < items.GetCount(); index++)
        {
            ushort glyph = items[index].GetValue();
            if (this.GetElement().IndexOf(glyph) < 0)
            {
                // Not covered, keep the entry as it is
                result.Add(items[index]);
            }
            else
            {
                // The sum wraps through the ushort cast, so glyph 65534 with delta 3 becomes 1.
                ushort mapped = (ushort)(glyph + delta);
                result.AddIndex(mapped);
            }
        }
        return result;
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        base.ReadFrom(reader);
        delta = reader.ReadUInt16();
    }

    internal override void WriteTo(BinarySerializer writer)
    {
        // ReadFrom does not read this leading value back; it starts at the base fields.
        writer.WriteUInt16(1);
        base.WriteTo(writer);
        writer.WriteUInt16(delta);
    }

    internal override void ReadElements(BinaryPacketReader reader)
    {
        base.ReadElements(reader);
        delta = reader.ReadUInt16();
    }
}
