/// <summary>
/// Splits a permission bit field into ten named entries and keeps the raw value too. Each entry is
/// one bit, except three two-bit fields at bits 2-3, 4-5 and 10-11; bits above 12 are ignored.
/// </summary>
internal sealed class AccessFlagsDecoder : ConfigStore {
    internal override void SetFlags(int flags) {
        flagValue = flags;
        entries.Add(StringResolver.Decode(-75931397), flags & 1);
        entries.Add(StringResolver.Decode(-75931403), flags >> 1 & 1);
        // Each line shifts and then masks. For flags 52 (binary 110100), 52 >> 2 = 13 and 13 & 3 =
        // 1, and the next line gives 52 >> 4 & 3 = 3.
        entries.Add(StringResolver.Decode(-75931494), flags >> 2 & 3);
        entries.Add(StringResolver.Decode(-75931477), flags >> 4 & 3);
        entries.Add(StringResolver.Decode(-75931464), flags >> 6 & 1);
        entries.Add(StringResolver.Decode(-75931582), flags >> 7 & 1);
        entries.Add(StringResolver.Decode(-75931563), flags >> 8 & 1);
        entries.Add(StringResolver.Decode(-75931522), flags >> 9 & 1);
        entries.Add(StringResolver.Decode(-75931641), flags >> 10 & 3);
        entries.Add(StringResolver.Decode(-75931627), flags >> 12 & 1);
    }
}
