/*
 * Runs the glyph-name table setup once, before the class's first use.
 */
using System.Collections.Generic;

internal static partial class GlyphNameResolver
{
    private static Dictionary<string, char> glyphNames;

    static GlyphNameResolver()
    {
        InitializeGlyphNames();
    }
}
