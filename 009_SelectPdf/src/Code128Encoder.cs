/*
 * Encodes text as Code 128 bars by two routes. GetGlyphRows splits the text into identifier and
 * data parts. It takes digit pairs from a Code128CEncoder table and other characters from a
 * CharSymbolTable, switching sets with named glyphs, and ends with a modulo 103 check glyph and a
 * stop glyph. PrepareText builds a character string for compact mode instead. It relies on
 * GetCheckCharacters, which overwrites the stored text as a side effect.
 */
using System;
using System.Collections.Generic;
using System.Text;

internal sealed class Code128Encoder : GlyphTextRenderer
{
    public Code128Encoder()
    {
        Initialize();
    }

    public Code128Encoder(string text) : this()
    {
        SetText(text);
    }

    protected internal override char[] GetCheckCharacters()
    {
        // Outside compact mode no check character is produced.
        if (!IsCompactMode())
        {
            return null;
        }

        int sum = 0;
        string text = GetText();
        // An odd-length text gets the padding prefix so it can be read in two-character pairs.
        // Each pair is parsed as a decimal number, so non-digit text makes int.Parse throw.
        if (text.Length % 2 == 1)
        {
            text = StringResolver.Decode(-75684773) + text;
        }

        string result = null;
        for (int position = 0; position < text.Length; position += 2)
        {
            int value = int.Parse(text.Substring(position, 2));
            // The glyph whose code equals the pair's number adds its index times the pair's
            // one-based position, and its code character is appended to the result. A pair that
            // matches no glyph adds to neither.
            foreach (KeyValuePair<char, GlyphInfo> pair in GetGlyphsByChar())
            {
                GlyphInfo glyph = pair.Value;
                if (glyph.Code() == (ushort)value)
                {
                    if (glyph != null)
                    {
                        sum += glyph.Index() * (position / 2 + 1);
                    }

                    result += glyph.Code().ToString();
                    break;
                }
            }
        }

        // Adding 105 before the remainder counts the start value once. For example, pairs whose
        // glyphs have indices 12 and 34 give 12*1 + 34*2 = 80, then 185, and 185 % 103 = 82, so
        // the check is the glyph with index 82.
        sum += 105;
        sum %= 103;
        char check = GetCheckChar(sum);
        // The stored text is replaced by the matched code characters, which is why PrepareText
        // saves and restores it.
        SetText(result);
        return new char[] { check };
    }

    internal override string PrepareText()
    {
        string original = GetText().Replace(StringResolver.Decode(-75512792), string.Empty);
        if (!IsValid(GetText().Replace(StringResolver.Decode(-75670664), string.Empty).Replace(StringResolver.Decode(-75670783), string.Empty).Replace(StringResolver.Decode(-75665965), string.Empty).Replace(StringResolver.Decode(-75512792), string.Empty)))
        {
            throw new EncodingException(StringResolver.Decode(-75511120));
        }

        string text = GetCaption().Equals(string.Empty) ? GetText().Trim(new char[] { '*' }) : GetCaption().Trim(new char[] { '*' });
        // Once agbr is set, or outside compact mode, the trimmed caption or text is returned
        // without appending check characters again.
        if (agbr || !IsCompactMode())
        {
            return text;
        }

        char[] checkChars = GetCheckCharacters();
        if (checkChars == null || checkChars.Length == 0)
        {
            return text;
        }

        if (IsSplitCharacters() && !agbr)
        {
            if (text[text.Length - 1] != checkChars[checkChars.Length - 1])
            {
                foreach (char check in checkChars)
                {
                    text += check.ToString();
                }
            }

            agbr = true;
            if (GetCaption().Equals(string.Empty))
            {
                text = GetText();
                foreach (char check in checkChars)
                {
                    text += check.ToString();
                }
            }
        }

        // Restores the text saved before GetCheckCharacters overwrote it, then appends the check
        // characters when IsSplitCharacters is set.
        SetText(original);
        if (IsSplitCharacters())
        {
            foreach (char check in checkChars)
            {
                SetText(string.Concat(GetText(), check.ToString()));
            }
        }

        agbr = true;
        text = GetText();
        string encoded = string.Empty;
        // Each two-digit pair becomes one character: values below 95 are shifted by 32 and the
        // rest by 37, so 42 becomes 'J' (74) and 99 becomes code 136. The loop removes two
        // characters per step, so odd-length text gets the padding prefix first.
        if (text.Length % 2 == 1)
        {
            text = StringResolver.Decode(-75684773) + text;
        }

        for (; text.Length > 0; text = text.Remove(0, 2))
        {
            int value = int.Parse(text.Substring(0, 2));
            if (value < 95)
            {
                encoded = string.Concat(encoded, ((char)(value + 32)).ToString());
            }
            else
            {
                encoded = string.Concat(encoded, ((char)(value + 37)).ToString());
            }
        }

        // The start value is the leading marker's code plus 134, written as decimal digits. With
        // the marker set in Initialize (135) it is 269. The trailing marker is appended as a
        // single character.
        int start = GetLeadingMarker() + 134;
        text = string.Concat(start.ToString(), encoded, GetTrailingMarker().ToString());
        return text;
    }

    /// <summary>
    /// Each two-character pair is parsed as a decimal number, not as hexadecimal, and becomes the
    /// character with that code, after odd-length input gets the padding prefix. For example, 6566
    /// gives AB.
    /// </summary>
    protected string DecodeHex(string text)
    {
        StringBuilder builder = new StringBuilder();
        string digits = text;
        if (text.Length % 2 == 1)
        {
            digits = StringResolver.Decode(-75684773) + digits;
        }

        for (int index = 0; index < digits.Length; index += 2)
        {
            char value = (char)int.Parse(digits.Substring(index, 2));
            builder.Append(value);
        }

        return builder.ToString();
    }

    private void Initialize()
    {
        SetLeadingMarker('\u0087');
        SetTrailingMarker('\u0088');
        SetValidationPattern(StringResolver.Decode(-75512795));
    }

    /// <summary>
    /// Linear search for the glyph with the given index. Returns '\0' when no glyph has it.
    /// </summary>
    private char GetCheckChar(int index)
    {
        foreach (KeyValuePair<char, GlyphInfo> pair in GetGlyphsByChar())
        {
            GlyphInfo glyph = pair.Value;
            if (glyph.Index() != index)
            {
                continue;
            }

            return glyph.Code();
        }

        return '\0';
    }

    protected override List<byte[]> GetGlyphRows()
    {
        string text = GetText().Replace(StringResolver.Decode(-75512792), string.Empty);
        if (!IsValid(GetText().Replace(StringResolver.Decode(-75670664), string.Empty).Replace(StringResolver.Decode(-75670783), string.Empty).Replace(StringResolver.Decode(-75665965), string.Empty).Replace(StringResolver.Decode(-75512792), string.Empty)))
        {
            throw new EncodingException(StringResolver.Decode(-75511120));
        }

        CharSymbolTable charTable = new CharSymbolTable();
        Code128CEncoder codeC = new Code128CEncoder();
        // The start glyph and the glyph after it are both weighted 1, because the first uses
        // weight without incrementing and the second uses weight++. Every later glyph takes the
        // next weight: 2, 3 and so on.
        int weight = 1;
        int sum = 0;
        List<byte[]> rows = new List<byte[]>();
        rows.Add(codeC.GetGlyphsByName()[StringResolver.Decode(-75511268)].Data());
        sum += weight * codeC.GetGlyphsByName()[StringResolver.Decode(-75511268)].Index();
        rows.Add(codeC.GetGlyphsByName()[StringResolver.Decode(-75512317)].Data());
        sum += weight++ * codeC.GetGlyphsByName()[StringResolver.Decode(-75512317)].Index();

        // Each '(' begins a part whose text up to ')' is the identifier. If GetFixedLength gives
        // that identifier a fixed length and the trimmed data length differs, an EncodingException
        // is thrown.
        string[] parts = text.Split(new char[] { '(' });
        bool inCharMode = false;
        for (int partIndex = 0; partIndex < parts.Length; partIndex++)
        {
            if (string.IsNullOrEmpty(parts[partIndex]))
            {
                continue;
            }

            string[] pieces = parts[partIndex].Split(new char[] { ')' });
            pieces[0] = pieces[0].Replace(StringResolver.Decode(-75670664), string.Empty);
            pieces[0] = pieces[0].Replace(StringResolver.Decode(-75670783), string.Empty);
            int fixedLength = GetFixedLength(pieces[0]);
            if (fixedLength != 0 && pieces[1].Trim().Length != fixedLength)
            {
                throw new EncodingException(StringResolver.Decode(-75670664) + pieces[0].ToString() + StringResolver.Decode(-75512369) + fixedLength.ToString());
            }

            // The whole part is encoded, not only the data after the identifier. inCharMode
            // carries over between parts and records whether the character table is selected.
            string rest = parts[partIndex].Replace(StringResolver.Decode(-75670664), string.Empty).Replace(StringResolver.Decode(-75670783), string.Empty);
            while (rest.Length > 0)
            {
                // A lone last character cannot form a pair, so it is taken from the character
                // table, after the switch glyph when leaving digit mode.
                if (rest.Length == 1)
                {
                    char last = rest[0];
                    if (!inCharMode)
                    {
                        rows.Add(codeC.GetGlyphsByName()[StringResolver.Decode(-75511246)].Data());
                        sum += weight++ * codeC.GetGlyphsByName()[StringResolver.Decode(-75511246)].Index();
                    }

                    rows.Add(charTable.GetGlyphsByChar()[last].Data());
                    sum += weight++ * charTable.GetGlyphsByChar()[last].Index();
                    inCharMode = true;
                    break;
                }

                string pair = rest.Substring(0, 2);
                long number = 0L;
                // In digit mode, a pair that names a Code128CEncoder glyph is encoded directly. In
                // character mode, the switch back happens only when the entire remainder parses as
                // a long. So a digit run followed by letters stays in character mode, and so does
                // a remainder too long for a long.
                if (!inCharMode && codeC.GetGlyphsByName().ContainsKey(pair))
                {
                    rows.Add(codeC.GetGlyphsByName()[pair].Data());
                    sum += weight++ * codeC.GetGlyphsByName()[pair].Index();
                    rest = rest.Remove(0, 2);
                    inCharMode = false;
                }
                else if (inCharMode && long.TryParse(rest, out number))
                {
                    rows.Add(codeC.GetGlyphsByName()[StringResolver.Decode(-75512273)].Data());
                    sum += weight++ * codeC.GetGlyphsByName()[StringResolver.Decode(-75512273)].Index();
                    rows.Add(codeC.GetGlyphsByName()[pair].Data());
                    sum += weight++ * codeC.GetGlyphsByName()[pair].Index();
                    rest = rest.Remove(0, 2);
                    inCharMode = false;
                }
                else
                {
                    // Otherwise both characters go through the character table, preceded by the
                    // switch glyph when leaving digit mode.
                    if (!inCharMode)
                    {
                        rows.Add(codeC.GetGlyphsByName()[StringResolver.Decode(-75511246)].Data());
                        sum += weight++ * codeC.GetGlyphsByName()[StringResolver.Decode(-75511246)].Index();
                    }

                    rows.Add(charTable.GetGlyphsByChar()[pair[0]].Data());
                    sum += weight++ * charTable.GetGlyphsByChar()[pair[0]].Index();
                    rows.Add(charTable.GetGlyphsByChar()[pair[1]].Data());
                    sum += weight++ * charTable.GetGlyphsByChar()[pair[1]].Index();
                    rest = rest.Remove(0, 2);
                    inCharMode = true;
                }
            }

            // A variable-length field that is followed by another part is closed with the same
            // named glyph that followed the start glyph.
            if (fixedLength == 0 && partIndex + 1 < parts.Length)
            {
                rows.Add(codeC.GetGlyphsByName()[StringResolver.Decode(-75512317)].Data());
                sum += weight++ * codeC.GetGlyphsByName()[StringResolver.Decode(-75512317)].Index();
            }
        }

        // The check symbol comes from whichever set is active at the end. In character mode,
        // charTable.iwj maps the remainder. In digit mode, the remainder is padded to two
        // characters to match the glyph names; for example, a sum of 209 gives 3, which gets the
        // padding prefix.
        if (inCharMode)
        {
            char check = charTable.iwj(sum % 103);
            rows.Add(charTable.GetGlyphsByChar()[check].Data());
        }
        else
        {
            string check = (sum % 103).ToString();
            if (check.Length == 1)
            {
                check = StringResolver.Decode(-75684773) + check;
            }

            rows.Add(codeC.GetGlyphsByName()[check].Data());
        }

        rows.Add(codeC.GetGlyphsByName()[StringResolver.Decode(-75510834)].Data());
        return rows;
    }

    /// <summary>
    /// Maps a two-character identifier to the data length its field must have. A result of 0 means
    /// no length check and lets GetGlyphRows add a separator when more parts follow.
    /// </summary>
    private int GetFixedLength(string identifier)
    {
        if (identifier == null || identifier.Length != 2)
        {
            return 0;
        }

        if (identifier == StringResolver.Decode(-75510831)) return 18;
        if (identifier == StringResolver.Decode(-75511035)) return 2;
        if (identifier == StringResolver.Decode(-75510802)) return 14;
        if (identifier == StringResolver.Decode(-75510860)) return 6;
        if (identifier == StringResolver.Decode(-75511560)) return 6;
        if (identifier == StringResolver.Decode(-75511738)) return 13;
        if (identifier == StringResolver.Decode(-75510809)) return 14;
        if (identifier == StringResolver.Decode(-75510963)) return 6;
        if (identifier == StringResolver.Decode(-75511567)) return 6;
        if (identifier == StringResolver.Decode(-75510788)) return 14;
        if (identifier == StringResolver.Decode(-75510950)) return 6;
        if (identifier == StringResolver.Decode(-75511666)) return 6;
        if (identifier == StringResolver.Decode(-75510795)) return 16;
        if (identifier == StringResolver.Decode(-75510957)) return 4;
        if (identifier == StringResolver.Decode(-75511673)) return 6;
        if (identifier == StringResolver.Decode(-75510936)) return 6;
        if (identifier == StringResolver.Decode(-75511652)) return 6;
        if (identifier == StringResolver.Decode(-75510943)) return 6;
        if (identifier == StringResolver.Decode(-75511659)) return 6;
        if (identifier == StringResolver.Decode(-75510914)) return 6;
        if (identifier == StringResolver.Decode(-75510921)) return 6;
        if (identifier == StringResolver.Decode(-75511028)) return 6;
        return 0;
    }
}
