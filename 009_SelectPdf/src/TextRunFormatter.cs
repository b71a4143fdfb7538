/*
 * Turns a sequence of TextElement4 runs into one string of PDF text operands, encoding each
 * character through the code table that the supplied EmbeddedFont2 calls for. FormatText first
 * splits the runs into consecutive groups, those whose GetIsActive is true and the rest. It stores
 * each group's text under a numbered key, then walks those keys. Text is encoded through the
 * font's code-to-name map, the symbolCodes table or ConvertZapfDingbats, and active groups get a
 * width appended from MeasureWidth. MeasureWidth reads widths from standard-font metrics returned
 * by FontLoader2 or from the font's own glyph index map, adding two spacing terms per element.
 * symbolCodes is the only table the class builds itself, and it is filled on first use.
 */
using System;
using System.Collections.Generic;
using System.Linq;

/// <summary>
/// Nothing inside the class assigns runs or fontName and no constructor is declared, so both fields
/// must be set from outside before FormatText is called. On the glyph-index path, fontName is also
/// searched with its first and last characters removed, so it needs at least two characters there.
/// One instance keeps its symbolCodes table across calls.
/// </summary>
internal sealed class TextRunFormatter
{
    // reference to the base 14 font name
    internal string fontName;
    /// <summary>
    /// Gets the glyph sets.
    /// </summary>
    /// <value>The glyph sets.</value>
    internal TextElement4[] runs;
    // The character codes of the symbol font encoding.
    private Dictionary<char, int> symbolCodes;
    /// <summary>
    /// Gets the PDF string.
    /// </summary>
    /// <param name="f">The font object.</param>
    /// <returns>The PDF string representing the font's name.</returns>
    internal string FormatText(EmbeddedFont2 f)
    {
        // A null runs array short-circuits to the raw fontName. An empty array passes through both
        // loops without adding anything, so the method returns an empty string rather than the
        // font name.
        if (this.runs == null)
        {
            return this.fontName;
        }
        else
        {
            // i is shared by both character loops below; each loop resets it to 0, so reusing it
            // across chunks is harmless.
            int i;
            string handled = string.Empty;
            string unhandled = string.Empty;
            string bindText = string.Empty;
            List<TextElement4> glyphs = new List<TextElement4>();
            // textChunckCollection maps a generated key to the text of one group.
            // handledCollection maps the same key to that group's elements, so MeasureWidth can
            // later be given exactly the elements whose text was written.
            Dictionary<string, string> textChunckCollection = new Dictionary<string, string>();
            int unhandledNumber = 0;
            int handledNumber = 0;
            Dictionary<string, TextElement4[]> handledCollection = new Dictionary<string, TextElement4[]>();

            // These assignments repeat the initial values, so every pass starts from empty buffers
            // and zero counters.
            bindText = string.Empty;
            glyphs = new List<TextElement4>();
            unhandled = string.Empty;
            unhandledNumber = 0;
            handledNumber = 0;
            // build the text chuck collection
            foreach (TextElement4 glyph in this.runs)
            {
                // An active element extends the current active group. If inactive text was
                // pending, it is flushed first under a key made from a decoded prefix plus
                // unhandledNumber, so a group is always stored before the one that follows it.
                if (glyph.GetIsActive())
                {
                    if (unhandled != string.Empty)
                    {
                        textChunckCollection.Add(StringResolver.Decode(-75586366) + unhandledNumber++, unhandled);
                        unhandled = string.Empty;
                    }

                    // Both the element and its title are kept: the title text becomes the chunk
                    // value and the element list is measured later.
                    glyphs.Add(glyph);
                    bindText += glyph.GetTitle();
                    continue;
                }

                // Reaching an inactive element closes any open active group. Its elements are
                // copied into handledCollection and its text into textChunckCollection under the
                // same key, so the two lookups stay paired. Example: titles a and b active, then c
                // inactive, give one key numbered 0 whose value is ab with two elements, and c
                // starts the pending inactive text.
                if (bindText != string.Empty)
                {
                    // handledNumber is post-incremented, so the first active group is numbered 0,
                    // the next 1, and so on within one call.
                    string binder = StringResolver.Decode(-75586341) + handledNumber++;
                    handledCollection.Add(binder, glyphs.ToArray());
                    // ToArray already made a separate array, so clearing and replacing the list
                    // cannot change what was stored.
                    glyphs.Clear();
                    glyphs = new List<TextElement4>();
                    textChunckCollection.Add(binder, bindText);
                    bindText = string.Empty;
                }

                // A title equal to either of two decoded strings gets a third decoded string
                // placed before it when it joins the inactive text. continue keeps it from being
                // appended a second time by the line below.
                if (glyph.GetTitle() == StringResolver.Decode(-75670664) || glyph.GetTitle() == StringResolver.Decode(-75670783))
                {
                    unhandled += StringResolver.Decode(-75673235) + glyph.GetTitle();
                    continue;
                }

                // Every other inactive title is appended unchanged to the pending inactive text.
                unhandled = unhandled + glyph.GetTitle();
            }

            // After the loop, a trailing active group is flushed the same way, so the last group
            // is never lost. The counters only increase within one call, so keys built from the
            // same prefix never collide in Add.
            if (bindText != string.Empty)
            {
                string binder = StringResolver.Decode(-75586341) + handledNumber++;
                handledCollection.Add(binder, glyphs.ToArray());
                textChunckCollection.Add(binder, bindText);
                glyphs.Clear();
                glyphs = new List<TextElement4>();
                bindText = string.Empty;
            }

            // A trailing inactive run is flushed last, so it comes after any active group that
            // preceded it.
            if (unhandled != string.Empty)
            {
                textChunckCollection.Add(StringResolver.Decode(-75586366) + unhandledNumber++, unhandled);
                unhandled = string.Empty;
            }

            // loop through the collection
            foreach (KeyValuePair<string, string> chunk in textChunckCollection)
            {
                // Only chunks whose key contains this decoded marker produce text output; the
                // branch below picks the encoding from the font's base name and maps.
                if (chunk.Key.Contains(StringResolver.Decode(-75685646)))
                {
                    // unicodeConvertText collects this chunk's converted characters and starts
                    // empty for each chunk.
                    string unicodeConvertText = string.Empty;
                    // check the font type
                    if (f.GetBaseFontName() == StringResolver.Decode(-75528296) || (f.GetBaseFontName() == string.Empty && f.GetCodeToNameMap() != null && f.GetCodeToNameMap().Count > 0))
                    {
                        // This branch runs when the base font name equals one decoded name, or
                        // when it is empty but the font carries a non-empty code-to-name map. Each
                        // character is compared with the names in that map and replaced by the
                        // matching code. Example: if the map holds code 65 under the name A, the
                        // character A becomes code 65. A character with no entry keeps its own
                        // code point.
                        string value = chunk.Value;
                        for (i = 0; i < value.Length; i++)
                        {
                            // Characters are handled one at a time, so each input character yields
                            // exactly one output character.
                            char word = value[i];
                            // Look up the code of the character.
                            double code = this.FindCodeByName(f.GetCodeToNameMap(), word.ToString());
                            // The double code is cast straight to a char, so the converted text
                            // holds one UTF-16 unit per input character.
                            unicodeConvertText += ((char)code).ToString();
                        }
                    }
                    else if (f.GetBaseFontName() == StringResolver.Decode(-75517411))
                    {
                        // symbolCodes is built only when it is missing or empty, on the first
                        // chunk that needs it, and is kept for later calls on this instance.
                        if (this.symbolCodes == null || this.symbolCodes.Count <= 0)
                        {
                            this.InitializeSymbolCodes();
                        }

                        string tempText = string.Empty;
                        // vl is the chunk text; tempText gathers its encoded form before it is
                        // added to unicodeConvertText.
                        string vl = chunk.Value;
                        for (i = 0; i < vl.Length; i++)
                        {
                            char tempWord = vl[i];
                            // A character found in symbolCodes is written as a decoded prefix
                            // followed by its code in base 8. The space is excluded even though
                            // the table maps it to 127. Example: Ä maps to 128, which
                            // Convert.ToString(128, 8) writes as 200.
                            if (this.symbolCodes.ContainsKey(tempWord) && tempWord != ' ')
                            {
                                tempText += StringResolver.Decode(-75673235) + Convert.ToString(this.symbolCodes[tempWord], 8);
                            }
                            else
                            {
                                // Characters not in the table, and every space, are copied
                                // unchanged.
                                tempText += tempWord.ToString();
                            }
                        }

                        unicodeConvertText += tempText;
                    }
                    else
                    {
                        // A font that matches neither base-name test keeps the chunk text
                        // unchanged.
                        unicodeConvertText += chunk.Value;
                    }

                    // Hex output applies only to the first decoded base name. The empty-base-name
                    // case shares the code mapping above, but it goes to the else branch and is
                    // written as delimited text.
                    if (f.GetBaseFontName() == StringResolver.Decode(-75528296))
                    {
                        // get the hex string
                        string hex = TextValue.ToHexString(TextValue.GetBytes(unicodeConvertText, false));
                        // The hex text is wrapped by CreateTextValue, read back as bytes with no
                        // document, and rewritten as hex through a new TextValue. The result is
                        // appended without the delimiters that the else branch adds.
                        byte[] beHex = this.CreateTextValue(hex).GetBytes((Document3)null);
                        handled += new TextValue(beHex).ToHexString();
                    }
                    else
                    {
                        // Other fonts get their text between two decoded delimiters, opened here
                        // and closed after the converted text.
                        handled += StringResolver.Decode(-75670664);
                        // ZapfDingbats substitution runs only for the font name that
                        // GetStandardFont maps to Standard14Font.ZapfDingbats, and only when the
                        // font is not embedded. An embedded font keeps the characters as converted
                        // above.
                        if ((f.GetFontName() == StringResolver.Decode(-75518326)) && (!f.IsEmbedded))
                        {
                            handled += this.ConvertZapfDingbats(unicodeConvertText, f);
                        }
                        else
                        {
                            // All other fonts append the converted text as it is.
                            handled += unicodeConvertText;
                        }

                        // Closing delimiter, written even when the converted text is empty.
                        handled += StringResolver.Decode(-75670783);
                    }
                }

                // Chunks whose key contains this second decoded marker look up their elements in
                // handledCollection by that same key. They append a decoded prefix, the width from
                // MeasureWidth and a decoded suffix.
                if (chunk.Key.Contains(StringResolver.Decode(-75685821)))
                {
                    // The width is formatted with the invariant culture, so it is written with a
                    // point as PDF number syntax requires, whatever the current culture.
                    handled = handled + StringResolver.Decode(-75586352) + this.MeasureWidth(handledCollection[chunk.Key], f).ToString(System.Globalization.CultureInfo.InvariantCulture) + StringResolver.Decode(-75665965);
                }
            }

            // handled is the concatenation of every chunk's output, in the order in which
            // textChunckCollection enumerates its entries.
            return handled;
        }
    }
    /// <summary>
    /// Converts the input string to ZapfDingbats codes.
    /// </summary>
    /// <param name="text">the input string</param>
    /// <param name="font">the appled font</param>
    private string ConvertZapfDingbats(string text, EmbeddedFont2 font)
    {
        // value holds the code chosen by the current case. handledText starts null, and string
        // concatenation treats null as empty, so the first append yields just that character. An
        // empty input never enters the loop, and the method returns null.
        char value = '\0';
        string handledText = null;
        char character;
        // Every listed case parses a decoded hexadecimal string with Convert.ToInt32(s, 16) and
        // appends that single code as a char. In these cases one input character always adds
        // exactly one output character.
        for (var c = 0; c < text.Length; c++)
        {
            character = text[c];
            switch (character)
            {
                // The space also gets a fixed code rather than passing through unchanged.
                case ' ':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511035), 16);
                    handledText += value.ToString();
                    break;
                // Arrow characters from the Arrows block map here; more arrow dingbats follow
                // further down.
                case '\u2192':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519650), 16);
                    handledText += value.ToString();
                    break;
                case '\u2194':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519657), 16);
                    handledText += value.ToString();
                    break;
                case '\u2195':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519636), 16);
                    handledText += value.ToString();
                    break;
                // The circled digits U+2460 to U+2469 map in order, one case each.
                case '\u2460':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519756), 16);
                    handledText += value.ToString();
                    break;
                case '\u2461':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519859), 16);
                    handledText += value.ToString();
                    break;
                case '\u2462':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75759578), 16);
                    handledText += value.ToString();
                    break;
                case '\u2463':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519846), 16);
                    handledText += value.ToString();
                    break;
                case '\u2464':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519853), 16);
                    handledText += value.ToString();
                    break;
                case '\u2465':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519832), 16);
                    handledText += value.ToString();
                    break;
                case '\u2466':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519839), 16);
                    handledText += value.ToString();
                    break;
                case '\u2467':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519810), 16);
                    handledText += value.ToString();
                    break;
                case '\u2468':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519817), 16);
                    handledText += value.ToString();
                    break;
                case '\u2469':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519924), 16);
                    handledText += value.ToString();
                    break;
                // A few box-drawing and geometric shapes, U+254D, U+25A0, U+25B2, U+25BC and
                // U+25CF, are also accepted.
                case '\u254D':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519067), 16);
                    handledText += value.ToString();
                    break;
                case '\u25A0':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519054), 16);
                    handledText += value.ToString();
                    break;
                case '\u25B2':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511450), 16);
                    handledText += value.ToString();
                    break;
                case '\u25BC':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511425), 16);
                    handledText += value.ToString();
                    break;
                case '\u25CF':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519060), 16);
                    handledText += value.ToString();
                    break;
                // From here most cases follow the Dingbats block from U+2701 in order. A few
                // characters from other blocks, such as U+260E, U+261B, U+261E and U+2605, are
                // interleaved among them.
                case '\u2701':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511022), 16);
                    handledText += value.ToString();
                    break;
                case '\u2702':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75510997), 16);
                    handledText += value.ToString();
                    break;
                case '\u2703':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511008), 16);
                    handledText += value.ToString();
                    break;
                case '\u2704':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75510983), 16);
                    handledText += value.ToString();
                    break;
                case '\u260E':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75510986), 16);
                    handledText += value.ToString();
                    break;
                case '\u2706':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511601), 16);
                    handledText += value.ToString();
                    break;
                case '\u2707':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511612), 16);
                    handledText += value.ToString();
                    break;
                case '\u2708':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511587), 16);
                    handledText += value.ToString();
                    break;
                case '\u2709':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511574), 16);
                    handledText += value.ToString();
                    break;
                case '\u261B':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519306), 16);
                    handledText += value.ToString();
                    break;
                case '\u261E':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519409), 16);
                    handledText += value.ToString();
                    break;
                case '\u270C':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519420), 16);
                    handledText += value.ToString();
                    break;
                case '\u270D':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519395), 16);
                    handledText += value.ToString();
                    break;
                case '\u270E':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519382), 16);
                    handledText += value.ToString();
                    break;
                case '\u270F':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519389), 16);
                    handledText += value.ToString();
                    break;
                case '\u2710':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511581), 16);
                    handledText += value.ToString();
                    break;
                case '\u2711':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511560), 16);
                    handledText += value.ToString();
                    break;
                case '\u2712':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511567), 16);
                    handledText += value.ToString();
                    break;
                case '\u2713':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511666), 16);
                    handledText += value.ToString();
                    break;
                case '\u2714':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511673), 16);
                    handledText += value.ToString();
                    break;
                case '\u2715':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511652), 16);
                    handledText += value.ToString();
                    break;
                case '\u2716':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511659), 16);
                    handledText += value.ToString();
                    break;
                case '\u2717':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511646), 16);
                    handledText += value.ToString();
                    break;
                case '\u2718':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511621), 16);
                    handledText += value.ToString();
                    break;
                case '\u2719':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511632), 16);
                    handledText += value.ToString();
                    break;
                case '\u271A':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519368), 16);
                    handledText += value.ToString();
                    break;
                case '\u271B':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519375), 16);
                    handledText += value.ToString();
                    break;
                case '\u271C':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519474), 16);
                    handledText += value.ToString();
                    break;
                case '\u271D':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519481), 16);
                    handledText += value.ToString();
                    break;
                case '\u271E':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519460), 16);
                    handledText += value.ToString();
                    break;
                case '\u271F':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519467), 16);
                    handledText += value.ToString();
                    break;
                case '\u2720':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511735), 16);
                    handledText += value.ToString();
                    break;
                case '\u2721':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511738), 16);
                    handledText += value.ToString();
                    break;
                case '\u2722':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511713), 16);
                    handledText += value.ToString();
                    break;
                case '\u2723':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511724), 16);
                    handledText += value.ToString();
                    break;
                case '\u2724':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511699), 16);
                    handledText += value.ToString();
                    break;
                case '\u2725':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511686), 16);
                    handledText += value.ToString();
                    break;
                case '\u2726':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511693), 16);
                    handledText += value.ToString();
                    break;
                case '\u2727':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511800), 16);
                    handledText += value.ToString();
                    break;
                case '\u2605':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511807), 16);
                    handledText += value.ToString();
                    break;
                case '\u2729':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511778), 16);
                    handledText += value.ToString();
                    break;
                case '\u272A':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519454), 16);
                    handledText += value.ToString();
                    break;
                case '\u272B':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519429), 16);
                    handledText += value.ToString();
                    break;
                case '\u272C':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519440), 16);
                    handledText += value.ToString();
                    break;
                case '\u272D':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519031), 16);
                    handledText += value.ToString();
                    break;
                case '\u272E':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519034), 16);
                    handledText += value.ToString();
                    break;
                case '\u272F':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519009), 16);
                    handledText += value.ToString();
                    break;
                case '\u2730':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511785), 16);
                    handledText += value.ToString();
                    break;
                case '\u2731':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511764), 16);
                    handledText += value.ToString();
                    break;
                case '\u2732':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511771), 16);
                    handledText += value.ToString();
                    break;
                case '\u2733':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511758), 16);
                    handledText += value.ToString();
                    break;
                case '\u2734':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511349), 16);
                    handledText += value.ToString();
                    break;
                case '\u2735':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511360), 16);
                    handledText += value.ToString();
                    break;
                case '\u2736':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511335), 16);
                    handledText += value.ToString();
                    break;
                case '\u2737':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511338), 16);
                    handledText += value.ToString();
                    break;
                case '\u2738':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511313), 16);
                    handledText += value.ToString();
                    break;
                case '\u2739':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511324), 16);
                    handledText += value.ToString();
                    break;
                case '\u273A':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519020), 16);
                    handledText += value.ToString();
                    break;
                case '\u273B':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75518995), 16);
                    handledText += value.ToString();
                    break;
                case '\u273C':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75518982), 16);
                    handledText += value.ToString();
                    break;
                case '\u273D':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75518989), 16);
                    handledText += value.ToString();
                    break;
                case '\u273E':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519096), 16);
                    handledText += value.ToString();
                    break;
                case '\u273F':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519103), 16);
                    handledText += value.ToString();
                    break;
                case '\u2740':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511299), 16);
                    handledText += value.ToString();
                    break;
                case '\u2741':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511414), 16);
                    handledText += value.ToString();
                    break;
                case '\u2742':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511421), 16);
                    handledText += value.ToString();
                    break;
                case '\u2743':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511400), 16);
                    handledText += value.ToString();
                    break;
                case '\u2744':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511407), 16);
                    handledText += value.ToString();
                    break;
                case '\u2745':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511378), 16);
                    handledText += value.ToString();
                    break;
                case '\u2746':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511385), 16);
                    handledText += value.ToString();
                    break;
                case '\u2747':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511364), 16);
                    handledText += value.ToString();
                    break;
                case '\u2748':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511371), 16);
                    handledText += value.ToString();
                    break;
                case '\u2749':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511486), 16);
                    handledText += value.ToString();
                    break;
                case '\u274A':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519074), 16);
                    handledText += value.ToString();
                    break;
                case '\u274B':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519081), 16);
                    handledText += value.ToString();
                    break;
                case '\u274F':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519157), 16);
                    handledText += value.ToString();
                    break;
                case '\u2750':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511461), 16);
                    handledText += value.ToString();
                    break;
                case '\u2751':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511472), 16);
                    handledText += value.ToString();
                    break;
                case '\u2752':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511447), 16);
                    handledText += value.ToString();
                    break;
                case '\u27C6':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511436), 16);
                    handledText += value.ToString();
                    break;
                case '\u2756':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511539), 16);
                    handledText += value.ToString();
                    break;
                case '\u25D7':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511526), 16);
                    handledText += value.ToString();
                    break;
                case '\u2758':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511533), 16);
                    handledText += value.ToString();
                    break;
                case '\u2759':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511512), 16);
                    handledText += value.ToString();
                    break;
                case '\u275A':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519168), 16);
                    handledText += value.ToString();
                    break;
                case '\u275B':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519143), 16);
                    handledText += value.ToString();
                    break;
                case '\u275C':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519146), 16);
                    handledText += value.ToString();
                    break;
                case '\u275D':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519121), 16);
                    handledText += value.ToString();
                    break;
                case '\u275E':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519132), 16);
                    handledText += value.ToString();
                    break;
                // Private Use Area characters U+F8D7 to U+F8E4 sit among the Dingbats cases and
                // get their own codes.
                case '\uF8D7':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511519), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8D8':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511490), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8D9':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75511497), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8DA':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75512116), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8DB':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75512123), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8DC':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75512110), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8DD':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75512085), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8DE':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75512096), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8DF':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75512071), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8E0':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75512074), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8E1':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519107), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8E2':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519222), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8E3':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519229), 16);
                    handledText += value.ToString();
                    break;
                case '\uF8E4':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519208), 16);
                    handledText += value.ToString();
                    break;
                case '\u2761':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519215), 16);
                    handledText += value.ToString();
                    break;
                case '\u2762':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519186), 16);
                    handledText += value.ToString();
                    break;
                case '\u2763':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519193), 16);
                    handledText += value.ToString();
                    break;
                case '\u2764':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519172), 16);
                    handledText += value.ToString();
                    break;
                case '\u2765':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519179), 16);
                    handledText += value.ToString();
                    break;
                case '\u2766':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519806), 16);
                    handledText += value.ToString();
                    break;
                case '\u2767':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519781), 16);
                    handledText += value.ToString();
                    break;
                // The card suit symbols U+2660, U+2663, U+2665 and U+2666 each map to their own
                // code.
                case '\u2663':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519792), 16);
                    handledText += value.ToString();
                    break;
                case '\u2666':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519767), 16);
                    handledText += value.ToString();
                    break;
                case '\u2665':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519770), 16);
                    handledText += value.ToString();
                    break;
                case '\u2660':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519745), 16);
                    handledText += value.ToString();
                    break;
                // The negative and plain circled digits U+2776 to U+2793 map one by one.
                case '\u2776':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519931), 16);
                    handledText += value.ToString();
                    break;
                case '\u2777':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519918), 16);
                    handledText += value.ToString();
                    break;
                case '\u2778':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519893), 16);
                    handledText += value.ToString();
                    break;
                case '\u2779':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519904), 16);
                    handledText += value.ToString();
                    break;
                case '\u277A':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519879), 16);
                    handledText += value.ToString();
                    break;
                case '\u277B':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519882), 16);
                    handledText += value.ToString();
                    break;
                case '\u277C':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519985), 16);
                    handledText += value.ToString();
                    break;
                case '\u277D':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519996), 16);
                    handledText += value.ToString();
                    break;
                case '\u277E':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519971), 16);
                    handledText += value.ToString();
                    break;
                case '\u277F':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519958), 16);
                    handledText += value.ToString();
                    break;
                case '\u2780':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75502052), 16);
                    handledText += value.ToString();
                    break;
                case '\u2781':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75502059), 16);
                    handledText += value.ToString();
                    break;
                case '\u2782':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519965), 16);
                    handledText += value.ToString();
                    break;
                case '\u2783':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519944), 16);
                    handledText += value.ToString();
                    break;
                case '\u2784':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519951), 16);
                    handledText += value.ToString();
                    break;
                case '\u2785':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519538), 16);
                    handledText += value.ToString();
                    break;
                case '\u2786':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519545), 16);
                    handledText += value.ToString();
                    break;
                case '\u2787':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519524), 16);
                    handledText += value.ToString();
                    break;
                case '\u2788':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519531), 16);
                    handledText += value.ToString();
                    break;
                case '\u2789':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519518), 16);
                    handledText += value.ToString();
                    break;
                case '\u278A':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519493), 16);
                    handledText += value.ToString();
                    break;
                case '\u278B':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519504), 16);
                    handledText += value.ToString();
                    break;
                case '\u278C':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519607), 16);
                    handledText += value.ToString();
                    break;
                case '\u278D':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519610), 16);
                    handledText += value.ToString();
                    break;
                case '\u278E':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519585), 16);
                    handledText += value.ToString();
                    break;
                case '\u278F':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519596), 16);
                    handledText += value.ToString();
                    break;
                case '\u2790':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519571), 16);
                    handledText += value.ToString();
                    break;
                case '\u2791':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519558), 16);
                    handledText += value.ToString();
                    break;
                case '\u2792':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519565), 16);
                    handledText += value.ToString();
                    break;
                case '\u2793':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519672), 16);
                    handledText += value.ToString();
                    break;
                // Arrow dingbats U+2794 and U+2798 to U+27BE follow. U+2795 to U+2797 and U+27B0
                // have no case and go to default.
                case '\u2794':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519679), 16);
                    handledText += value.ToString();
                    break;
                case '\u2798':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519643), 16);
                    handledText += value.ToString();
                    break;
                case '\u2799':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519630), 16);
                    handledText += value.ToString();
                    break;
                case '\u279A':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519733), 16);
                    handledText += value.ToString();
                    break;
                case '\u279B':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519744), 16);
                    handledText += value.ToString();
                    break;
                case '\u279C':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519719), 16);
                    handledText += value.ToString();
                    break;
                case '\u279D':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519722), 16);
                    handledText += value.ToString();
                    break;
                case '\u279E':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519697), 16);
                    handledText += value.ToString();
                    break;
                case '\u279F':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519708), 16);
                    handledText += value.ToString();
                    break;
                case '\u27A0':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75519683), 16);
                    handledText += value.ToString();
                    break;
                case '\u27A1':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520310), 16);
                    handledText += value.ToString();
                    break;
                case '\u27A2':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520317), 16);
                    handledText += value.ToString();
                    break;
                case '\u27A3':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520296), 16);
                    handledText += value.ToString();
                    break;
                case '\u27A4':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520303), 16);
                    handledText += value.ToString();
                    break;
                case '\u27A5':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520274), 16);
                    handledText += value.ToString();
                    break;
                case '\u27A6':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520281), 16);
                    handledText += value.ToString();
                    break;
                case '\u27A7':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520260), 16);
                    handledText += value.ToString();
                    break;
                case '\u27A8':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520267), 16);
                    handledText += value.ToString();
                    break;
                case '\u27A9':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520382), 16);
                    handledText += value.ToString();
                    break;
                case '\u27AA':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520357), 16);
                    handledText += value.ToString();
                    break;
                case '\u27AB':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520368), 16);
                    handledText += value.ToString();
                    break;
                case '\u27AC':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520343), 16);
                    handledText += value.ToString();
                    break;
                case '\u27AD':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520346), 16);
                    handledText += value.ToString();
                    break;
                case '\u27AE':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520321), 16);
                    handledText += value.ToString();
                    break;
                case '\u27AF':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520332), 16);
                    handledText += value.ToString();
                    break;
                case '\u27B1':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75684100), 16);
                    handledText += value.ToString();
                    break;
                case '\u27B2':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75684107), 16);
                    handledText += value.ToString();
                    break;
                case '\u27B3':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75684222), 16);
                    handledText += value.ToString();
                    break;
                case '\u27B4':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75684197), 16);
                    handledText += value.ToString();
                    break;
                case '\u27B5':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75684208), 16);
                    handledText += value.ToString();
                    break;
                case '\u27B6':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75684183), 16);
                    handledText += value.ToString();
                    break;
                case '\u27B7':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75684186), 16);
                    handledText += value.ToString();
                    break;
                case '\u27B8':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75684161), 16);
                    handledText += value.ToString();
                    break;
                case '\u27B9':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75684172), 16);
                    handledText += value.ToString();
                    break;
                case '\u27BA':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520435), 16);
                    handledText += value.ToString();
                    break;
                case '\u27BB':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520422), 16);
                    handledText += value.ToString();
                    break;
                case '\u27BC':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520429), 16);
                    handledText += value.ToString();
                    break;
                case '\u27BD':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520408), 16);
                    handledText += value.ToString();
                    break;
                case '\u27BE':
                    value = (char)Convert.ToInt32(StringResolver.Decode(-75520415), 16);
                    handledText += value.ToString();
                    break;
                // Any character not listed arrives here. The character is the key of the font's
                // name-to-code map. When the key is found, the character itself is appended;
                // otherwise one fallback code is appended.
                default:
                    if (font.GetNameToCodeMap().ContainsKey(character.ToString()))
                    {
                        handledText += character.ToString();
                    }
                    else
                    {
                        // The fallback parses the same decoded hex string as the U+2708 case.
                        value = (char)Convert.ToInt32(StringResolver.Decode(-75511587), 16);
                        handledText += value.ToString();
                    }

                    break;
            }
        }

        // For a one-character input, the result is always exactly one character long; MeasureWidth
        // relies on this when it reads index 0.
        return handledText;
    }
    /// <summary>
    /// Initializes the character code map.
    /// </summary>
    private void InitializeSymbolCodes()
    {
        // A new dictionary replaces any earlier one. Dictionary.Add throws on a repeated key, so
        // each character below must appear only once. Codes run from 127 to 255 with 202 unused,
        // and FormatText never uses the space at 127 because it skips spaces.
        this.symbolCodes = new Dictionary<char, int>();
        this.symbolCodes.Add(' ', 127);
        // Codes 128 to 159 cover accented Latin letters, capitals first, then lower case.
        this.symbolCodes.Add('Ä', 128);
        this.symbolCodes.Add('Å', 129);
        this.symbolCodes.Add('Ç', 130);
        this.symbolCodes.Add('É', 131);
        this.symbolCodes.Add('Ñ', 132);
        this.symbolCodes.Add('Ö', 133);
        this.symbolCodes.Add('Ü', 134);
        this.symbolCodes.Add('á', 135);
        this.symbolCodes.Add('à', 136);
        this.symbolCodes.Add('â', 137);
        this.symbolCodes.Add('ä', 138);
        this.symbolCodes.Add('ã', 139);
        this.symbolCodes.Add('å', 140);
        this.symbolCodes.Add('ç', 141);
        this.symbolCodes.Add('é', 142);
        this.symbolCodes.Add('è', 143);
        this.symbolCodes.Add('ê', 144);
        this.symbolCodes.Add('ë', 145);
        this.symbolCodes.Add('í', 146);
        this.symbolCodes.Add('ì', 147);
        this.symbolCodes.Add('î', 148);
        this.symbolCodes.Add('ï', 149);
        this.symbolCodes.Add('ñ', 150);
        this.symbolCodes.Add('ó', 151);
        this.symbolCodes.Add('ò', 152);
        this.symbolCodes.Add('ô', 153);
        this.symbolCodes.Add('ö', 154);
        this.symbolCodes.Add('õ', 155);
        this.symbolCodes.Add('ú', 156);
        this.symbolCodes.Add('ù', 157);
        this.symbolCodes.Add('û', 158);
        this.symbolCodes.Add('ü', 159);
        // From 160 the table moves to typographic marks, currency signs and math operators, then
        // ligatures, more accented capitals and spacing accents up to 255.
        this.symbolCodes.Add('†', 160);
        this.symbolCodes.Add('°', 161);
        this.symbolCodes.Add('¢', 162);
        this.symbolCodes.Add('£', 163);
        this.symbolCodes.Add('§', 164);
        this.symbolCodes.Add('•', 165);
        this.symbolCodes.Add('¶', 166);
        this.symbolCodes.Add('ß', 167);
        this.symbolCodes.Add('®', 168);
        this.symbolCodes.Add('©', 169);
        this.symbolCodes.Add('™', 170);
        this.symbolCodes.Add('´', 171);
        this.symbolCodes.Add('¨', 172);
        this.symbolCodes.Add('≠', 173);
        this.symbolCodes.Add('Æ', 174);
        this.symbolCodes.Add('Ø', 175);
        this.symbolCodes.Add('∞', 176);
        this.symbolCodes.Add('±', 177);
        this.symbolCodes.Add('≤', 178);
        this.symbolCodes.Add('≥', 179);
        this.symbolCodes.Add('¥', 180);
        this.symbolCodes.Add('µ', 181);
        this.symbolCodes.Add('∂', 182);
        this.symbolCodes.Add('∑', 183);
        this.symbolCodes.Add('∏', 184);
        this.symbolCodes.Add('π', 185);
        this.symbolCodes.Add('∫', 186);
        this.symbolCodes.Add('ª', 187);
        this.symbolCodes.Add('º', 188);
        this.symbolCodes.Add('Ω', 189);
        this.symbolCodes.Add('æ', 190);
        this.symbolCodes.Add('ø', 191);
        this.symbolCodes.Add('¿', 192);
        this.symbolCodes.Add('¡', 193);
        this.symbolCodes.Add('¬', 194);
        this.symbolCodes.Add('√', 195);
        this.symbolCodes.Add('ƒ', 196);
        this.symbolCodes.Add('≈', 197);
        this.symbolCodes.Add('∆', 198);
        this.symbolCodes.Add('«', 199);
        this.symbolCodes.Add('»', 200);
        this.symbolCodes.Add('…', 201);
        this.symbolCodes.Add('À', 203);
        this.symbolCodes.Add('Ã', 204);
        this.symbolCodes.Add('Õ', 205);
        this.symbolCodes.Add('Œ', 206);
        this.symbolCodes.Add('œ', 207);
        this.symbolCodes.Add('–', 208);
        this.symbolCodes.Add('—', 209);
        this.symbolCodes.Add('“', 210);
        this.symbolCodes.Add('”', 211);
        this.symbolCodes.Add('‘', 212);
        this.symbolCodes.Add('’', 213);
        this.symbolCodes.Add('÷', 214);
        this.symbolCodes.Add('◊', 215);
        this.symbolCodes.Add('ÿ', 216);
        this.symbolCodes.Add('Ÿ', 217);
        this.symbolCodes.Add('⁄', 218);
        this.symbolCodes.Add('€', 219);
        this.symbolCodes.Add('‹', 220);
        this.symbolCodes.Add('›', 221);
        this.symbolCodes.Add('ﬁ', 222);
        this.symbolCodes.Add('ﬂ', 223);
        this.symbolCodes.Add('‡', 224);
        this.symbolCodes.Add('·', 225);
        // The ASCII comma is in the table, so in a symbol-font chunk a comma is written as the
        // prefix plus 342, the octal form of 226.
        this.symbolCodes.Add(',', 226);
        this.symbolCodes.Add('„', 227);
        this.symbolCodes.Add('‰', 228);
        this.symbolCodes.Add('Â', 229);
        this.symbolCodes.Add('Ê', 230);
        this.symbolCodes.Add('Á', 231);
        this.symbolCodes.Add('Ë', 232);
        this.symbolCodes.Add('È', 233);
        this.symbolCodes.Add('Í', 234);
        this.symbolCodes.Add('Î', 235);
        this.symbolCodes.Add('Ï', 236);
        this.symbolCodes.Add('Ì', 237);
        this.symbolCodes.Add('Ó', 238);
        this.symbolCodes.Add('Ô', 239);
        // A Private Use Area character takes code 240.
        this.symbolCodes.Add('\uF8FF', 240);
        this.symbolCodes.Add('Ò', 241);
        this.symbolCodes.Add('Ú', 242);
        this.symbolCodes.Add('Û', 243);
        this.symbolCodes.Add('Ù', 244);
        this.symbolCodes.Add('ı', 245);
        this.symbolCodes.Add('ˆ', 246);
        this.symbolCodes.Add('˜', 247);
        this.symbolCodes.Add('¯', 248);
        this.symbolCodes.Add('˘', 249);
        this.symbolCodes.Add('˙', 250);
        this.symbolCodes.Add('˚', 251);
        this.symbolCodes.Add('¸', 252);
        this.symbolCodes.Add('˝', 253);
        this.symbolCodes.Add('˛', 254);
        this.symbolCodes.Add('ˇ', 255);
    }

    /// <summary>
    /// Gets the key based on the value.
    /// </summary>
    /// <param name="dic">The collection dictionary.</param>
    /// <param name="value">The result key.</param>
    /// <returns>The result key.</returns>
    private double FindCodeByName(Dictionary<double, string> dic, string value)
    {
        // -1 marks no match, so a map entry whose key really is -1 is treated as missing.
        double returnValue = -1;
        // The search is linear over all entries and stops at the first name that equals value
        // exactly; with duplicate names, the first in enumeration order wins.
        foreach (KeyValuePair<double, string> val in dic)
        {
            if (value == val.Value)
            {
                returnValue = val.Key;
                break;
            }
        }

        if (returnValue == -1)
        {
            // With no match, the method falls back to the code point of the first character: for A
            // that is 65. value must not be empty, or value[0] throws; the callers here always
            // pass one-character strings.
            return value[0];
        }
        else
        {
            return returnValue;
        }
    }

    /// <summary>
    /// Gets the key value of the dictionary.
    /// </summary>
    /// <param name="dictionary">The collection dictionary</param>
    /// <returns>The key value of the dictionary.</returns>
    private double FindFontNameCode(Dictionary<double, string> dictionary)
    {
        // fontName loses its first and last characters before the search, so a five-character name
        // keeps its middle three. A fontName shorter than two characters makes Substring throw.
        string fontString = fontName.Substring(1, fontName.Length - 2);
        // Values and Keys of the same unmodified Dictionary enumerate in matching order, so index
        // i in one array pairs with index i in the other.
        string[] valueCollection = dictionary.Values.ToArray();
        double idValue = -1;

        // The loop never breaks, so if several entries carry the name, the last one wins.
        for (int i = 0; i < valueCollection.Length; i++)
        {
            if (fontString == valueCollection[i])
            {
                idValue = dictionary.Keys.ToArray()[i];
            }
        }

        // The result is -1 when nothing matched. MeasureWidth calls this method only after
        // ContainsValue has confirmed a match, so it receives a real key there.
        return idValue;
    }

    /// <summary>
    /// Encode the string.
    /// </summary>
    /// <param name="text">The input text.</param>
    /// <returns>The PDF text object.</returns>
    private TextValue CreateTextValue(string text)
    {
        // A null text is rejected with ArgumentNullException, whose parameter name is a decoded
        // string.
        string value = text;
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75586327));
        }

        string str = text;
        // The TextValue is built from the text and set to ASCII encoding before it is returned;
        // FormatText reads its bytes immediately afterwards.
        TextValue sdf = new TextValue(str);
        sdf.ToHexString(true);
        sdf.SetEncoding(TextValue.TextEncoding.ASCII);
        return sdf;
    }

    /// <summary>
    /// Gets the character's width according to the Base 14 font.
    /// </summary>
    /// <param name="glyphs">The character object collection.</param>
    /// <param name="self">The PDF object which can provide the collection</param>
    /// <returns>The character's width.</returns>
    private float MeasureWidth(TextElement4[] glyphs, EmbeddedFont2 self)
    {
        // width accumulates one term per element. The method returns 0 when the glyph index map is
        // null, or when the map is empty and no standard-font metrics can be found.
        GlyphInfo2 glyph = default;
        char character = '\0';
        float width = 0;

        if (self.GetGlyphIndexMap() != null)
        {
            if ((self.GetGlyphIndexMap().Count == 0))
            {
                // An empty glyph index map means widths come from standard-font metrics.
                // Enum.IsDefined with a string tests for an exact, case-sensitive member name of
                // Standard14Font. GetStandardFont then compares against its own decoded names and
                // falls back to Helvetica, so any member name it does not list is measured with
                // Helvetica metrics.
                if (Enum.IsDefined(typeof(Standard14Font), self.GetFontName()))
                {
                    // Metrics are fetched once per call for the font, style and size, then indexed
                    // for each element.
                    FontProperties2 afm = FontLoader2.GetFontMetrics(GetStandardFont(self.GetFontName()), (FontStyle2)self.GetFontStyle(), self.GetFontSize());
                    foreach (TextElement4 each in glyphs)
                    {
                        // For a non-embedded ZapfDingbats font, the character first goes through
                        // ConvertZapfDingbats, so the metric index follows the converted code and
                        // not the input code.
                        if (self.GetFontName() == StringResolver.Decode(-75518326))
                        {
                            if (!self.IsEmbedded)
                            {
                                glyph = each.GetText();
                                character = (char)glyph.GetCharCode();
                                // The metric array starts at code 32, so the index is the code
                                // minus 32. Example: a character converted to code 65 reads entry
                                // 33.
                                int index = this.ConvertZapfDingbats(character.ToString(), self)[0] - 32;
                                // Negative indexes, from codes below 32, and index 128, from code
                                // 160, are redirected to entry 0. Example: a tab, code 9, gives
                                // -23 and reads entry 0.
                                index = index >= 0 && index != 128 ? index : 0;
                                float wids = afm.GetContainer()[index];
                                // The divisor is the element's leading times its width, and the
                                // two extra terms add wids divided by it, scaled by GetX and by
                                // GetY. Example: wids 500, leading 2 and width 5 give far 10; with
                                // X 1 and Y 2 that adds 50 and 100, for 650 in total. A zero
                                // product gives float division by zero, which yields infinity or
                                // NaN instead of throwing.
                                float far = (float)(each.GetLeading() * each.GetWidth());
                                width += (float)(wids + wids / far * each.GetX() + wids / far * each.GetY());
                                // continue skips the generic lookup below, so the element is
                                // counted only once.
                                continue;
                            }
                        }

                        // All other standard fonts, and an embedded ZapfDingbats, index the
                        // metrics by the element's own char code.
                        glyph = each.GetText();
                        int id = glyph.GetCharCode() - 32;
                        id = id >= 0 && id != 128 ? id : 0;
                        float wid = afm.GetContainer()[id];
                        float fa = (float)(each.GetLeading() * each.GetWidth());
                        // Same spacing formula as the ZapfDingbats branch, applied to the
                        // unconverted code.
                        width += (float)(wid + wid / fa * each.GetX() + wid / fa * each.GetY());
                    }

                    return width;
                }
                else if (self.GetFontDictionary() != null && self.GetFontDictionary().ContainsKey(StringResolver.Decode(-75528016)))
                {
                    // When the font name is not a member name, the dictionary entry under a
                    // decoded key is read as a PdfName. Two decoded substrings are then removed
                    // from that name wherever they occur before the member-name test.
                    string name = ((self.GetFontDictionary().GetValue(StringResolver.Decode(-75528016)) as PdfName).GetName());
                    if (name.Contains(StringResolver.Decode(-75688555)))
                    {
                        name = name.Replace(StringResolver.Decode(-75688555), string.Empty);
                    }

                    if (name.Contains(StringResolver.Decode(-75670775)))
                    {
                        name = name.Replace(StringResolver.Decode(-75670775), string.Empty);
                    }

                    // Only a name that becomes an exact Standard14Font member name after the
                    // removals uses these metrics. No ZapfDingbats conversion is applied on this
                    // path, even for that font.
                    if (Enum.IsDefined(typeof(Standard14Font), name))
                    {
                        // Metrics come from the name taken from the dictionary, not from
                        // GetFontName, while style and size still come from the font object.
                        FontProperties2 afm = FontLoader2.GetFontMetrics(GetStandardFont(name), (FontStyle2)self.GetFontStyle(), self.GetFontSize());
                        foreach (TextElement4 each in glyphs)
                        {
                            glyph = each.GetText();
                            int index = glyph.GetCharCode() - 32;
                            index = index >= 0 && index != 128 ? index : 0;
                            float wids = afm.GetContainer()[index];
                            float far = (float)(each.GetLeading() * each.GetWidth());
                            width += (float)(wids + wids / far * each.GetX() + wids / far * each.GetY());
                        }

                        return width;
                    }
                }
            }
        }

        // A non-empty glyph index map supplies the widths directly, keyed by an integer code.
        if (self.GetGlyphIndexMap() != null && self.GetGlyphIndexMap().Count > 0)
        {
            foreach (TextElement4 each in glyphs)
            {
                // This test matches FormatText's code-mapping branch, so widths are looked up with
                // the same codes the text was written with.
                if (self.GetBaseFontName() == StringResolver.Decode(-75528296) || ((self.GetBaseFontName() == string.Empty) && (self.GetCodeToNameMap() != null && self.GetCodeToNameMap().Count > 0)))
                {
                    // id stays -1 unless fontName, stripped of its first and last characters, is
                    // itself a name in the code-to-name map. In that case every element of the
                    // group is measured at that one code.
                    double id = -1;
                    if (self.GetCodeToNameMap().ContainsValue(this.fontName.Substring(1, this.fontName.Length - 2)))
                    {
                        id = this.FindFontNameCode(self.GetCodeToNameMap());
                    }

                    if (id == -1)
                    {
                        // The title's first character is used when it is non-zero and the glyph's
                        // char code is 0; otherwise the glyph's char code is used. Example: title
                        // X with char code 0 looks up X, while title X with char code 88 looks up
                        // code 88 as a character.
                        bool useTitle = false;
                        if (each.GetTitle()[0] != 0)
                        {
                            glyph = each.GetText();
                            useTitle = glyph.GetCharCode() == 0;
                        }

                        if (useTitle)
                        {
                            character = each.GetTitle()[0];
                        }
                        else
                        {
                            glyph = each.GetText();
                            character = (char)glyph.GetCharCode();
                        }

                        // The chosen character is turned back into a code through the code-to-name
                        // map, falling back to its own code point.
                        id = this.FindCodeByName(self.GetCodeToNameMap(), character.ToString());
                    }

                    // The (int) cast truncates the double. A code missing from the glyph index map
                    // leaves thew at 0, so that element adds no width. thew is an int, but fac is
                    // a float, so thew / fac is floating-point division.
                    self.GetGlyphIndexMap().TryGetValue((int)id, out int thew);
                    float fac = (float)(each.GetLeading() * each.GetWidth());
                    width += (float)(thew + thew / fac * each.GetX() + thew / fac * each.GetY());
                }
                else
                {
                    // For other fonts, the char code is used when the glyph id is non-zero, and
                    // the title's first character otherwise.
                    glyph = each.GetText();
                    int code = 0;
                    if (glyph.GetGlyphId() != 0)
                    {
                        glyph = each.GetText();
                        code = glyph.GetCharCode();
                    }
                    else
                    {
                        code = each.GetTitle()[0];
                    }

                    // A code present in the glyph index map contributes its stored width, with the
                    // same two spacing terms.
                    if (self.GetGlyphIndexMap().ContainsKey(code))
                    {
                        float thewe = self.GetGlyphIndexMap()[code];
                        float fac = (float)(each.GetLeading() * each.GetWidth());
                        width += (float)(thewe + thewe / fac * each.GetX() + thewe / fac * each.GetY());
                    }
                    else
                    {
                        // For one decoded base font name, a code missing from the map is traced
                        // back through the font's string map. FindKeyByValue finds the key whose
                        // value is this character and parses it as the glyph index key. For any
                        // other base name, the element adds nothing.
                        if ((self.GetBaseFontName() == StringResolver.Decode(-75528045)))
                        {
                            float these = self.GetGlyphIndexMap()[this.FindKeyByValue(self.GetStringMap(), (char)code)];
                            float fac = (float)(each.GetLeading() * each.GetWidth());
                            width += (float)(these + these / fac * each.GetX() + these / fac * each.GetY());
                        }
                    }
                }
            }
        }

        // Elements that matched no branch leave width unchanged, so the total is the sum of the
        // widths that were found.
        return width;
    }

    /// <summary>
    /// Gets the dictionary's kay based on the value from the Dictionary&lt;string, string&gt; object.
    /// </summary>
    /// <param name="dic">The Dictionary&lt;string, string&gt; object.</param>
    /// <param name="character">The character to look up.</param>
    /// <returns>The key value.</returns>
    private int FindKeyByValue(Dictionary<string, string> dic, char character)
    {
        // key stays 0 when no value matches, and int.TryParse sets it to 0 when the matched key is
        // not an integer, so both cases return 0.
        int key = 0;
        // The search is linear, and the first match in enumeration order ends it.
        foreach (KeyValuePair<string, string> val in dic)
        {
            if (val.Value == character.ToString())
            {
                int.TryParse(val.Key, out key);
                break;
            }
        }

        return key;
    }

    /// <summary>
    /// Gets the base 14 font.
    /// </summary>
    /// <param name="fontName">The base 14 font's name.</param>
    /// <returns>The font object</returns>
    private Standard14Font GetStandardFont(string fontName)
    {
        // Five decoded names map to five Standard14Font members, checked one after another. The
        // style is not derived from the name; MeasureWidth passes it separately to GetFontMetrics.
        if (fontName == StringResolver.Decode(-75498699))
        {
            return Standard14Font.Helvetica;
        }

        if (fontName == StringResolver.Decode(-75598699))
        {
            return Standard14Font.Courier;
        }

        if (fontName == StringResolver.Decode(-75626602))
        {
            return Standard14Font.TimesRoman;
        }

        if (fontName == StringResolver.Decode(-75598736))
        {
            return Standard14Font.Symbol;
        }

        if (fontName == StringResolver.Decode(-75518326))
        {
            return Standard14Font.ZapfDingbats;
        }

        // Any name that matches none of the five falls back to Helvetica.
        return Standard14Font.Helvetica;
    }
}
