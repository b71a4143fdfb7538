internal sealed partial class Code128Writer : GlyphTextRenderer {
    public Code128Writer() {
        SetCompactMode(true);
        InitializeGlyphs();
    }

    public Code128Writer(string a) : this() {
        SetText(a);
    }

    /// <summary>
    /// Returns null unless compact mode is on. The caption is used, or the text when the caption is
    /// empty. Each character's glyph index is multiplied by its 1-based position and summed, then
    /// 103 is added and the sum is taken modulo 103. For example, indexes 5 then 2 give 5*1 + 2*2 =
    /// 9, 9 + 103 = 112, 112 % 103 = 9, and the character of the glyph with index 9 is returned.
    /// </summary>
    protected internal override char[] GetChecksum()
    {
        if (!IsCompactMode()) {
            return null;
        }

        var startNumber = 0;
        var stringForChecksum = GetCaption().Equals(string.Empty) ? GetText() : GetCaption();
        var weight = startNumber;
        foreach (var chr in stringForChecksum) {
            var symbol = GetGlyphsByChar()[chr];
            if (symbol == null) {
                throw new EncodingException(StringResolver.Decode(-75510441));
            }

            startNumber += symbol.Index() * (weight + 1);
            weight++;
        }

        startNumber += 103;
        startNumber %= 103;
        return new[] { GetCodeChar(startNumber) };
    }

    /// <summary>
    /// The string passes only when the number of pattern matches equals its length; an empty string
    /// gives 0 == 0 and passes.
    /// </summary>
    protected internal override bool IsValid(string dataStr) {
        return new System.Text.RegularExpressions.Regex(GetValidationPattern(), System.Text.RegularExpressions.RegexOptions.Compiled)
                   .Matches(dataStr)
                   .Count == dataStr.Length;
    }

    /// <summary>
    /// Linear search over all glyphs; returns '\0' when no glyph has index n.
    /// </summary>
    private char GetCodeChar(int n) {
        foreach (var pair in GetGlyphsByChar()) {
            var symbol = pair.Value;
            if (symbol.Index() == n) {
                return symbol.Code();
            }
        }

        return '\0';
    }
}
