/*
 * Computes one check character for the caption, or for the text when the caption is empty. It adds
 * up the Index of each character's glyph and maps the remainder back to a glyph through
 * FindCharByValue.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography;

internal partial class WeightedCharMapper : GlyphTextRenderer
{
	/// <summary>		/// Constructor.
	/// </summary>
	public WeightedCharMapper()
	{
		if (this is AuthCodeGenerator == false)
		{
			agas();
		}
	}

	/// <summary>		/// Constructor.
	/// </summary>
	public WeightedCharMapper(string inputText)
		: this()
	{
		SetText(inputText);
	}

	protected internal override char[] __n7823fa6865a7e0ffbe64e897()
	{
		if (!IsCompactMode())
		{
			return null;
		}

		int valProduct = 0;
		string input = GetCaption().Equals(String.Empty) ? GetText() : GetCaption();
		for (int i = 0; i < input.Length; i++)
		{
			char ch = input[i];
			GlyphInfo glyph = GetGlyphsByChar()[ch];
			valProduct += glyph.Index();
		}

		// Example: indices summing to 17 with 10 glyphs give 17 % 9 = 8, so the glyph whose Index
		// is 8 is returned. If no glyph has that Index, the result is (char)0.
		valProduct = valProduct % ((GetGlyphsByChar().Count) - 1);
		return new char[] { FindCharByValue(valProduct) };
	}

	private char FindCharByValue(int val)
	{
		foreach (KeyValuePair<char, GlyphInfo> pair in GetGlyphsByChar())
		{
			GlyphInfo p = pair.Value;
			if (p.Index() == val)
			{
				return p.Code();
			}
		}

		return (char)0;
	}
}
