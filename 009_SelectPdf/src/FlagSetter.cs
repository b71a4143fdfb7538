/// <summary>
/// Stores the raw value in flags and unpacks it into named entries: single bits 0, 1, 6, 9 and 15,
/// two-bit fields at bits 2, 4 and 7, and a signed five-bit field at bits 10 to 14.
/// </summary>
internal sealed class FlagSetter : ConfigStore
{
    internal override void SetFlags(int value)
    {
        flags = value;
        entries.Add(StringResolver.Decode(-75950007), (object)(value & 1));
        entries.Add(StringResolver.Decode(-75949989), (object)(value >> 1 & 1));
        entries.Add(StringResolver.Decode(-75949973), (object)(value >> 2 & 3));
        entries.Add(StringResolver.Decode(-75949956), (object)(value >> 4 & 3));
        entries.Add(StringResolver.Decode(-75950067), (object)(value >> 6 & 1));
        entries.Add(StringResolver.Decode(-75950062), (object)(value >> 7 & 3));
        entries.Add(StringResolver.Decode(-75950045), (object)(value >> 9 & 1));
        int num = value >> 10 & 0x1F;
        // Sign-extends the five-bit field, so 0x10 becomes -16 and 0x1F becomes -1.
        if ((num & 0x10) != 0) {
            num |= -16;
        }
        entries.Add(StringResolver.Decode(-75950026), (object)num);
        entries.Add(StringResolver.Decode(-75949627), (object)(value >> 15 & 1));
    }
}
