/*
 * Turns strings taken from PDF text into output text for an embedded font. Each character is
 * looked up in the font's maps, and backslash escapes are handled along the way. DecodeWithMap and
 * EncodeWithMap walk the input one char at a time through double-keyed maps (GetCodeToNameMap,
 * arhe, extraUnicodeMap). ResolveEscapes unescapes the whole string first and then maps each char
 * through the string-keyed GetStringMap. Lookups also leave reverse entries behind: EncodeWithMap
 * fills GetGidToCodeMap and ResolveEscapes fills aril, each keeping the first value written for a
 * key. GetGlyphName, ExtractBracketed and ComputeChecksum do not touch the maps: they name single
 * characters, list the contents of angle-bracket tokens and sum a byte table.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

internal sealed partial class EmbeddedFont2
{
    /// <summary>
    /// Builds the result by walking text one char at a time and appending either the font's mapped
    /// string or the raw char. A char with an entry in GetCodeToNameMap normally yields that entry,
    /// but the raw char is put back under the font and map conditions tested below. A char with no
    /// entry is retried through the high byte of its UTF-16 form. The maps are keyed by double, so
    /// every lookup converts the char to its numeric code first.
    /// </summary>
    internal string DecodeWithMap(string text)
    {
        string result = string.Empty;
        bool escaped = false;
        string mapped;
        // Only the charStringData keys of this builder are read below. They decide whether a char
        // code already has its own charstring entry, in which case the char is emitted unchanged
        // instead of its mapped string.
        CharStringPathBuilder pathBuilder = new CharStringPathBuilder(this.ariz.GetBlobs(), this.arhy);
        foreach (char ch in text)
        {
            if (this.GetCodeToNameMap().ContainsKey((double)ch))
            {
                if (!escaped)
                {
                    mapped = this.GetCodeToNameMap()[(double)ch];
                    // Only the first occurrence of the marker is removed, and only one character
                    // at its position, so a mapped value holding the marker twice keeps the second
                    // one.
                    if (mapped.Contains(StringResolver.Decode(-75518600)))
                    {
                        int markerIndex = mapped.IndexOf(StringResolver.Decode(-75518600));
                        mapped = mapped.Remove(markerIndex, 1);
                        // For fonts whose name contains this value, the mapped string is thrown
                        // away and the original char is emitted instead.
                        if (this.GetFontName().Contains(StringResolver.Decode(-75518326)))
                        {
                            mapped = ch.ToString();
                        }
                    }
                    // This branch applies when the base font name differs from the fixed value,
                    // the font is not using Unicode encoding and the two maps differ in size. In
                    // that case the raw char wins if the char itself is a charstring key, the
                    // mapped value is the null token, or ShouldKeepControl accepts it.
                    if (this.GetBaseFontName() != StringResolver.Decode(-75528296) && !this.UseUnicodeEncoding() && this.GetCodeToNameMap().Count != this.GetNameToCodeMap().Count)
                    {
                        if (pathBuilder.charStringData.ContainsKey(ch.ToString()) || this.IsNullToken(mapped) || this.ShouldKeepControl(ch))
                        {
                            mapped = ch.ToString();
                        }
                    }
                    else if (!this.UseUnicodeEncoding() && pathBuilder.charStringData.ContainsKey(System.Convert.ToInt32(ch).ToString()) && this.GetCodeToNameMap().Count != this.GetNameToCodeMap().Count)
                    {
                        // Here charstring keys are looked up by the decimal code of the char, so
                        // 'A' is tested as "65" rather than as "A".
                        string code = System.Convert.ToString((int)ch);
                        if (pathBuilder.charStringData.ContainsKey(code))
                        {
                            mapped = ch.ToString();
                        }
                    }
                    // The continue skips every later branch, so a mapped char never reaches the
                    // fallback lookups.
                    result += mapped;
                    escaped = false;
                    continue;
                }
            }
            if (!this.GetCodeToNameMap().ContainsKey((double)ch) && !this.extraUnicodeMap.ContainsKey((double)ch) && ch != '\\' && !escaped)
            {
                // BigEndianUnicode gives two bytes for a char with the high byte first. For 'Ł'
                // (U+0141) the bytes are 0x01 and 0x41, so code 1 is looked up; for any ASCII char
                // the high byte is 0.
                byte[] bytes = Encoding.BigEndianUnicode.GetBytes(ch.ToString());
                // A high byte of 92, the backslash code, is never looked up. When the high byte
                // has no entry either, nothing is appended and the char is dropped from the
                // result.
                if (bytes[0] != 92 && this.GetCodeToNameMap().ContainsKey((double)bytes[0]))
                {
                    result += this.GetCodeToNameMap()[(double)bytes[0]];
                    escaped = false;
                }
            }
            else if (this.extraUnicodeMap.ContainsKey((double)ch) && !escaped)
            {
                string extra = this.extraUnicodeMap[(double)ch];
                if (ch == '\\' && this.UseUnicodeEncoding())
                {
                    extra = string.Empty;
                }
                if (extra.Contains(StringResolver.Decode(-75518600)))
                {
                    int markerIndex = extra.IndexOf(StringResolver.Decode(-75518600));
                    extra = extra.Remove(markerIndex, 1);
                }
                result += extra;
                escaped = false;
            }
            else if (escaped)
            {
                string escapeChar = ch.ToString();
                switch (escapeChar)
                {
                    case "n":
                        {
                            if (this.GetCodeToNameMap().ContainsKey(10.0))
                            {
                                result += this.GetCodeToNameMap()[10.0];
                            }
                            break;
                        }
                    case "r":
                        {
                            if (this.GetCodeToNameMap().ContainsKey(13.0))
                            {
                                result += this.GetCodeToNameMap()[13.0];
                            }
                            break;
                        }
                    case "b":
                        {
                            if (this.GetCodeToNameMap().ContainsKey(8.0))
                            {
                                result += this.GetCodeToNameMap()[8.0];
                            }
                            break;
                        }
                    case "a":
                        {
                            if (this.GetCodeToNameMap().ContainsKey(7.0))
                            {
                                result += this.GetCodeToNameMap()[7.0];
                            }
                            break;
                        }
                    case "f":
                        {
                            if (this.GetCodeToNameMap().ContainsKey(12.0))
                            {
                                result += this.GetCodeToNameMap()[12.0];
                            }
                            break;
                        }
                    case "t":
                        {
                            if (this.GetCodeToNameMap().ContainsKey(9.0))
                            {
                                result += this.GetCodeToNameMap()[9.0];
                            }
                            break;
                        }
                    case "v":
                        {
                            if (this.GetCodeToNameMap().ContainsKey(11.0))
                            {
                                result += this.GetCodeToNameMap()[11.0];
                            }
                            break;
                        }
                    case "'":
                        {
                            if (this.GetCodeToNameMap().ContainsKey(39.0))
                            {
                                result += this.GetCodeToNameMap()[39.0];
                            }
                            break;
                        }
                    default:
                        {
                            if (this.GetCodeToNameMap().ContainsKey((double)ch))
                            {
                                result += this.GetCodeToNameMap()[(double)ch];
                            }
                            break;
                        }
                }
                escaped = false;
            }
            else if (ch == '\\')
            {
                escaped = true;
            }
            else
            {
                result += ch.ToString();
            }
        }
        return result;
    }

    /// <summary>
    /// Maps each char through arhe first, then through extraUnicodeMap, and treats a backslash
    /// found in neither map as the start of an escape. A char found in no map that is not a
    /// backslash is dropped, so the result holds only mapped output. As a side effect it records,
    /// in GetGidToCodeMap, which input code produced each mapped first character.
    /// </summary>
    internal string EncodeWithMap(string text)
    {
        string result = string.Empty;
        string mapped;
        bool escaped = false;
        string extra;
        foreach (char ch in text)
        {
            if (this.arhe.ContainsKey((double)ch))
            {
                if (!escaped)
                {
                    mapped = this.arhe[(double)ch];
                    // The marker is stripped once, at its first position, exactly as in
                    // DecodeWithMap.
                    if (mapped.Contains(StringResolver.Decode(-75518600)))
                    {
                        int markerIndex = mapped.IndexOf(StringResolver.Decode(-75518600));
                        mapped = mapped.Remove(markerIndex, 1);
                    }
                    // Records the first char of the mapped string against the input code; an
                    // existing key is left alone, so the first input seen wins. Example: if 'A'
                    // (65) maps to "B", key 66 gets value 65, and a later char also mapping to a
                    // string starting with 'B' changes nothing. An empty mapped string records
                    // nothing.
                    if (mapped.Length > 0 && !this.GetGidToCodeMap().ContainsKey((int)mapped[0]))
                    {
                        this.GetGidToCodeMap().Add((int)mapped[0], (int)ch);
                    }
                    result += mapped;
                    escaped = false;
                    continue;
                }
            }
            // This branch is reached only for chars not mapped by arhe, or for arhe chars while an
            // escape is pending; in the latter case it is skipped because escaped is true.
            if (this.extraUnicodeMap.ContainsKey((double)ch) && !escaped)
            {
                extra = this.extraUnicodeMap[(double)ch];
                if (extra.Contains(StringResolver.Decode(-75518600)))
                {
                    int markerIndex = extra.IndexOf(StringResolver.Decode(-75518600));
                    extra = extra.Remove(markerIndex, 1);
                }
                result += extra;
                escaped = false;
            }
            else if (escaped)
            {
                // After a backslash, the letters n, r, b, a, f, t and v and the quote select codes
                // 10, 13, 8, 7, 12, 9, 11 and 39. Any other char is looked up by its own code.
                // Output is appended only when arhe has that code.
                switch (ch.ToString())
                {
                    case "n":
                        {
                            if (this.arhe.ContainsKey(10.0))
                            {
                                result += this.GetCodeToNameMap()[10.0];
                            }
                            break;
                        }
                    case "r":
                        {
                            if (this.arhe.ContainsKey(13.0))
                            {
                                result += this.GetCodeToNameMap()[13.0];
                            }
                            break;
                        }
                    case "b":
                        {
                            if (this.arhe.ContainsKey(8.0))
                            {
                                result += this.GetCodeToNameMap()[8.0];
                            }
                            break;
                        }
                    case "a":
                        {
                            if (this.arhe.ContainsKey(7.0))
                            {
                                result += this.GetCodeToNameMap()[7.0];
                            }
                            break;
                        }
                    case "f":
                        {
                            if (this.arhe.ContainsKey(12.0))
                            {
                                result += this.GetCodeToNameMap()[12.0];
                            }
                            break;
                        }
                    case "t":
                        {
                            if (this.arhe.ContainsKey(9.0))
                            {
                                result += this.GetCodeToNameMap()[9.0];
                            }
                            break;
                        }
                    case "v":
                        {
                            if (this.arhe.ContainsKey(11.0))
                            {
                                result += this.GetCodeToNameMap()[11.0];
                            }
                            break;
                        }
                    case "'":
                        {
                            if (this.arhe.ContainsKey(39.0))
                            {
                                result += this.GetCodeToNameMap()[39.0];
                            }
                            break;
                        }
                    default:
                        {
                            if (this.arhe.ContainsKey((double)ch))
                            {
                                result += this.GetCodeToNameMap()[(double)ch];
                            }
                            break;
                        }
                }
                // An escape covers exactly one following char, so "\\n" consumes two input chars
                // and emits at most one mapped string.
                escaped = false;
            }
            else if (ch == '\\')
            {
                // The backslash itself is never written to the result.
                escaped = true;
            }
        }
        return result;
    }

    /// <summary>
    /// Produces the output text by mapping each char's decimal code through GetStringMap, after
    /// removing escape sequences from the input. Mapped chars may be replaced by the raw char, a
    /// hex-decoded char, or a char resolved from the glyph name, depending on the encoding and
    /// config. Chars with no entry pass through unchanged, except backslash escapes, of which only
    /// \n and \r produce output.
    /// </summary>
    internal string ResolveEscapes(string text)
    {
        string result = string.Empty;
        int code;
        string mapped;
        bool escaped = false;
        if (this.UseUnicodeEncoding())
        {
            try
            {
                // With Unicode encoding the whole string is unescaped up front, so "\n" becomes a
                // real line feed before mapping. If Regex.Unescape rejects an escape such as "\q",
                // escaping and then unescaping the text gives back the original text, so the input
                // is used as it stands.
                string unescaped = Regex.Unescape(text);
                text = unescaped;
            }
            catch (ArgumentException ex)
            {
                if (string.IsNullOrEmpty(text))
                {
                    throw ex;
                }
                string reescaped = Regex.Unescape(Regex.Escape(text));
                text = reescaped;
            }
        }
        else
        {
            text = this.UnescapeSequences(text);
        }
        foreach (char ch in text)
        {
            // The string map is keyed by the decimal text of the UTF-16 code, so 'A' is looked up
            // as "65".
            code = ch;
            if (this.GetStringMap().ContainsKey(code.ToString()))
            {
                string glyphName = this.GetStringMap()[code.ToString()];
                // Without Unicode encoding, a glyph name longer than one char is not emitted; the
                // raw char is kept instead, unless the config name equals the fixed value.
                if (glyphName.Length > 1 && this.Config.GetName() != StringResolver.Decode(-75517621) && !this.UseUnicodeEncoding())
                {
                    result += ch.ToString();
                }
                else if (!this.UseUnicodeEncoding())
                {
                    mapped = this.GetStringMap()[code.ToString()];
                    // A seven-char name with the tested prefix is treated as a hex code point.
                    // ParseHexChar reads everything after the first three chars, so a name ending
                    // in 00E9 becomes 'é'.
                    if (mapped.Length == 7 && mapped.ToLowerInvariant().StartsWith(StringResolver.Decode(-75509702)))
                    {
                        mapped = this.ParseHexChar(mapped);
                    }
                    result += mapped;
                }
                else
                {
                    // With Unicode encoding, letters take their map value directly, while other
                    // chars go through GlyphNameResolver to turn the glyph name into a single
                    // char.
                    if (!char.IsLetter(ch))
                    {
                        result += GlyphNameResolver.GetGlyphChar(glyphName).ToString();
                    }
                    else
                    {
                        string letter = this.GetStringMap()[code.ToString()];
                        result += letter;
                    }
                }
                // aril keeps the reverse mapping from glyph name to input code; the first char
                // seen for a name wins.
                if (!this.aril.ContainsKey(this.GetStringMap()[code.ToString()]))
                {
                    this.aril.Add(this.GetStringMap()[code.ToString()], (int)ch);
                }
                // ParseDecimalChar runs on the whole result built so far, not just the new char.
                // For this font, a result that starts with the marker collapses to the single char
                // whose decimal code follows it.
                if (this.GetFontName() == StringResolver.Decode(-75518607))
                {
                    result = this.ParseDecimalChar(result);
                }
                // If the encoding-name mapping changes the accumulated result and arik is false,
                // the result is replaced wholesale. Replacing result inside itself yields
                // encodingMapped exactly.
                string encodingMapped = PdfTextExtractor.MapEncodingName(result);
                if (result != encodingMapped && !this.arik)
                {
                    result = result.Replace(result, encodingMapped);
                }
                escaped = false;
            }
            else
            {
                if (escaped)
                {
                    // Only \n and \r are handled here, by looking up the codes "10" and "13". Any
                    // other escaped char that is absent from the string map is dropped.
                    switch (ch)
                    {
                        case 'n':
                            {
                                if (this.GetStringMap().ContainsKey((10).ToString()))
                                {
                                    result += this.GetStringMap()[(10).ToString()];
                                }
                                break;
                            }
                        case 'r':
                            {
                                if (this.GetStringMap().ContainsKey((13).ToString()))
                                {
                                    result += this.GetStringMap()[(13).ToString()];
                                }
                                break;
                            }
                    }
                    escaped = false;
                }
                else if (ch == '\\')
                {
                    // A backslash with no string-map entry starts an escape and is not emitted.
                    escaped = true;
                }
                else
                {
                    // Unmapped, unescaped chars are copied through unchanged.
                    result += ch.ToString();
                }
            }
        }
        return result;
    }

    /// <summary>
    /// Skips the first three chars of the name and parses the rest as hexadecimal; the int is then
    /// cast to char. A name shorter than three chars makes Substring throw, and non-hex digits make
    /// int.Parse throw FormatException.
    /// </summary>
    internal string ParseHexChar(string glyphName)
    {
        return ((char)int.Parse(glyphName.Substring(3), NumberStyles.HexNumber)).ToString();
    }

    /// <summary>
    /// Acts only when the text is longer than one char and starts with the marker. It drops the
    /// first char and parses the remainder as a decimal code, so the marker followed by 233 becomes
    /// 'é'.
    /// </summary>
    private string ParseDecimalChar(string text)
    {
        if (text.Length > 1 && text.Contains(StringResolver.Decode(-75684914)) && text.IndexOf(StringResolver.Decode(-75684914)) == 0)
        {
            text = text.Remove(0, 1);
            int code = 0;
            // If parsing fails, code stays 0 and the result is the char U+0000 rather than the
            // original text.
            int.TryParse(text, out code);
            text = ((char)code).ToString();
        }
        return text;
    }

    /// <summary>
    /// Looks only at the char right after the first backslash and picks one strategy from it. A
    /// text whose first backslash is its last char is returned unchanged.
    /// </summary>
    internal string UnescapeSequences(string text)
    {
        if (text.Contains(StringResolver.Decode(-75673235)))
        {
            int slashIndex = text.IndexOf('\\');
            string next;
            if (slashIndex + 1 != text.Length)
            {
                next = text.Substring(slashIndex + 1, 1);
                // For these letters a single Replace runs over the whole text and the method
                // returns at once. Only escapes of the same kind as the first one are resolved;
                // for example, in "\n\t" only the \n is replaced.
                switch (next)
                {
                    case "'":
                        return text.Replace(StringResolver.Decode(-75738674), StringResolver.Decode(-75668445));
                    case "a":
                        return text.Replace(StringResolver.Decode(-75517655), StringResolver.Decode(-75518719));
                    case "b":
                        return text.Replace(StringResolver.Decode(-75517658), StringResolver.Decode(-75518695));
                    case "e":
                        return text.Replace(StringResolver.Decode(-75518703), StringResolver.Decode(-75518703));
                    case "f":
                        return text.Replace(StringResolver.Decode(-75517633), StringResolver.Decode(-75518674));
                    case "n":
                        return text.Replace(StringResolver.Decode(-75518246), StringResolver.Decode(-75673153));
                    case "r":
                        return text.Replace(StringResolver.Decode(-75517644), StringResolver.Decode(-75684499));
                    case "t":
                        return text.Replace(StringResolver.Decode(-75518259), StringResolver.Decode(-75518682));
                    case "v":
                        return text.Replace(StringResolver.Decode(-75518253), StringResolver.Decode(-75518658));
                }
                if (next.ToCharArray()[0] == '\u0003')
                {
                    text = text.Replace('\\', '\\');
                }
                else if (next.ToCharArray()[0] >= '\u007f')
                {
                    text = text.Replace(StringResolver.Decode(-75673235), string.Empty);
                }
                else
                {
                    // Other escapes go to Regex.Unescape. If that throws on an unknown sequence,
                    // escaping and then unescaping the text returns it unchanged, so no exception
                    // leaves the method for non-empty text.
                    try
                    {
                        text = Regex.Unescape(text);
                    }
                    catch (ArgumentException ex)
                    {
                        if (!string.IsNullOrEmpty(text))
                        {
                            text = Regex.Unescape(Regex.Escape(text));
                        }
                        else
                        {
                            throw ex;
                        }
                    }
                }
            }
        }
        return text;
    }

    /// <summary>
    /// Removes every occurrence of the marker and repeats until none is left, because joining the
    /// pieces left by one removal can form a new occurrence.
    /// </summary>
    private string RemoveMarkers(string text)
    {
        while (text.Contains(StringResolver.Decode(-75673153)))
        {
            text = text.Replace(StringResolver.Decode(-75673153), string.Empty);
        }
        return text;
    }

    /// <summary>
    /// Collects the text between each '&lt;' and the next '&gt;' by repeatedly cutting the string
    /// after the '&gt;' just used. For example, "&lt;0041&gt; &lt;0042&gt;" gives ["0041", "0042"].
    /// Text after the last '&gt;' is ignored, and the loop stops as soon as either bracket is
    /// missing. Brackets are not nested: "&lt;a&lt;b&gt;" gives "a&lt;b". Each '&gt;' must come
    /// after its '&lt;'; otherwise the length passed to Substring is negative and it throws.
    /// </summary>
    internal static List<string> ExtractBracketed(string text)
    {
        List<string> items = new List<string>();
        string rest = text;
        int open = 0;
        int close = 0;
        string item = null;
        while (open >= 0)
        {
            open = rest.IndexOf('<');
            close = rest.IndexOf('>');
            if (open >= 0 && close >= 0)
            {
                // The length close-1-open excludes both brackets, so "<>" adds an empty string.
                item = rest.Substring(open + 1, close - 1 - open);
                items.Add(item);
                // The remainder starts just past '>', so the next search sees neither bracket of
                // the token just read.
                rest = rest.Substring(close + 1, rest.Length - 1 - close);
            }
            else
            {
                break;
            }
        }
        return items;
    }

    /// <summary>
    /// Returns the fixed name for a single known char, or for a few two- and three-char strings.
    /// Otherwise it falls through to the checks after the switch, which may still replace the text
    /// based on its first char. Text matching nothing is returned unchanged, so callers get their
    /// input back for unknown chars.
    /// </summary>
    internal static string GetGlyphName(string text)
    {
        char first = text.ToCharArray()[0];
        if (text != null)
        {
            switch (text.Length)
            {
                case 1:
                    switch (text[0])
                    {
                        case ' ':
                            return StringResolver.Decode(-75561101);
                        case '!':
                            return StringResolver.Decode(-75725071);
                        case '"':
                            return StringResolver.Decode(-75537633);
                        case '#':
                            return StringResolver.Decode(-75531552);
                        case '$':
                            return StringResolver.Decode(-75721307);
                        case '%':
                            return StringResolver.Decode(-75534955);
                        case '&':
                            return StringResolver.Decode(-75695452);
                        case '\'':
                            return StringResolver.Decode(-75538416);
                        case '(':
                            return StringResolver.Decode(-75533912);
                        case ')':
                            return StringResolver.Decode(-75534608);
                        case '*':
                            return StringResolver.Decode(-75696652);
                        case '+':
                            return StringResolver.Decode(-75535966);
                        case ',':
                            return StringResolver.Decode(-75702076);
                        case '-':
                            return StringResolver.Decode(-75715380);
                        case '.':
                            return StringResolver.Decode(-75535007);
                        case '/':
                            return StringResolver.Decode(-75561303);
                        case '0':
                            return StringResolver.Decode(-75509062);
                        case '1':
                            return StringResolver.Decode(-75532535);
                        case '2':
                            return StringResolver.Decode(-75551066);
                        case '3':
                            return StringResolver.Decode(-75548666);
                        case '4':
                            return StringResolver.Decode(-75726060);
                        case '5':
                            return StringResolver.Decode(-75725525);
                        case '6':
                            return StringResolver.Decode(-75560873);
                        case '7':
                            return StringResolver.Decode(-75558418);
                        case '8':
                            return StringResolver.Decode(-75723198);
                        case '9':
                            return StringResolver.Decode(-75546392);
                        case ':':
                            return StringResolver.Decode(-75701432);
                        case ';':
                            return StringResolver.Decode(-75558725);
                        case '<':
                            return StringResolver.Decode(-75541977);
                        case '=':
                            return StringResolver.Decode(-75723847);
                        case '>':
                            return StringResolver.Decode(-75712316);
                        case '?':
                            return StringResolver.Decode(-75537435);
                        case '@':
                            return StringResolver.Decode(-75696833);
                        case '[':
                            return StringResolver.Decode(-75699611);
                        case '\\':
                            return StringResolver.Decode(-75697248);
                        case ']':
                            return StringResolver.Decode(-75699246);
                        case '^':
                            return StringResolver.Decode(-75696970);
                        case '_':
                            return StringResolver.Decode(-75551828);
                        case '`':
                            return StringResolver.Decode(-75711665);
                        case '{':
                            return StringResolver.Decode(-75698876);
                        case '|':
                            return StringResolver.Decode(-75697351);
                        case '}':
                            return StringResolver.Decode(-75699503);
                        case '~':
                            return StringResolver.Decode(-75697053);
                        case '¡':
                            return StringResolver.Decode(-75725145);
                        case '¢':
                            return StringResolver.Decode(-75700623);
                        case '£':
                            return StringResolver.Decode(-75562478);
                        case '¤':
                            return StringResolver.Decode(-75528378);
                        case '¥':
                            return StringResolver.Decode(-75506757);
                        case '§':
                            return StringResolver.Decode(-75557930);
                        case '¨':
                            return StringResolver.Decode(-75720925);
                        case '©':
                            return StringResolver.Decode(-75718834);
                        case 'ª':
                            return StringResolver.Decode(-75533591);
                        case '«':
                            return StringResolver.Decode(-75528334);
                        case '¬':
                            return StringResolver.Decode(-75542472);
                        case '®':
                            return StringResolver.Decode(-75554933);
                        case '¯':
                            return StringResolver.Decode(-75542880);
                        case '°':
                            return StringResolver.Decode(-75721144);
                        case '±':
                            return StringResolver.Decode(-75536035);
                        case '´':
                            return StringResolver.Decode(-75706686);
                        case 'µ':
                            return StringResolver.Decode(-75545066);
                        case '¶':
                            return StringResolver.Decode(-75533943);
                        case '·':
                            return StringResolver.Decode(-75700129);
                        case '¸':
                            return StringResolver.Decode(-75700650);
                        case '¹':
                            return StringResolver.Decode(-75532866);
                        case 'º':
                            return StringResolver.Decode(-75533569);
                        case '»':
                            return StringResolver.Decode(-75712462);
                        case '½':
                            return StringResolver.Decode(-75533229);
                        case '¿':
                            return StringResolver.Decode(-75537504);
                        case 'Á':
                            return StringResolver.Decode(-75759126);
                        case 'Â':
                            return StringResolver.Decode(-75759337);
                        case 'Ã':
                            return StringResolver.Decode(-75744044);
                        case 'Ä':
                            return StringResolver.Decode(-75743625);
                        case 'Ç':
                            return StringResolver.Decode(-75743868);
                        case 'É':
                            return StringResolver.Decode(-75744794);
                        case 'Í':
                            return StringResolver.Decode(-75746977);
                        case 'Ó':
                            return StringResolver.Decode(-75749100);
                        case 'Õ':
                            return StringResolver.Decode(-75750092);
                        case '×':
                            return StringResolver.Decode(-75544752);
                        case 'Ú':
                            return StringResolver.Decode(-75703353);
                        case 'Ü':
                            return StringResolver.Decode(-75703538);
                        case 'ß':
                            return StringResolver.Decode(-75711270);
                        case 'à':
                            return StringResolver.Decode(-75694496);
                        case 'á':
                            return StringResolver.Decode(-75705581);
                        case 'â':
                            return StringResolver.Decode(-75705930);
                        case 'ã':
                            return StringResolver.Decode(-75696844);
                        case 'ä':
                            return StringResolver.Decode(-75706762);
                        case 'å':
                            return StringResolver.Decode(-75695647);
                        case 'æ':
                            return StringResolver.Decode(-75706415);
                        case 'ç':
                            return StringResolver.Decode(-75700504);
                        case 'è':
                            return StringResolver.Decode(-75723043);
                        case 'é':
                            return StringResolver.Decode(-75721956);
                        case 'ê':
                            return StringResolver.Decode(-75722722);
                        case 'ë':
                            return StringResolver.Decode(-75722391);
                        case 'ì':
                            return StringResolver.Decode(-75716748);
                        case 'í':
                            return StringResolver.Decode(-75715393);
                        case 'î':
                            return StringResolver.Decode(-75715568);
                        case 'ï':
                            return StringResolver.Decode(-75717102);
                        case 'ð':
                            return StringResolver.Decode(-75724408);
                        case 'ñ':
                            return StringResolver.Decode(-75530937);
                        case 'ò':
                            return StringResolver.Decode(-75531966);
                        case 'ó':
                            return StringResolver.Decode(-75531386);
                        case 'ô':
                            return StringResolver.Decode(-75532135);
                        case 'õ':
                            return StringResolver.Decode(-75533355);
                        case 'ö':
                            return StringResolver.Decode(-75531823);
                        case '÷':
                            return StringResolver.Decode(-75721659);
                        case 'ø':
                            return StringResolver.Decode(-75533746);
                        case 'ú':
                            return StringResolver.Decode(-75551610);
                        case 'ü':
                            return StringResolver.Decode(-75551253);
                        case 'ą':
                            return StringResolver.Decode(-75695903);
                        case 'ć':
                            return StringResolver.Decode(-75700175);
                        case 'č':
                            return StringResolver.Decode(-75700513);
                        case 'ę':
                            return StringResolver.Decode(-75724274);
                        case 'ı':
                            return StringResolver.Decode(-75722093);
                        case 'Ł':
                            return StringResolver.Decode(-75748495);
                        case 'ł':
                            return StringResolver.Decode(-75542165);
                        case 'Ś':
                            return StringResolver.Decode(-75702725);
                        case 'ś':
                            return StringResolver.Decode(-75556979);
                        case 'Š':
                            return StringResolver.Decode(-75702289);
                        case 'š':
                            return StringResolver.Decode(-75557572);
                        case 'ž':
                            return StringResolver.Decode(-75508369);
                        case 'ƒ':
                            return StringResolver.Decode(-75725895);
                        case 'ˆ':
                            return StringResolver.Decode(-75701599);
                        case 'ˇ':
                            return StringResolver.Decode(-75699957);
                        case '˘':
                            return StringResolver.Decode(-75699380);
                        case '˙':
                            return StringResolver.Decode(-75721419);
                        case '˚':
                            return StringResolver.Decode(-75555853);
                        case '˛':
                            return StringResolver.Decode(-75531871);
                        case '˝':
                            return StringResolver.Decode(-75714786);
                        // Shares its name with 'µ', so both forms of micro/mu give the same
                        // result.
                        case 'μ':
                            return StringResolver.Decode(-75545066);
                        case '–':
                            return StringResolver.Decode(-75724033);
                        case '—':
                            return StringResolver.Decode(-75723396);
                        case '‘':
                            return StringResolver.Decode(-75538260);
                        case '’':
                            return StringResolver.Decode(-75538328);
                        case '‚':
                            return StringResolver.Decode(-75538417);
                        case '“':
                            return StringResolver.Decode(-75537603);
                        case '”':
                            return StringResolver.Decode(-75538280);
                        case '„':
                            return StringResolver.Decode(-75537618);
                        case '†':
                            return StringResolver.Decode(-75719382);
                        case '‡':
                            return StringResolver.Decode(-75719385);
                        // Returns the same name as '·'.
                        case '•':
                            return StringResolver.Decode(-75700129);
                        case '…':
                            return StringResolver.Decode(-75723391);
                        case '‰':
                            return StringResolver.Decode(-75535694);
                        case '‹':
                            return StringResolver.Decode(-75712057);
                        case '›':
                            return StringResolver.Decode(-75712021);
                        case '⁄':
                            return StringResolver.Decode(-75726567);
                        case '€':
                            return StringResolver.Decode(-75745911);
                        case '™':
                            return StringResolver.Decode(-75550193);
                        case '−':
                            return StringResolver.Decode(-75544097);
                        case '\uF6D9':
                            return StringResolver.Decode(-75718814);
                        case 'ﬁ':
                            return StringResolver.Decode(-75725689);
                        case 'ﬂ':
                            return StringResolver.Decode(-75725920);
                    }
                    break;
                case 2:
                    // A matching two-char string is returned as it stands.
                    if (text == StringResolver.Decode(-75531879))
                    {
                        return StringResolver.Decode(-75531879);
                    }
                    break;
                case 3:
                    // Three-char strings are sorted by their third char before the full
                    // comparison. The match ending in '.' returns the same name as '…', the one
                    // ending in '2' the same as '½', and the one ending in '4' its own name.
                    switch (text[2])
                    {
                        case '.':
                            {
                                if (text == StringResolver.Decode(-75529127))
                                {
                                    return StringResolver.Decode(-75723391);
                                }
                                break;
                            }
                        case '2':
                            {
                                if (text == StringResolver.Decode(-75528784))
                                {
                                    return StringResolver.Decode(-75533229);
                                }
                                break;
                            }
                        case '4':
                            {
                                if (text == StringResolver.Decode(-75528882))
                                {
                                    return StringResolver.Decode(-75532898);
                                }
                                break;
                            }
                    }
                    break;
            }
        }
        if (first == '\u0081')
        {
            text = StringResolver.Decode(-75700129);
        }
        if (first == '\u0085')
        {
            text = StringResolver.Decode(-75723391);
        }
        if (first == '\u0091')
        {
            text = StringResolver.Decode(-75538260);
        }
        if (first == '\u0092')
        {
            text = StringResolver.Decode(-75538328);
        }
        if (first == '\u0093')
        {
            text = StringResolver.Decode(-75537603);
        }
        if (first == '\u0094')
        {
            text = StringResolver.Decode(-75538280);
        }
        if (first == '\u0095')
        {
            text = StringResolver.Decode(-75700129);
        }
        if (first == '\u0096')
        {
            text = StringResolver.Decode(-75724033);
        }
        if (first == '\u0097')
        {
            text = StringResolver.Decode(-75723396);
        }
        if (first == '\u0099')
        {
            text = StringResolver.Decode(-75550193);
        }
        // Chars 8 to 13 (backspace, tab, line feed, vertical tab, form feed, carriage return) all
        // get the same name as a space.
        if (first >= '\b' && first <= '\r')
        {
            text = StringResolver.Decode(-75561101);
        }
        return text;
    }

    /// <summary>
    /// Sums the data as big-endian 32-bit words, wrapping on int overflow. Bytes beyond the last
    /// whole group of four are ignored. Example: {0,0,1,2, 0,0,0,3} gives sum2 = 1 and sum3 = 5, so
    /// the result is 5 + 256 = 261, which equals 0x00000102 + 0x00000003.
    /// </summary>
    private int ComputeChecksum(byte[] data)
    {
        if (data == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75518666));
        }
        int index = 0;
        int sum3 = 0;
        int sum2 = 0;
        int sum1 = 0;
        int sum0 = 0;
        // Each column sum collects one byte position across all words; sum0 holds the first, most
        // significant byte of every word.
        for (int word = 0, wordCount = data.Length / 4; word < wordCount; word++)
        {
            sum0 += data[index++] & 255;
            sum1 += data[index++] & 255;
            sum2 += data[index++] & 255;
            sum3 += data[index++] & 255;
        }
        // Shifting each column sum into place and adding gives the same value, modulo 2^32, as
        // adding the words one by one.
        return sum3 + (sum2 << 8) + (sum1 << 16) + (sum0 << 24);
    }

    /// <summary>
    /// Compares the text ordinally and case-sensitively with the fixed token; text must not be
    /// null.
    /// </summary>
    internal bool IsNullToken(string text)
    {
        bool isNull = false;
        if (text.Equals(StringResolver.Decode(-75519283)))
        {
            isNull = true;
        }
        return isNull;
    }

    /// <summary>
    /// Returns true only under one narrow setup: the font is not using Unicode encoding, the config
    /// and base font names equal fixed values, the font name differs from the value tested in
    /// DecodeWithMap, and the code-to-name and string maps have the same count. Even then only
    /// control chars qualify.
    /// </summary>
    private bool ShouldKeepControl(char ch)
    {
        bool keep = false;
        if (!this.UseUnicodeEncoding() && this.Config.GetName() == StringResolver.Decode(-75528586) && this.GetBaseFontName() == StringResolver.Decode(-75528045) && this.GetFontName() != StringResolver.Decode(-75518326) && this.GetCodeToNameMap().Count == this.GetStringMap().Count)
        {
            bool isControl;
            // Control chars are codes 0 to 31 plus 127. Under the conditions above, '\t' (9)
            // returns true and 'A' (65) returns false.
            if (ch >= '\0' && ch <= '\u001f')
            {
                isControl = true;
            }
            else
            {
                int code = (int)ch;
                isControl = code == 127;
            }
            if (isControl)
            {
                keep = true;
            }
        }
        return keep;
    }
}
