/// <summary>
/// Stores the raw flags, then adds bit 0 and the two-bit field above it to argg; for example, flags
/// 6 gives 0 and 3.
/// </summary>
internal sealed class BitFlagsState : ConfigStore
{
    internal override void SetFlags(int flags)
    {
        this.argf = flags;
        this.argg.Add(StringResolver.Decode(-75592460), flags & 1);
        this.argg.Add(StringResolver.Decode(-75592575), flags >> 1 & 3);
    }
}
