/*
 * Reads a record holding a scale and an index from a binary packet and exposes both read-only,
 * while GetHandle returns a KeyTable constant for the record kind.
 */
#nullable disable

internal sealed class IndexedScale : NativeHandleBase
{
    float scale;
    ushort index;

    internal override uint GetHandle() { return KeyTable.HashKey005; }

    public float GetScale() { return scale; }

    private void SetScale(float value)
    {
        scale = value;
    }

    public ushort GetIndex() { return index; }

    private void SetIndex(ushort value)
    {
        index = value;
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        // Order is fixed: the ReadFixed32 value comes first, then an unsigned 16-bit index.
        SetScale(reader.ReadFixed32());
        SetIndex(reader.ReadUInt16());
    }
}
