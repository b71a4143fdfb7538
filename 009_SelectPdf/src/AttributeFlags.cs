/// <summary>
/// Stores the raw flags, then records bit 2 and the two-bit field at bits 3–4 under separate keys.
/// </summary>
internal sealed class AttributeFlags : ConfigStore
{
    internal override void SetFlags(int flags)
    {
        argf = flags;
        argg.Add(StringResolver.Decode(-75608941), flags >> 2 & 1);
        argg.Add(StringResolver.Decode(-75567005), flags >> 3 & 3);
    }
}
