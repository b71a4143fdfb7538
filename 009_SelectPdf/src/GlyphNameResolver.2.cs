/*
 * Resolves a glyph name to one character: GetGlyphChar trims dot and underscore suffixes, then
 * LookupGlyph tries the chars table and falls back to the uniXXXX and uXXXX hex forms.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

internal static partial class GlyphNameResolver
{
    private static Dictionary<string, char> chars;

    public static bool ContainsGlyph(string name)
    {
        return GlyphNameResolver.chars.ContainsKey(name);
    }

    public static char GetGlyphChar(string name)
    {
        if (name == null)
        {
            return '\0';
        }
        // Drops everything from the first dot on, e.g. "a.sc" becomes "a"; a dot at index 0 is
        // kept.
        int num = name.IndexOf('.');
        if (num > 0)
        {
            name = name.Substring(0, num);
        }
        // Only the first part of an underscore-joined name is resolved, e.g. "f_i" yields the
        // character for "f".
        string[] value = name.Split(new char[]
        {
            '_'
        });
        if (value.Length > 0)
        {
            return GlyphNameResolver.LookupGlyph(value[0]);
        }
        return '\0';
    }

    private static char ParseHexChar(string hex)
    {
        char result;
        try
        {
            ushort c = (ushort)int.Parse(hex, NumberStyles.HexNumber);
            result = (char)c;
        }
        catch
        {
            // Text that is not valid hex maps to '\0' instead of throwing.
            result = '\0';
        }
        return result;
    }

    private static char LookupGlyph(string name)
    {
        char result;
        if (GlyphNameResolver.chars.TryGetValue(name, out result))
        {
            return result;
        }
        // Tested before plain "u", which every "uni" name also matches; only the four hex digits
        // after "uni" are read, e.g. "uni20AC0301" gives 20AC, and fewer than four give '\0'.
        if (name.StartsWith("uni"))
        {
            int startIndex = 0;
            name = name.Substring(3);
            if (startIndex + 4 <= name.Length)
            {
                return GlyphNameResolver.ParseHexChar(name.Substring(startIndex, 4));
            }
            return '\0';
        }
        else
        {
            if (name.StartsWith("u"))
            {
                return GlyphNameResolver.ParseHexChar(name.Substring(1, name.Length - 1));
            }
            // Any other name missing from the table maps to '\0'.
            return '\0';
        }
    }
}
