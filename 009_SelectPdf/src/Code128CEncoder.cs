/*
 * Encodes a string of decimal digits two at a time, with each pair naming one glyph. GetGlyphRows
 * builds the printable rows: the start glyph, one glyph per pair, the weighted check glyph and the
 * stop glyph. PrepareText builds the caption. In compact mode it calls the checksum method to
 * append a check character, then restores the stored text that method overwrote. The agbr flag is
 * set at the end of PrepareText, so later calls return the caption without recomputing it.
 */
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

internal sealed class Code128CEncoder : GlyphTextRenderer
{
    public Code128CEncoder()
    {
        aqzo();
    }
    
    public Code128CEncoder(string data)
        : this()
    {
        SetText(data);
    }
    
    /// <summary>
    /// In compact mode, each pair's glyph index is weighted by its 1-based position, 105 is added,
    /// and the total is reduced modulo 103. For example, pairs 12 and 34 give (Index(12)*1 +
    /// Index(34)*2 + 105) % 103. This method also replaces the stored text with the concatenated
    /// glyph codes, so callers must restore the text afterwards.
    /// </summary>
    protected internal override char[] __n7823fa6865a7e0ffbe64e897()
    {
        // for checksum = N1 + 2*N2 + 3*N3 + .....
        int sum = 0;
        string encodeString = null;
        if (!IsCompactMode())
        {
            return null;
        }
        sum = 0;
        string cleanTextToEncode = GetText();

        if (cleanTextToEncode.Length % 2 == 1)
        {
            cleanTextToEncode = StringResolver.Decode(-75684773) + cleanTextToEncode;
        }

        // this is already validated data, so no need to worry about errors now
        for (int i = 0; i < cleanTextToEncode.Length; i += 2)
        {
            int characterToEncode = int.Parse(cleanTextToEncode.Substring(i, 2));

            // A linear search over all glyphs finds the one whose code equals the pair's value. A
            // pair with no match adds nothing to the sum or to the encoded text.
            foreach (KeyValuePair<char, GlyphInfo> item in GetGlyphsByChar())
            {
                GlyphInfo tmpKod = item.Value;
                if (tmpKod.Code() == (ushort)characterToEncode)
                {
                    if (tmpKod != null)
                        sum += tmpKod.Index() * (i / 2 + 1);

                    encodeString += tmpKod.Code().ToString();
                    break;
                }
            }
        }
        sum += 105;  // Start Code is 105
        sum %= 103;  // checksum = sum mod 103

        char convertedcheckSum = FindCodeByIndex(sum);
        SetText(encodeString);

        return new char[] { convertedcheckSum };
    }

    protected internal override bool IsValid(string data)
    {
        // The data is valid only when the pattern yields as many matches as the data has
        // characters. An empty string gives zero matches and passes.
        Regex regex = new Regex(GetValidationPattern(), RegexOptions.Compiled);
        if (regex.Matches(data).Count == data.Length)
            return true;
        else
            return false;
    }

    internal override string PrepareText()
    {
        string result;
        string text = GetText();
        if (!IsValid(GetText()))
        {
            throw new EncodingException(StringResolver.Decode(-75511120));
        }
        
        // A non-empty caption takes precedence over the text, and asterisks are trimmed from both
        // ends of whichever is used.
        result = GetCaption().Equals(string.Empty) ? GetText().Trim(new char[] { '*' }) : GetCaption().Trim(new char[] { '*' });
        if (agbr || !IsCompactMode())
            return result;

        // Generate the checksum character
        char[] checksum = __n7823fa6865a7e0ffbe64e897();
        if (checksum == null || checksum.Length == 0)
            return result;

        if (IsCompactMode() && !agbr)
        {
            foreach (char c in checksum)
            {
                result = result + c;
            }
        }

        if (IsSplitCharacters() && !agbr)
        {
            if (result[result.Length - 1] != checksum[checksum.Length - 1])
            {
                foreach (char c in checksum)
                {
                    result = result + c;
                }
            }

            agbr = true;
            if (GetCaption().Equals(string.Empty))
            {
                result = text;
                foreach (char c in checksum)
                {
                    result = result + c;
                }
            }
        }

        // Restores the text saved before the checksum method replaced it.
        SetText(text);

        if (IsSplitCharacters())
        {
            foreach (char c in checksum)
            {
                SetText(GetText() + c.ToString());
            }
        }
        agbr = true;
        return result;
    }

    protected override List<byte[]> GetGlyphRows()
    {
        string result = GetText();
        int checksum, i;
        List<byte[]> codes;
        string character;

        if (!IsValid(GetText()))
        {
            throw new EncodingException(StringResolver.Decode(-75511120));
        }
        if (GetText().Length % 2 != 0 && GetText().Length % 2 != 0)
        {
            SetText(StringResolver.Decode(-75684773) + GetText());
            result = GetText();
        }

        checksum = 0;
        codes = new List<byte[]>();

        // always start with the start character
        codes.Add(GetGlyphsByName()[StringResolver.Decode(-75511268)].Data());
        // The start glyph carries weight 1, and the first data pair also gets weight 1 because i
        // starts at 1.
        checksum += 1 * GetGlyphsByName()[StringResolver.Decode(-75511268)].Index();

        // Each pass consumes two characters, which relies on the padding above having made the
        // length even.
        for (i = 1; result != string.Empty; result = result.Remove(0, 2))
        {
            character = result.Substring(0, 2);  
            codes.Add(GetGlyphsByName()[character].Data());
            checksum += ((i++) * GetGlyphsByName()[character].Index());
        }

        // The check value is looked up by name, so a one-digit result such as 7 gets the same
        // prefix used for odd-length input to form a two-character name.
        character = (checksum % 103).ToString();

        if (character.Length == 1)
        {
            character = StringResolver.Decode(-75684773) + character;
        }

        codes.Add(GetGlyphsByName()[character].Data());
        codes.Add(GetGlyphsByName()[StringResolver.Decode(-75510834)].Data());

        return codes;
    }

    protected string DecodePairs(string data)
    {
        StringBuilder builder = new StringBuilder();

        string tmpData = data;

        if (data.Length % 2 == 1)
        {
            tmpData = StringResolver.Decode(-75684773) + data;
        }

        for (int i = 0; i < tmpData.Length; i += 2)
        {
            // Each pair's numeric value becomes a character code, so "6566" yields "AB".
            char convertedChar = (char)int.Parse(tmpData.Substring(i, 2));
            builder.Append(convertedChar);
        }
        return builder.ToString();
    }

    private char FindCodeByIndex(int sum)
    {
        foreach (KeyValuePair<char, GlyphInfo> item in GetGlyphsByChar())
        {
            GlyphInfo value = item.Value;
            if (value.Index() == sum)
                return value.Code();
        }
        // Returns '\0' when no glyph has the requested index.
        return '\0';
    }
}
