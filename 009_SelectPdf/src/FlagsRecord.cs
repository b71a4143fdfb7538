/// <summary>
/// Keeps the raw flags in argf and adds bit 0, bits 1–2 and bit 3 to argg; for example, 13 gives 1,
/// 2, 1.
/// </summary>
internal sealed class FlagsRecord : ConfigStore
{
    internal override void SetFlags(int flags)
    {
        argf = flags;
        argg.Add(StringResolver.Decode(-75608890), flags & 0x1);
        argg.Add(StringResolver.Decode(-75608868), (flags >> 1) & 0x3);
        argg.Add(StringResolver.Decode(-75608862), (flags >> 3) & 0x1);
    }
}
