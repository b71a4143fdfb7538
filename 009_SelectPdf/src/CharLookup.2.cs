/*
 * Maps glyph names to characters: GetChar trims suffixes, then ResolveGlyph tries GlyphMap and
 * falls back to uniXXXX or uXXXX hex. GlyphMap must be filled before any lookup.
 */
using System;
using System.Collections.Generic;

#pragma warning disable 1591 // disable warning for missing XML code comments

internal static partial class CharLookup
{
	internal static Dictionary<string, char> GlyphMap;

	public static bool HasGlyph(string name)
	{
		return GlyphMap.ContainsKey(name);
	}

	public static char GetChar(string name)
	{
		if (name == null)
		{
			return '\0';
		}
		// A leading dot is kept, so ".notdef" is looked up whole, while "a.sc" becomes "a" and
		// "f_i" becomes "f".
		var num = name.IndexOf('.');
		if (num > 0)
		{
			name = name.Substring(0, num);
		}
		string[] array = name.Split('_');
		if (array.Length != 0)
		{
			return ResolveGlyph(array[0]);
		}
		return '\0';
	}

	private static char ParseHex(string hex)
	{
		char result;
		try
		{
			// Bad hex gives '\0' through the catch, and a value above FFFF keeps only its low 16
			// bits, so 1F600 gives F600.
			var num = (ushort)int.Parse(hex, System.Globalization.NumberStyles.HexNumber);
			result = (char)num;
		}
		catch
		{
			var num2 = 0;
			result = (char)num2;
		}
		return result;
	}

	private static char ResolveGlyph(string name)
	{
		if (GlyphMap.TryGetValue(name, out var result))
		{
			return result;
		}
		if (name.StartsWith("uni"))
		{
			var num = 0;
			name = name.Substring(3);
			// Only the four digits after "uni" are read, so "uni00410042" gives 'A', and fewer
			// than four digits give '\0'.
			if (num + 4 <= name.Length)
			{
				return ParseHex(name.Substring(num, 4));
			}
			return '\0';
		}
		if (name.StartsWith("u"))
		{
			return ParseHex(name.Substring(1, name.Length - 1));
		}
		throw new ArgumentException("glyph name must be in uniXXXX,uXXXX or uXXXXX format");
	}
}
