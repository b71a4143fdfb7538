/*
 * Computes two barcode check characters as weighted sums of glyph indices taken modulo 47. The
 * first sum runs over the text, and the second runs over the text plus the first check character.
 * Each sum is turned back into a character by searching the glyph map for the glyph with that
 * index.
 */
using System;

internal partial class CheckCharGenerator : GlyphTextRenderer
{
    /// <summary>
    /// Compact mode is switched on here, and GetCheckChars returns null unless it stays on.
    /// </summary>
    public CheckCharGenerator()
    {
        this.SetCompactMode(true);
        this.InitializeGlyphs();
    }

    public CheckCharGenerator(string text)
        : this()
    {
        this.SetText(text);
    }

    protected internal override char[] GetCheckChars()
    {
        if (!this.IsCompactMode())
        {
            return null;
        }

        if (this.GetCaption().Equals(string.Empty))
        {
            _ = this.GetText();
        }
        else
        {
            _ = this.GetCaption();
        }

        return this.ComputeCheckChars();
    }

    /// <summary>
    /// Every text character must be a key of the glyph map, because its index is read straight from
    /// that map.
    /// </summary>
    protected internal char[] ComputeCheckChars()
    {
        int num;
        string extended;
        var text = this.GetText();
        int i;
        int j;
        int k;
        var checkChars = new char[2];
        num = 0;
        i = text.Length;
        for (j = 0; j < i; j++)
        {
            // Weights count from the right starting at 1 and wrap after 20: for "ABC" the weights
            // are 3, 2, 1, and the 21st character from the right gets weight 1 again.
            var num2 = (i - j) % 20;
            if (num2 == 0)
            {
                num2 = 20;
            }

            var num3 = this.GetGlyphsByChar()[this.GetText()[j]].Index();
            num += num3 * num2;
        }

        // Example: indices 1, 2, 3 give 3 + 4 + 3 = 10, and 10 mod 47 is 10.
        num %= 47;
        // Stays a space when no glyph has the computed index.
        var firstCheck = ' ';
        foreach (var value in this.GetGlyphsByChar())
        {
            var glyph = value.Value;
            if (glyph.Index() != num)
            {
                continue;
            }

            firstCheck = glyph.Code();
            break;
        }

        extended = this.GetText();
        extended += firstCheck;
        checkChars[0] = firstCheck;
        text = extended;
        num = 0;
        i = text.Length;
        for (k = 0; k < i; k++)
        {
            // Same scheme with wrap at 15 over the text plus the first check: with indices 1, 2,
            // 3, 10 the weights are 4, 3, 2, 1, giving 26 mod 47 = 26.
            var num4 = (i - k) % 15;
            if (num4 == 0)
            {
                num4 = 15;
            }

            var num5 = this.GetGlyphsByChar()[extended[k]].Index();
            num += num5 * num4;
        }

        num %= 47;
        var secondCheck = ' ';
        foreach (var value2 in this.GetGlyphsByChar())
        {
            var glyph2 = value2.Value;
            if (glyph2.Index() != num)
            {
                continue;
            }

            secondCheck = glyph2.Code();
            break;
        }

        checkChars[1] = secondCheck;
        return checkChars;
    }
}
