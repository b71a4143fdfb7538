/// <summary>
/// Keeps the whole int in flags and splits it into eight named properties: seven 2-bit fields at
/// bits 0, 2, 4, 6, 8, 10 and 12, and a 1-bit field at bit 14. For example, 0x4006 gives
/// 1LanguageClass 2, 2StrikeoutRize 1 and 8IgnoreStrikethruItalic 1, with the rest 0.
/// </summary>
internal sealed class FontFlags : ConfigStore
{
    override internal void SetFlags(int glyphsFormat)
    {
        flags = glyphsFormat;
        properties.Add("1LanguageClass", glyphsFormat & 3);
        properties.Add("2StrikeoutRize", glyphsFormat >> 2 & 3);
        properties.Add("3UnderlineRize", glyphsFormat >> 4 & 3);
        properties.Add("4AntialiasMode", glyphsFormat >> 6 & 3);
        properties.Add("5HintingForced", glyphsFormat >> 8 & 3);
        properties.Add("6CompressionTables", glyphsFormat >> 10 & 3);
        properties.Add("7RTLRenderingOrder", glyphsFormat >> 12 & 3);
        properties.Add("8IgnoreStrikethruItalic", glyphsFormat >> 14 & 1);
    }
}
