internal static partial class CharLookup
{
    internal static System.Collections.Generic.Dictionary<string, char> GlyphMap;

    static CharLookup()
    {
        // The runtime calls this once, before any CharLookup member is first accessed.
        hcr();
    }
}
