/// <summary>
/// A record reference read as two 16-bit values; its target section is resolved from the owner by
/// index on first request and cached.
/// </summary>
internal sealed class TokenReference : DocumentElement
{
    private ushort targetIndex;
    private TableSection target;
    private ushort resolvedId;

    public ushort GetResolvedId()
    {
        return resolvedId;
    }

    private void SetResolvedId(ushort value)
    {
        resolvedId = value;
    }

    public TableSection GetTarget()
    {
        if ((target) == null)
        {
            target = GetOwner().ias(targetIndex);
        }

        return target;
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
        // Read order is fixed: the resolved id comes first, then the target index.
        SetResolvedId(reader.ReadUInt16());
        targetIndex = reader.ReadUInt16();
    }
}
