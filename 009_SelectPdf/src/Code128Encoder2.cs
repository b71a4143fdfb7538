/*
 * Encodes text as Code 128 bar rows, with a compact mode that reads the text as two-digit pairs.
 * GetGlyphRows picks a start symbol based on whether the first two characters form a pair glyph.
 * It then emits pair glyphs while it can and switches to single-character glyphs for the rest. It
 * adds a check glyph from a weighted checksum modulo 103 and finishes with a stop glyph. In
 * compact mode PrepareText calls GetCheckCharacters, which temporarily replaces the text with pair
 * glyph codes and returns one check character; PrepareText then restores the original text and
 * appends that character. The pairMode flag is static and kept per thread.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

/// <summary>
/// Represents a Code 128 barcode image.
/// </summary>
internal sealed class Code128Encoder2 : GlyphTextRenderer
{
    /// <summary>
    /// The field is kept per thread, and GetGlyphRows resets it when an encoding starts. It records
    /// that a pair glyph was emitted, so a switch glyph is inserted before later single characters.
    /// </summary>
    [ThreadStatic]
    private static bool pairMode;

    #region Constructors
    //--------------------------------------------------------------
    /// <summary>
    /// Initializes a new instance of the <see cref="Code128Encoder2" /> class
    /// </summary>
    public Code128Encoder2()
    {
        Initialize();
    }
    /// <summary>
    /// Initializes a new instance of the <see cref="Code128Encoder2" /> class
    /// </summary>
    /// <param name="data">Data to encode</param>
    public Code128Encoder2(string data) : this()
    {
        SetText(data);
    }
    #endregion

    #region Overrides
    /// <summary>
    /// Gets checksum characters
    /// </summary>
    /// <returns>Returns checksum character</returns>
    protected internal override char[] GetCheckCharacters()
    {
        // Outside compact mode no check character is produced and the caller receives null.
        if (!IsCompactMode())
        {
            return null;
        }

        int checksum = 0;
        string text = null;
        string digits = GetText();
        // An odd digit count gets a prefix so the string splits evenly into two-character pairs.
        if ((digits.Length % 2) == 1)
        {
            digits = StringResolver.Decode(-75684773) + digits;
        }

        for (int i = 0; i < digits.Length; i += 2)
        {
            // Each pair is parsed as a decimal number; for example "4217" yields 42 and then 17. A
            // non-digit pair makes int.Parse throw.
            int pairValue = int.Parse(digits.Substring(i, 2));
            foreach (var entry in GetGlyphsByChar())
            {
                var glyph = entry.Value;
                if (glyph.Code() == (ushort)pairValue)
                {

                    if (glyph != null)
                    {
                        // The weight is the pair's 1-based position, so in "4217" the glyph for 17
                        // is weighted by 2.
                        checksum += glyph.Index() * ((i / 2) + 1);
                    }

                    // text starts as null, which string concatenation treats as empty. It collects
                    // the glyph code characters that replace the stored text below.
                    text += glyph.Code().ToString();

                    break;
                }
            }
        }

        // The code adds 105 and then reduces modulo 103; for example, a weighted sum of 100 gives
        // (100 + 105) % 103 = 102.
        checksum += 105;
        checksum %= 103;

        char checkChar = FindCharByIndex(checksum);

        // The stored text becomes the glyph codes here; PrepareText sets the original back
        // afterwards.
        SetText(text);

        return new char[] { checkChar };
    }

    internal override string PrepareText()
    {
        var originalText = GetText();
        // Invalid text throws EncodingException before any state is changed.
        if (!IsValid(GetText()))
        {
            throw new EncodingException(StringResolver.Decode(-75511120));
        }

        // A non-empty caption takes precedence over the text, and leading and trailing asterisks
        // are stripped from whichever one is used.
        string result = (GetCaption().Equals(string.Empty) ? GetText().Trim(new char[] { '*' }) : GetCaption().Trim(new char[] { '*' }));

        // checksumAdded stops the check character from being appended again on repeated calls.
        if (checksumAdded ||
            !IsCompactMode())
        {
            return result;
        }

        // calculate checksum characters
        var checksumChars = GetCheckCharacters();
        if (checksumChars == null ||
            checksumChars.Length == 0)
        {
            return result;
        }

        // append temporarily
        if ((IsSplitCharacters() && !checksumAdded))
        {
            // The check character is added only when the result does not already end with it.
            if (result[result.Length - 1] != checksumChars[checksumChars.Length - 1])
            {
                foreach (char item in checksumChars)
                {
                    result += item.ToString();
                }
            }
            checksumAdded = true;

            if (GetCaption().Equals(string.Empty))
            {
                result = GetText();
                foreach (char item in checksumChars)
                {
                    result += item.ToString();
                }
            }
        }

        // preserve original text
        SetText(originalText);

        // append final text
        if (IsSplitCharacters())
        {
            // The check characters are appended to the stored text only after the original input
            // has been restored.
            foreach (char item in checksumChars)
            {
                SetText(GetText() + item);
            }
        }

        checksumAdded = true;

        // With no caption, the returned result is rebuilt from the original text plus the check
        // characters.
        if (GetCaption().Equals(string.Empty))
        {
            result = originalText;
            foreach (char item in checksumChars)
            {
                result += item.ToString();
            }
        }

        return result;
    }
    #endregion

    /// <summary>
    /// Turns each two-digit decimal pair into the character with that code, padding odd lengths
    /// first; for example, "6566" becomes "AB".
    /// </summary>
    protected string DecodeHexPairs(string src)
    {
        System.Text.StringBuilder sb = new System.Text.StringBuilder();

        string temp = src;

        if ((src.Length % 2) == 1)
        {
            temp = StringResolver.Decode(-75684773) + temp;
        }

        for (int i = 0; i < temp.Length; i += 2)
        {
            char c = (char)int.Parse(temp.Substring(i, 2));
            sb.Append(c);
        }

        return sb.ToString();
    }

    /// <summary>
    /// Sets the leading and trailing marker characters and a validation pattern.
    /// </summary>
    private void Initialize()
    {
        SetLeadingMarker('\u0087');
        SetTrailingMarker('\u0088');
        SetValidationPattern(StringResolver.Decode(-75511123));
    }

    /// <summary>
    /// Searches the glyph table linearly by index and returns '\0' when no glyph has that index.
    /// </summary>
    private char FindCharByIndex(int value)
    {
        foreach (var item in GetGlyphsByChar())
        {
            var glyph = item.Value;
            if (glyph.Index() == value)
            {
                return glyph.Code();
            }
        }

        return '\0';
    }


    protected override List<byte[]> GetGlyphRows()
    {
        string text = GetText();
        pairMode = false;

        CharSymbolTable symbols = new CharSymbolTable();
        Code128CEncoder codeSet = new Code128CEncoder();

        int p = 1;
        int checksum = 0;

        // start symbols
        List<byte[]> result = new List<byte[]>();

        // The start symbol depends on whether the first two characters name a pair glyph. Its
        // index enters the checksum with weight 1, and because p is still 1, the first data symbol
        // also gets weight 1.
        if (text.Length >= 2 && codeSet.GetGlyphsByName().ContainsKey(text.Substring(0, 2)))
        {
            result.Add(codeSet.GetGlyphsByName()[StringResolver.Decode(-75511268)].Data());
            checksum += p * codeSet.GetGlyphsByName()[StringResolver.Decode(-75511268)].Index();
        }
        else
        {
            result.Add(codeSet.GetGlyphsByName()[StringResolver.Decode(-75511251)].Data());
            checksum += p * codeSet.GetGlyphsByName()[StringResolver.Decode(-75511251)].Index();
        }

        bool charMode = false;

        // data symbols
        string remaining = text;
        while (remaining.Length > 0)
        {
            // A lone final character is always encoded as a single glyph, preceded by the switch
            // glyph if it directly follows pair glyphs.
            if (remaining.Length == 1)
            { // we have the last
                char last = remaining[0];

                if (!charMode && pairMode)
                {
                    result.Add(codeSet.GetGlyphsByName()[StringResolver.Decode(-75511246)].Data());
                    checksum += (p++) * codeSet.GetGlyphsByName()[StringResolver.Decode(-75511246)].Index();
                }

                result.Add(symbols.GetGlyphsByChar()[last].Data());
                checksum += (p++) * symbols.GetGlyphsByChar()[last].Index();
                charMode = true;
                break;
            }

            string pair = remaining.Substring(0, 2);
            // Pairs are used only until the first single-character glyph; once charMode is set,
            // the rest of the text stays as single characters.
            if (!charMode && codeSet.GetGlyphsByName().ContainsKey(pair))
            { // we have a couple of digits, and we are in A or B type
                result.Add(codeSet.GetGlyphsByName()[pair].Data());
                checksum += (p++) * codeSet.GetGlyphsByName()[pair].Index();

                // eliminate the processes characters from the string
                remaining = remaining.Remove(0, 2);
                pairMode = true;
                charMode = false;
            }
            else
            {
                // The switch glyph is emitted only once, on leaving pair mode, because charMode is
                // set right after.
                if (!charMode && pairMode)
                {
                    result.Add(codeSet.GetGlyphsByName()[StringResolver.Decode(-75511246)].Data());
                    checksum += (p++) * codeSet.GetGlyphsByName()[StringResolver.Decode(-75511246)].Index();
                }

                // Both characters of a non-pair chunk are sent as separate glyphs, each with its
                // own weight.
                result.Add(symbols.GetGlyphsByChar()[pair[0]].Data());
                checksum += (p++) * symbols.GetGlyphsByChar()[pair[0]].Index();

                result.Add(symbols.GetGlyphsByChar()[pair[1]].Data());
                checksum += (p++) * symbols.GetGlyphsByChar()[pair[1]].Index();

                // eliminate the processes characters from the string
                remaining = remaining.Remove(0, 2);
                charMode = true;
            }
        }

        // checksum           
        if (charMode)
        {
            char checkChar = symbols.GetCharForValue(checksum % 103);

            result.Add(symbols.GetGlyphsByChar()[checkChar].Data());
        }
        else
        {
            var checkValue = (checksum % 103).ToString();
            if (checkValue.Length == 1)
            {
                // Values below 10 are padded to two characters to match the pair table's keys.
                checkValue = StringResolver.Decode(-75684773) + checkValue;
            }

            result.Add(codeSet.GetGlyphsByName()[checkValue].Data());
        }

        // pairMode is reset here so the next encoding, on any instance, starts outside pair mode.
        pairMode = false;
        // stop symbol
        result.Add(codeSet.GetGlyphsByName()[StringResolver.Decode(-75510834)].Data());

        return result;
    }
}
