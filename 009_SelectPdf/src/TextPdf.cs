/*
 * Converts a PDF text operand into extracted text for the font this partial class describes; the
 * operand can be a literal string in parentheses, an array in brackets or a hex string in angle
 * brackets. ParseTextSegments and ParseTextParts walk an array operand piece by piece and return a
 * list of decoded pieces plus the raw text found between them, while DecodeText joins every piece
 * into one string. All three hand each piece to DecodeLiteral or DecodeHexString and then run it
 * through the font's maps (DecodeWithMap, ResolveEscapes, EncodeWithMap). DecodeLiteral fills the
 * code-to-GID, ToUnicode and arjd maps as a side effect, and DecodeHexString sets flag bit one, so
 * the order in which pieces are decoded changes shared font state.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

internal sealed partial class EmbeddedFont2
{
    /// <summary>
    /// Parses the text and returns the collected segments.
    /// </summary>
    /// <param name="sr">The source.</param>
    /// <param name="type0FontWithIdentity">if set to <c>true</c> the font is a Type0 font with identity encoding.</param>
    /// <returns></returns>
    public List<string> ParseTextSegments(string sr, bool type0FontWithIdentity)
    {
        // bh collects the decoded text of every piece, while pr is the list handed back to the
        // caller.
        var bh = string.Empty;
        var str = sr;
        // Stores the caller's flag in arho, a field the font's other decoding methods read, so the
        // most recent call's value wins.
        arho = type0FontWithIdentity;
        var pr = new List<string>();
        // Clears flag bit one; DecodeHexString sets it to true, so it ends true whenever a hex
        // piece was decoded during this call.
        SetFlagBitOne(false);

        // The first character alone chooses the branch, so the operand must be trimmed, and an
        // empty operand fails on str[0].
        if (str[0] == '(')
        {
            // Removes every occurrence of one fixed sequence before the delimiters are stripped.
            if (str.Contains(StringResolver.Decode(-75517680)))
            {
                var sBuilder = new StringBuilder(str);
                sBuilder.Replace(StringResolver.Decode(-75517680), string.Empty);

                str = sBuilder.ToString();
            }

            // Drops the first and last character, which are taken to be the parentheses; an
            // operand shorter than two characters makes Substring throw.
            str = str.Substring(1, str.Length - 2);
            bh = DecodeLiteral(str);
            bh = UnescapeSequences(bh);

            // When the font dictionary's entry under this key is a name equal to the compared
            // value, the decoded text is re-read as UTF-16 big-endian: each char is cut to its low
            // byte and each byte pair forms one character. For example, chars 0x00 0x41 become
            // bytes 00 41 and then 'A'.
            if (dictionary.ContainsKey2(StringResolver.Decode(-75528045)) &&
                dictionary.GetValue(StringResolver.Decode(-75528045)) is PdfName subtype &&
                subtype.GetName() == StringResolver.Decode(-75528296))
            {
                var tmp = new List<byte>();
                foreach (var c in bh)
                {
                    tmp.Add((byte)c);
                }

                bh = Encoding.BigEndianUnicode.GetString(tmp.ToArray());
            }
        }
        else if (str[0] == '[')
        {
            if (str.Contains(StringResolver.Decode(-75517680)))
            {
                var sBuilder = new StringBuilder(str);
                sBuilder.Replace(StringResolver.Decode(-75517680), string.Empty);

                str = sBuilder.ToString();
            }

            // Drops the brackets; the loop below consumes str from the front until nothing is
            // left.
            str = str.Substring(1, str.Length - 2);

            // Each pass takes the earliest string piece, literal or hex, and adds any raw text
            // before it as its own entry. It then decodes the piece and cuts everything up to its
            // closing delimiter. For [(AB)-120(CD)], the first pass yields AB and leaves -120(CD);
            // the second pass adds -120 and then CD.
            while (str.Length > 0)
            {
                var strTemp = false;
                var isMarked = false;
                var indOpen = str.IndexOf('(');
                var indClose = str.IndexOf(')');
                // Looks past the first ')' for a second ')' that comes before any new '('. If one
                // is found, the piece closes there instead, so (a)b) ends at its last ')' rather
                // than its first.
                for (int x = indClose + 1; x < str.Length; x++)
                {
                    if (str[x] == '(')
                        break;
                    if (str[x] == ')')
                    {
                        indClose = x;
                        break;
                    }
                }

                var tempOpen = str.IndexOf('<');
                var tempClose = str.IndexOf('>');

                // A '<' that comes before the first '(' makes this piece a hex string, closed by
                // the first '>'.
                if (tempOpen < indOpen && tempOpen > -1)
                {
                    indOpen = tempOpen;
                    indClose = tempClose;
                    strTemp = true;
                }

                // When no '(' is left, the first hex piece is used instead; when there is none,
                // the remainder is kept as raw text and the loop stops.
                if (indOpen < 0)
                {
                    indOpen = str.IndexOf('<');
                    indClose = str.IndexOf('>');

                    if (indOpen >= 0)
                        strTemp = true;
                    else
                    {
                        pr.Add(str);
                        break;
                    }
                }

                // A piece without a closing delimiter is kept whole as raw text and ends the loop.
                if (indClose < 0 && str.Length > 0)
                {
                    pr.Add(str);
                    break;
                }

                // A ')' preceded by a backslash is escaped, so the search moves on to the next
                // ')'. It stops at a double backslash, which escapes itself, or when no further
                // ')' exists.
                if (indClose > 0)
                {
                    while (str[indClose - 1] == '\\')
                    {
                        if (indClose - 1 > 0 && str[indClose - 2] == '\\' ||
                            str.IndexOf(')', indClose + 1) < 0)
                            break;

                        indClose = str.IndexOf(')', indClose + 1);
                    }
                }

                // Raw text before the piece's opening delimiter, such as a spacing number, is kept
                // as a separate entry.
                if (indOpen != 0)
                {
                    pr.Add(str.Substring(0, indOpen));
                }

                // The piece's content without its delimiters; for (AB) at the start of str this is
                // AB.
                var res = str.Substring(indOpen + 1, indClose - indOpen - 1);
                string prl;

                // A hex piece is decoded, and one fixed sequence in its result is replaced by
                // another before the result is appended to bh.
                if (strTemp)
                {
                    prl = DecodeHexString(res);
                    if (prl.Contains(StringResolver.Decode(-75673235)))
                    {
                        prl = prl.Replace(StringResolver.Decode(-75673235), StringResolver.Decode(-75673243));
                    }

                    bh += prl;
                }
                else if (GetBaseFontName() == StringResolver.Decode(-75528296) && GetNameToCodeMap().Count != 0 &&
                         GetFontName() != StringResolver.Decode(-75518232))
                {
                    prl = DecodeTwoByteEscapes(res);
                    bh += prl;
                }
                else
                {
                    // Otherwise octal escapes are resolved. isMarked records that the result still
                    // holds a given sequence under a given base font name, and it later skips the
                    // map-based decoding.
                    prl = DecodeLiteral(res);
                    if (prl.Contains(StringResolver.Decode(-75673243)) &&
                        GetBaseFontName() == StringResolver.Decode(-75528045))
                    {
                        isMarked = true;
                    }

                    bh += prl;
                }

                // Removes this sequence from the piece only; bh keeps it.
                if (prl.Contains(StringResolver.Decode(-75528258)))
                {
                    prl = prl.Replace(StringResolver.Decode(-75528258), string.Empty);
                }

                // isConvert marks that the piece has already been re-read as UTF-16 big-endian, so
                // the same conversion further down is not applied a second time.
                var isConvert = false;
                if (prl.Contains(StringResolver.Decode(-75685263)))
                {
                    // The rest of this block runs only when the piece holds the sequence and the
                    // code-to-name map either lacks code 0 or maps some code to that sequence
                    // itself.
                    if (!GetCodeToNameMap().ContainsKey(0d) ||
                        GetCodeToNameMap().ContainsValue(StringResolver.Decode(-75685263)))
                    {
                        if (GetCodeToNameMap().Count > 0 ||
                            IsCompositeFont() && !GetFontDictionary().ContainsKey2(StringResolver.Decode(-75528085)))
                        {
                            if (GetBaseFontName() == StringResolver.Decode(-75528296) && UseSymbolEncoding &&
                                GetCodeToNameMap().Count == 0)
                            {
                                // Scans the unescaped text collected so far in character pairs and
                                // restarts the count at each parenthesis. isNotEven becomes true
                                // as soon as the first character of a pair is neither zero nor a
                                // parenthesis: 00 41 00 42 leaves it false, while 41 42 sets it at
                                // once.
                                int i = 0;
                                bool isNotEven = false;
                                foreach (char c in UnescapeSequences(bh))
                                {
                                    if (i % 2 == 0 && c != 0 && c != '(' && c != ')')
                                    {
                                        isNotEven = true;
                                        break;
                                    }

                                    if (i % 2 == 0)
                                    {
                                        if (c == '(' || c == ')')
                                        {
                                            i = 0;
                                            continue;
                                        }
                                    }

                                    i++;
                                }

                                // When a pair had a non-zero first character, the piece's low
                                // bytes are re-read as UTF-16 big-endian; otherwise the sequence
                                // is only stripped.
                                if (isNotEven)
                                {
                                    isConvert = true;

                                    var tmp = new List<byte>();
                                    foreach (char c in prl)
                                    {
                                        tmp.Add((byte)c);
                                    }

                                    prl = Encoding.BigEndianUnicode.GetString(tmp.ToArray());
                                }
                                else
                                    prl = prl.Replace(StringResolver.Decode(-75685263), string.Empty);
                            }
                            else if (IsCompositeFont() && GetCodeToNameMap().Count > 0 && !isConvert &&
                                     !strTemp && GetBaseFontName() == StringResolver.Decode(-75528296) &&
                                     GetNameToCodeMap().Count != 0 &&
                                     GetFontName() != StringResolver.Decode(-75518232) &&
                                     GetGlyphEncoding() != null && GetAltCodeToNameMap() != null &&
                                     GetAltCodeToNameMap().Count > 0 &&
                                     GetCodeToNameMap().Count == GetAltCodeToNameMap().Count)
                            {
                                // This branch covers a composite font whose code-to-name and
                                // alternate maps have equal, non-zero sizes. The piece is re-read
                                // as UTF-16 big-endian unless it holds the other sequence, in
                                // which case the first sequence is only stripped.
                                var prl1 = new List<byte>();

                                isConvert = true;

                                foreach (char c in prl)
                                {
                                    prl1.Add((byte)c);
                                }

                                if (prl.Contains(StringResolver.Decode(-75673235)))
                                {
                                    prl = prl.Replace(StringResolver.Decode(-75685263), string.Empty);
                                }
                                else
                                {
                                    prl = Encoding.BigEndianUnicode.GetString(prl1.ToArray());
                                }
                            }
                            else
                                prl = prl.Replace(StringResolver.Decode(-75685263), string.Empty);
                        }
                    }
                }

                // Uses the same conditions as the branch above plus identity encoding, and applies
                // only when the piece was not hex and was not converted earlier.
                if (IsCompositeFont() && GetCodeToNameMap().Count > 0 && !isConvert &&
                    !strTemp && GetBaseFontName() == StringResolver.Decode(-75528296) &&
                    GetNameToCodeMap().Count != 0 &&
                    GetFontName() != StringResolver.Decode(-75518232) &&
                    GetGlyphEncoding() != null && GetAltCodeToNameMap() != null &&
                    GetAltCodeToNameMap().Count > 0 &&
                    GetCodeToNameMap().Count == GetAltCodeToNameMap().Count &&
                    IsIdentityEncoding())
                {
                    var prl1 = new List<byte>();
                    foreach (var c in prl)
                    {
                        prl1.Add((byte)c);
                    }

                    prl = Encoding.BigEndianUnicode.GetString(prl1.ToArray());
                }

                // Escape sequences are resolved here unless the font uses Unicode encoding.
                if (!UseUnicodeEncoding())
                    prl = UnescapeSequences(prl);

                // Decides whether the font maps are applied. They apply to any other base font
                // name unless the config name matches one value, and to the matched base font name
                // when symbol encoding is on or arik is false.
                if (GetBaseFontName() != StringResolver.Decode(-75528296) &&
                    Config.GetName() != StringResolver.Decode(-75528598) ||
                    (GetBaseFontName() == StringResolver.Decode(-75528296) && UseSymbolEncoding ||
                     GetBaseFontName() == StringResolver.Decode(-75528296) && !arik))
                {
                    // The font-name check still lets a composite font through when its font name
                    // is the excluded one.
                    if (GetFontName() != StringResolver.Decode(-75518232) ||
                        GetFontName() == StringResolver.Decode(-75518232) && IsCompositeFont())
                    {
                        // Map decoding is skipped for one config name and for pieces flagged by
                        // isMarked. Otherwise the first available source wins: the code-to-name
                        // map, then the string map, then plain unescaping when the base font has a
                        // name; arhs is set to true in every case.
                        if (Config.GetName() != StringResolver.Decode(-75517621) && !isMarked)
                        {
                            arhs = true;

                            if (GetCodeToNameMap() != null && GetCodeToNameMap().Count > 0)
                                prl = DecodeWithMap(prl);
                            else if (GetStringMap() != null && GetStringMap().Count > 0)
                                prl = ResolveEscapes(prl);
                            else if (GetBaseFontName() != string.Empty)
                                prl = UnescapeSequences(prl);
                        }
                    }
                }

                // Whenever arhe is set, the piece passes through EncodeWithMap as the last mapping
                // step.
                if (arhe != null)
                    prl = EncodeWithMap(prl);

                // A piece that starts with a character in U+0E00 to U+0E7F, or with a space or
                // slash followed by one, is merged into the first list entry rather than added.
                // That entry loses its last character, the piece is appended and the closing
                // sequence goes after it. The merge needs at least one entry already in the list;
                // any other piece gets the closing sequence and becomes a new entry.
                if (prl.Length > 0 && prl[0] >= 0xE00 && prl[0] <= 0xE7F && pr.Count > 0)
                {
                    var temp = pr[0];

                    prl = temp.Remove(temp.Length - 1) + prl;
                    pr[0] = prl + StringResolver.Decode(-75685802);
                }
                else if (prl.Length > 1 && (prl[0] == ' ' || prl[0] == '/') &&
                         prl[1] >= 0xE00 && prl[1] <= 0xE7F && pr.Count > 0)
                {
                    var temp = pr[0];

                    prl = temp.Remove(temp.Length - 1) + prl;
                    pr[0] = prl + StringResolver.Decode(-75685802);
                }
                else
                {
                    prl += StringResolver.Decode(-75685802);
                    pr.Add(prl);
                }

                // Cuts the consumed piece and its closing delimiter from str; an operand that ends
                // at that delimiter leaves an empty string, which ends the loop.
                str = str.Substring(indClose + 1, str.Length - indClose - 1);
            }
        }
        else if (str[0] == '<')
        {
            // For a hex operand such as <0041>, the angle brackets are dropped and the digits are
            // decoded.
            var res = str.Substring(1, str.Length - 2);
            bh = DecodeHexString(res);
        }

        bh = UnescapeSequences(bh);
        if (sr[0] == '(' || sr[0] == '<')
            pr.Add(bh);
        return pr;
    }

    /// <summary>
    /// Parses the text and returns the collected parts.
    /// </summary>
    /// <param name="sr">The source.</param>
    /// <param name="type0FontWithIdentity">if set to <c>true</c> the font is a Type0 font with identity encoding.</param>
    /// <returns></returns>
    internal List<string> ParseTextParts(string sr, bool type0FontWithIdentity)
    {
        var bh = string.Empty;
        string str = sr;
        // Unlike ParseTextSegments, this method does not clear flag bit one, so the flag keeps
        // whatever value earlier calls left.
        arho = type0FontWithIdentity;

        var pr = new List<string>();
        if (str[0] == '(')
        {
            if (str.Contains(StringResolver.Decode(-75517680)))
            {
                var sBuilder = new StringBuilder(str);
                sBuilder.Replace(StringResolver.Decode(-75517680), string.Empty);

                str = sBuilder.ToString();
            }

            str = str.Substring(1, str.Length - 2);
            bh = DecodeLiteral(str);

            if (dictionary.ContainsKey2(StringResolver.Decode(-75528045)) &&
                dictionary.GetValue(StringResolver.Decode(-75528045)) is PdfName subtype &&
                subtype.GetName() == StringResolver.Decode(-75528296))
            {
                // Here octal escapes are resolved first, and unescaping runs only on the way to
                // the UTF-16 big-endian reinterpretation.
                var prl = UnescapeSequences(bh);
                var tmp = new List<byte>();
                foreach (var c in prl)
                {
                    tmp.Add((byte)c);
                }

                bh = Encoding.BigEndianUnicode.GetString(tmp.ToArray());
            }
        }
        else if (str[0] == '[')
        {
            if (str.Contains(StringResolver.Decode(-75517680)))
            {
                var sBuilder = new StringBuilder(str);
                sBuilder.Replace(StringResolver.Decode(-75517680), string.Empty);

                str = sBuilder.ToString();
            }

            str = str.Substring(1, str.Length - 2);

            // Follows the same piece-by-piece walk as ParseTextSegments, without the two-byte
            // path, the isMarked check or the UTF-16 conversions.
            while (str.Length > 0)
            {
                var globalIsHex = false;
                var indOpen = str.IndexOf('(');
                var indClose = str.IndexOf(')');
                for (int x = indClose + 1; x < str.Length; x++)
                {
                    if (str[x] == '(')
                        break;
                    if (str[x] == ')')
                    {
                        indClose = x;
                        break;
                    }
                }

                var tempOpen = str.IndexOf('<');
                var tempClose = str.IndexOf('>');

                if (tempOpen < indOpen && tempOpen > -1)
                {
                    indOpen = tempOpen;
                    indClose = tempClose;
                    globalIsHex = true;
                }

                if (indOpen < 0)
                {
                    indOpen = str.IndexOf('<');
                    indClose = str.IndexOf('>');
                    if (indOpen >= 0)
                        globalIsHex = true;
                    else
                    {
                        pr.Add(str);
                        break;
                    }
                }

                if (indClose < 0 && str.Length > 0)
                {
                    pr.Add(str);
                    break;
                }

                if (indClose > 0)
                {
                    while (str[indClose - 1] == '\\')
                    {
                        if (indClose - 1 > 0 && str[indClose - 2] == '\\' ||
                            str.IndexOf(')', indClose + 1) < 0)
                            break;

                        indClose = str.IndexOf(')', indClose + 1);
                    }
                }

                if (indOpen != 0)
                {
                    pr.Add(str.Substring(0, indOpen));
                }

                var res = str.Substring(indOpen + 1, indClose - indOpen - 1);
                string prl;

                if (globalIsHex)
                {
                    prl = DecodeHexString(res);
                    if (prl.Contains(StringResolver.Decode(-75673235)))
                    {
                        prl = prl.Replace(StringResolver.Decode(-75673235), StringResolver.Decode(-75673243));
                    }

                    bh += prl;
                }
                else
                {
                    prl = DecodeLiteral(res);
                    bh += prl;
                }

                // The sequence is stripped only when the code-to-name map has no entry for code 0.
                if (prl.Contains(StringResolver.Decode(-75685263)) && !GetCodeToNameMap().ContainsKey(0d))
                {
                    prl = prl.Replace(StringResolver.Decode(-75685263), string.Empty);
                }

                // Unlike ParseTextSegments, every piece is unescaped here, whatever the Unicode
                // encoding setting.
                prl = UnescapeSequences(prl);

                // The font maps apply to any other base font name, or to the matched one when
                // GetFont() returns null or substitution is allowed. The priority stays the same:
                // code-to-name map, then string map, then unescaping.
                if (GetBaseFontName() != StringResolver.Decode(-75528296) ||
                    (GetBaseFontName() == StringResolver.Decode(-75528296) && GetFont() == null ||
                     GetBaseFontName() == StringResolver.Decode(-75528296) && allowSubstitution))
                {
                    arhs = true;
                    if (GetCodeToNameMap() != null && GetCodeToNameMap().Count > 0)
                        prl = DecodeWithMap(prl);
                    else if (GetStringMap() != null && GetStringMap().Count > 0)
                        prl = ResolveEscapes(prl);
                    else if (GetBaseFontName() != string.Empty)
                        prl = UnescapeSequences(prl);
                }

                if (arhe != null)
                {
                    prl = EncodeWithMap(prl);
                }

                // Uses the same U+0E00 to U+0E7F merge as ParseTextSegments; the first entry, not
                // the last, receives the piece.
                if (prl.Length > 0 && prl[0] >= 0xE00 && prl[0] <= 0xE7F && pr.Count > 0)
                {
                    var temp = pr[0];

                    prl = temp.Remove(temp.Length - 1) + prl;
                    pr[0] = prl + StringResolver.Decode(-75685802);
                }
                else if (prl.Length > 1 && (prl[0] == ' ' || prl[0] == '/') &&
                         prl[1] >= 0xE00 && prl[1] <= 0xE7F && pr.Count > 0)
                {
                    var temp = pr[0];

                    prl = temp.Remove(temp.Length - 1) + prl;
                    pr[0] = prl + StringResolver.Decode(-75685802);
                }
                else
                {
                    prl += StringResolver.Decode(-75685802);
                    pr.Add(prl);
                }

                // Cut out the newly parsed part of the string for further parsing
                str = str.Substring(indClose + 1, str.Length - indClose - 1);
            }
        }
        else if (str[0] == '<')
        {
            var res = str.Substring(1, str.Length - 2);
            bh = DecodeHexString(res);
        }

        bh = UnescapeSequences(bh);
        if (sr[0] == '(' || sr[0] == '<')
            pr.Add(bh);
        return pr;
    }

    /// <summary>
    /// Checks whether the string still contains any of the known marker sequences.
    /// </summary>
    /// <param name="a">a.</param>
    /// <returns>
    ///   <c>true</c> if a marker sequence is found; otherwise, <c>false</c>.
    /// </returns>
    private bool ContainsPendingEscapes(string a)
    {
        // Returns true as soon as any of ten fixed sequences occurs in the text.
        var source = a;
        if (source.Contains(StringResolver.Decode(-75517655)) ||
            source.Contains(StringResolver.Decode(-75673235)) ||
            source.Contains(StringResolver.Decode(-75517658)) ||
            a.Contains(StringResolver.Decode(-75517633)) ||
            a.Contains(StringResolver.Decode(-75517644)) ||
            a.Contains(StringResolver.Decode(-75518259)) ||
            a.Contains(StringResolver.Decode(-75518246)) ||
            a.Contains(StringResolver.Decode(-75518253)) ||
            a.Contains(StringResolver.Decode(-75738674)) ||
            a.Contains(StringResolver.Decode(-75518311)))
        {
            return true;
        }

        return false;
    }

    /// <summary>
    /// Decodes escaped text into a readable string.
    /// </summary>
    /// <param name="sr">The source.</param>
    /// <param name="type0FontWithIdentity">if set to <c>true</c> the font is a Type0 font with identity encoding.</param>
    /// <returns></returns>
    public string DecodeText(string sr, bool type0FontWithIdentity)
    {
        // Returns a single string: all pieces are joined, and raw text between the pieces of an
        // array operand is dropped rather than kept.
        var r = string.Empty;
        var str = sr;
        arho = type0FontWithIdentity;

        if (str[0] == '(')
        {
            if (str.Contains(StringResolver.Decode(-75517680)))
            {
                var sBuilder = new StringBuilder(str);
                sBuilder.Replace(StringResolver.Decode(-75517680), string.Empty);

                str = sBuilder.ToString();
            }

            str = str.Substring(1, str.Length - 2);
            r = DecodeLiteral(str);

            var isDecoded = false;
            // isDecoded records that escapes were already resolved here, so the repeated
            // unescaping below is skipped.
            if (r.Contains(StringResolver.Decode(-75673243)) &&
                GetBaseFontName() == StringResolver.Decode(-75528296))
            {
                isDecoded = true;
                r = UnescapeSequences(r);
            }

            if (dictionary.ContainsKey2(StringResolver.Decode(-75528045)) &&
                dictionary.GetValue(StringResolver.Decode(-75528045)) is PdfName subtype &&
                subtype.GetName() == StringResolver.Decode(-75528296))
            {
                var prl = r;
                if (!isDecoded)
                {
                    // Repeats unescaping for as long as ContainsPendingEscapes reports a sequence,
                    // then reads the low bytes of the result as UTF-16 big-endian.
                    do
                    {
                        prl = UnescapeSequences(prl);
                    } while (ContainsPendingEscapes(prl));
                }

                var temp = new List<byte>();
                foreach (var c in prl)
                {
                    temp.Add((byte)c);
                }

                r = Encoding.BigEndianUnicode.GetString(temp.ToArray());
            }
        }
        else if (str[0] == '[')
        {
            if (str.Contains(StringResolver.Decode(-75517680)))
            {
                var sBuilder = new StringBuilder(str);
                sBuilder.Replace(StringResolver.Decode(-75517680), string.Empty);

                str = sBuilder.ToString();
            }

            str = str.Substring(1, str.Length - 2);

            // Walks the array without the second-')' lookahead and without keeping the text
            // between pieces; when neither '(' nor '<' remains, the loop ends.
            while (str.Length > 0)
            {
                var isHex = false;
                var indOpen = str.IndexOf('(');
                var indClose = str.IndexOf(')');
                var tempOpen = str.IndexOf('<');
                var tempClose = str.IndexOf('>');

                if (tempOpen < indOpen && tempOpen > -1)
                {
                    indOpen = tempOpen;
                    indClose = tempClose;
                    isHex = true;
                }

                if (indOpen < 0)
                {
                    indOpen = str.IndexOf('<');
                    indClose = str.IndexOf('>');
                    if (indOpen < 0)
                        break;

                    isHex = true;
                }
                else if (indClose > 0)
                {
                    // The escaped-')' search applies only to literal pieces, and unlike the
                    // list-returning parsers it does not stop at a double backslash.
                    while (str[indClose - 1] == '\\')
                    {
                        if (str.IndexOf(')', indClose + 1) < 0)
                            break;

                        indClose = str.IndexOf(')', indClose + 1);
                    }
                }

                var res = str.Substring(indOpen + 1, indClose - indOpen - 1);

                if (isHex)
                    r += DecodeHexString(res);
                else
                    r += DecodeLiteral(res);

                str = str.Substring(indClose + 1, str.Length - indClose - 1);
            }
        }
        else if (str[0] == '<')
        {
            str = str.Substring(1, str.Length - 2);
            r = DecodeHexString(str);
        }

        // Applies the font maps to the whole joined string, using the same conditions and priority
        // as ParseTextParts.
        if (GetBaseFontName() != StringResolver.Decode(-75528296) ||
            (GetBaseFontName() == StringResolver.Decode(-75528296) && GetFont() == null ||
             GetBaseFontName() == StringResolver.Decode(-75528296) && allowSubstitution))
        {
            arhs = true;
            if (GetCodeToNameMap() != null && GetCodeToNameMap().Count > 0)
                r = DecodeWithMap(r);
            else if (GetStringMap() != null && GetStringMap().Count > 0)
                r = ResolveEscapes(r);
            else if (GetBaseFontName() != string.Empty)
                r = UnescapeSequences(r);
        }

        // EncodeWithMap runs only when arhe is set and the font is not using Unicode encoding.
        if (arhe != null && !UseUnicodeEncoding())
        {
            r = EncodeWithMap(r);
        }

        // Transliterate runs for one font name while arik is false.
        if (GetFontName() == StringResolver.Decode(-75518326) && !arik)
        {
            r = Transliterate(r);
        }

        // For one base font name, every character above 126 is replaced by its entry in
        // GetCharNames(), indexed by the character's low byte; for example, 0xE9 becomes
        // GetCharNames()[233]. Characters up to 126 are copied as they are.
        if (GetBaseFontName() == StringResolver.Decode(-75517411))
        {
            var ar = string.Empty;
            foreach (var a in r)
            {
                if ((byte)a > 126)
                {
                    var b = GetCharNames()[(byte)a];
                    ar += b;
                }
                else
                {
                    ar += a.ToString();
                }
            }

            // A non-empty rebuilt string replaces r, while empty input leaves r unchanged.
            if (ar != string.Empty)
                r = ar;
        }

        // When r holds a given sequence, U+0092 becomes U+2019, the right single quotation mark.
        // Otherwise, for one base font name and one exact value, the low bytes of r are decoded
        // again with a named encoding.
        if (r.Contains(StringResolver.Decode(-75518314)))
        {
            r = r.Replace('\u0092', '\u2019');
        }
        else if (GetBaseFontName() == StringResolver.Decode(-75517404) && r == StringResolver.Decode(-75518290))
        {
            var bytes = new byte[r.Length];
            for (var k = 0; k < r.Length; k++)
            {
                bytes[k] = (byte)r[k];
            }

            r = Encoding.GetEncoding(StringResolver.Decode(-75518298)).GetString(bytes);
        }

        return r;
    }

    /// <summary>
    /// Resolves the octal escapes of a literal string.
    /// </summary>
    /// <param name="a">The literal text.</param>
    /// <returns></returns>
    internal string DecodeLiteral(string a)
    {
        // Turns octal escapes into characters, so that \101 (octal 101, decimal 65) becomes 'A',
        // and records each code it converts.
        var c = a;
        var pos = -1;
        var digits = 3;
        var isMacRoman = false;
        var isWinAnsi = false;

        // The loop runs while the text holds one sequence without another, or holds a third. pos
        // moves forward on every pass, so each backslash is visited once and then each NUL.
        while (c.Contains(StringResolver.Decode(-75673235)) && !c.Contains(StringResolver.Decode(-75673243)) ||
               c.Contains(StringResolver.Decode(-75685263)))
        {
            var octal = string.Empty;
            // Backslashes are handled before NUL characters. A NUL introduces a two-digit code
            // instead of three, and once digits drops to two it stays two for the rest of the
            // call.
            if (c.IndexOf('\\', pos + 1) >= 0)
            {
                pos = c.IndexOf('\\', pos + 1);
            }
            else
            {
                pos = c.IndexOf('\0', pos + 1);
                if (pos < 0)
                    break;

                digits = 2;
            }

            // Collects up to digits characters after the marker. Digits 8 and 9 are skipped, any
            // other non-digit cancels the escape, and a marker too close to the end yields
            // nothing; for \101 the collected octal is 101.
            for (var y = pos + 1; y <= pos + digits; y++)
            {
                if (y < c.Length)
                {
                    if (int.TryParse(c[y].ToString(), out var digit))
                    {
                        if (digit > 7)
                            continue;

                        octal += c[y].ToString();
                        continue;
                    }

                    octal = string.Empty;
                    break;
                }

                octal = string.Empty;
            }

            if (octal != string.Empty)
            {
                // Converts the collected octal digits to a number, so 101 becomes 65.
                var code = (int)Convert.ToUInt64(octal, 8);
                var s = string.Empty;
                var ch = (char)code;

                // With a code-to-name map, or a string map that has this code as a key, the raw
                // code becomes the character so that the map can resolve it later.
                if (GetCodeToNameMap() != null && GetCodeToNameMap().Count > 0)
                {
                    s = ch.ToString();
                }
                else if (GetStringMap() != null && GetStringMap().Count > 0 &&
                         GetStringMap().ContainsKey(code.ToString()))
                {
                    s = ch.ToString();
                }
                else if (GetBaseFontName() != StringResolver.Decode(-75517411))
                {
                    // Otherwise the code is read as one byte in Windows-1252 (code page 1252), so
                    // 65 gives 'A' and 128 gives '€'. The resulting character is mapped back to
                    // the original code in the code-to-GID map, and on duplicates the first code
                    // is kept.
                    s = Encoding.GetEncoding(1252).GetString(new[] { Convert.ToByte(code) });
                    var last = 0;
                    foreach (var x in s.ToCharArray())
                    {
                        last = x;
                    }

                    if (!GetCodeToGidMap().ContainsKey(last))
                        GetCodeToGidMap().Add(last, code);

                    isWinAnsi = true;
                }
                else
                {
                    // For the one base font name, the byte is read in Mac Roman (code page 10000)
                    // and recorded in the code-to-GID map in the same way.
                    s = Encoding.GetEncoding(10000).GetString(new[] { Convert.ToByte(code) });
                    var last = 0;
                    foreach (var x in s.ToCharArray())
                    {
                        last = x;
                    }

                    if (!GetCodeToGidMap().ContainsKey(last))
                        GetCodeToGidMap().Add(last, code);

                    isMacRoman = true;
                }

                // Replaces the marker and the following digits characters with the decoded text,
                // so \101 becomes A, and pos now points at the inserted text.
                c = c.Remove(pos, digits + 1);
                c = c.Insert(pos, s);
            }
        }

        if (c.Contains(StringResolver.Decode(-75673235)) && arhi != StringResolver.Decode(-75528296) && c.Length > 1)
        {
            var index = c.IndexOf(StringResolver.Decode(-75673235));
            var next = c[index + 1];
            if (next == '(' || next == ')')
            {
                c = Regex.Unescape(c);
            }
            else if (!c.Contains(StringResolver.Decode(-75673243)))
            {
                // Unescapes repeatedly while the sequence remains and each pass still shortens the
                // text, so the loop cannot repeat on unchanged input.
                var length = 0;
                while (c.Contains(StringResolver.Decode(-75673235)) && c.Length != length)
                {
                    length = c.Length;
                    c = UnescapeSequences(c);
                }
            }
        }

        // Applies to the Mac Roman base font name when no escape went through code page 10000
        // above. InitCharNames runs, and each character whose string is a value in arie gets a
        // ToUnicodeMap entry decoded from its code with code page 10000, unless one already
        // exists.
        if (GetBaseFontName() == StringResolver.Decode(-75517411) && !isMacRoman)
        {
            InitCharNames();
            foreach (var ch in c)
            {
                int code = ch;
                var encoding = Encoding.GetEncoding(10000);
                if (arie.ContainsValue(ch.ToString()) && !ToUnicodeMap.ContainsKey(code))
                {
                    ToUnicodeMap.Add(code, encoding.GetString(new[] { Convert.ToByte(code) }));
                }
            }
        }

        // Applies to another base font name when no Windows-1252 conversion happened above. The
        // original input, not the decoded text, is scanned, and each listed code gets an arjd
        // entry of U+0095 unless one is already present.
        if (GetBaseFontName() == StringResolver.Decode(-75517404) && !isWinAnsi)
        {
            foreach (var ch in a)
            {
                int code = ch;
                switch (code)
                {
                    case 127:
                    case 129:
                    case 131:
                    case 136:
                    case 141:
                    case 143:
                    case 144:
                    case 152:
                    case 157:
                    case 173:
                    case 209:
                        if (!arjd.ContainsKey(code))
                            arjd.Add(code, "\u0095");
                        break;
                }
            }
        }

        return c;
    }

    /// <summary>
    /// Decodes the content of a hex string.
    /// </summary>
    /// <param name="a">The hex digits.</param>
    /// <returns></returns>
    internal string DecodeHexString(string a)
    {
        // Decodes hex digits in groups of two or four, one character per group; every call sets
        // flag bit one, even for empty input.
        var c = string.Empty;
        SetFlagBitOne(true);

        if (!string.IsNullOrEmpty(a))
        {
            // The font's entry under this key must be a name. Three names use two-digit groups,
            // and any other name uses four-digit groups.
            var fontType = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75527467))] as PdfName;
            var step = 2;
            if (fontType.GetName() != StringResolver.Decode(-75528586) &&
                fontType.GetName() != StringResolver.Decode(-75528598) &&
                fontType.GetName() != StringResolver.Decode(-75517621))
            {
                step = 4;
            }

            a = RemoveMarkers(a);
            var original = a;
            string result = null;

            // Consumes the digits from the front, so 00410042 with four-digit groups gives 'A'
            // then 'B', and 4142 with two-digit groups gives the same text. Each group consumes a
            // whole step, so the digit count must be even.
            while (a.Length > 0)
            {
                // A remaining length that is not a multiple of four switches to two-digit groups
                // for the rest of the call; step is never raised back to four.
                if (a.Length % 4 != 0)
                    step = 2;

                var hex = a.Substring(0, step);

                // Before each group is parsed, the entry under this key is inspected when the
                // dictionary has that key and lacks the other one. These checks repeat for every
                // group.
                if (dictionary.ContainsKey2(StringResolver.Decode(-75518283)) &&
                    !dictionary.ContainsKey2(StringResolver.Decode(-75528085)))
                {
                    var descendants = dictionary.GetValue(StringResolver.Decode(-75518283)) as ObjectArray2;
                    if (descendants != null)
                    {
                        // For a direct array, the group goes through ShiftHexCode when the first
                        // entry is a reference to a dictionary whose descriptor lacks a given key
                        // and whose subtype matches.
                        if (descendants[0] is ValueReference descendantRef)
                        {
                            var descendant = descendantRef.GetValue() as PropertyBag3;
                            var descriptor = (descendant.GetValue(StringResolver.Decode(-75518369)) as ValueReference).GetValue() as PropertyBag3;
                            if (descriptor != null &&
                                descendant.ContainsKey2(StringResolver.Decode(-75527467)) &&
                                !descriptor.ContainsKey2(StringResolver.Decode(-75518368)) &&
                                (descendant.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75518352))
                            {
                                hex = ShiftHexCode(hex);
                            }
                        }
                    }
                    else if (dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75518283))))
                    {
                        // For an array held through a reference, the first descendant's system
                        // info is checked. When registry and ordering match, supplement is 0, the
                        // subtype matches, arje is null and arii is false, the font is marked as a
                        // subset and the group goes through AdjustHexCode.
                        var arrayRef = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75518283))] as ValueReference;
                        if (arrayRef != null)
                        {
                            var array = arrayRef.GetValue() as ObjectArray2;
                            if (array[0] is ValueReference firstRef)
                            {
                                var descendant = firstRef.GetValue() as PropertyBag3;
                                if (descendant != null &&
                                    descendant.ContainsKey2(StringResolver.Decode(-75518457)) &&
                                    descendant.ContainsKey2(StringResolver.Decode(-75527467)))
                                {
                                    var subtype = descendant.GetValue(StringResolver.Decode(-75527467)) as PdfName;
                                    var systemInfo = (descendant.GetValue(StringResolver.Decode(-75518457)) as ValueReference).GetValue() as PropertyBag3;
                                    if (systemInfo != null &&
                                        systemInfo.ContainsKey2(StringResolver.Decode(-75518421)) &&
                                        systemInfo.ContainsKey2(StringResolver.Decode(-75518406)) &&
                                        systemInfo.ContainsKey2(StringResolver.Decode(-75518411)))
                                    {
                                        var registry = systemInfo.GetValue(StringResolver.Decode(-75518421)) as TextValue;
                                        var supplement = systemInfo.GetValue(StringResolver.Decode(-75518411)) as NumericValue;
                                        var ordering = systemInfo.GetValue(StringResolver.Decode(-75518406)) as TextValue;
                                        if (registry.acky() != null)
                                        {
                                            if (ordering.acky() != null &&
                                                registry.acky() == StringResolver.Decode(-75517990) &&
                                                ordering.acky() == StringResolver.Decode(-75517994) &&
                                                supplement.IntValue() == 0 &&
                                                subtype.GetName() == StringResolver.Decode(-75518352) &&
                                                arje == null && !arii)
                                            {
                                                IsSubset = true;
                                                hex = AdjustHexCode(hex);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                // Turns the group's hex value into one character, so 0041 gives 'A'; result holds
                // the text decoded so far.
                c += ((char)long.Parse(hex, NumberStyles.HexNumber)).ToString();
                a = a.Substring(step, a.Length - step);
                result = c;
            }

            // When the text holds one of three sequences and the original digits are shorter than
            // one group, the digits are read as an integer. Its bytes, in the machine's byte
            // order, are decoded with Windows-1251 (code page 1251), and only the first character
            // is kept.
            if (result.Contains(StringResolver.Decode(-75517983)) ||
                result.Contains(StringResolver.Decode(-75517959)) ||
                result.Contains(StringResolver.Decode(-75518314)))
            {
                if (original.Length < step)
                {
                    c = string.Empty;
                    var bytes = BitConverter.GetBytes(int.Parse(original, NumberStyles.HexNumber));
                    a = Encoding.GetEncoding(1251).GetString(bytes);
                    a = a.Remove(1);
                    c += a;
                }
            }
        }

        return c;
    }

    /// <summary>
    /// Adds a fixed offset to groups that start with a given two-digit prefix and reformats them
    /// with a fixed format string; other groups pass through unchanged.
    /// </summary>
    internal string AdjustHexCode(string a)
    {
        if (a.Substring(0, 2) == StringResolver.Decode(-75510831))
        {
            if (a.Substring(2, 1) != StringResolver.Decode(-75684773) &&
                a.Substring(2, 1) != StringResolver.Decode(-75684756))
            {
                // Parses the whole group as hex and adds 29, so a value of 4096 becomes 4125
                // before it is reformatted.
                var code = int.Parse(a, NumberStyles.HexNumber);
                code += 29;
                a = code.ToString(StringResolver.Decode(-75685407));
            }
            else
            {
                var code = int.Parse(a, NumberStyles.HexNumber);
                code += 1335;
                a = code.ToString(StringResolver.Decode(-75685407));
            }
        }

        return a;
    }

    /// <summary>
    /// Combines the characters of a two-byte string, resolving its escapes.
    /// </summary>
    /// <param name="a">The text.</param>
    /// <returns></returns>
    internal string DecodeTwoByteEscapes(string a)
    {
        // code carries a pending high part: a character 1 sets it, and it is multiplied by 256
        // into the next character.
        var result = string.Empty;
        var code = 0;
        var isEscape = false;

        // Only composite fonts with the matched base font name are changed; any other input is
        // returned as it was.
        if (GetBaseFontName() == StringResolver.Decode(-75528296))
        {
            if (IsCompositeFont())
            {
                foreach (var ch in a)
                {
                    // A character 1 is kept and becomes the high part of the next code. For
                    // example, 1 followed by 'A' (65) gives 1*256+65 = 321, so the output holds
                    // U+0001 and then U+0141.
                    if (ch == 1)
                    {
                        code = ch;
                        result += ch.ToString();
                    }
                    else if (ch == '\\')
                    {
                        // A backslash is written out as a fixed sequence and makes the next
                        // character an escape, so both end up in the result.
                        isEscape = true;
                        result += StringResolver.Decode(-75673235);
                    }
                    else if (isEscape)
                    {
                        // The escape letters n, b, t, r and f become their control characters and
                        // drop any pending high part; other escaped characters combine with it
                        // like ordinary ones.
                        var escaped = ch;
                        var isKnown = true;
                        switch (ch)
                        {
                            case 'n':
                                escaped = '\n';
                                break;
                            case 'b':
                                escaped = '\b';
                                break;
                            case 't':
                                escaped = '\t';
                                break;
                            case 'r':
                                escaped = '\r';
                                break;
                            case 'f':
                                escaped = '\f';
                                break;
                            default:
                                isKnown = false;
                                break;
                        }

                        if (isKnown)
                            code = escaped;
                        else
                            code = code * 256 + ch;

                        result += Convert.ToString(Convert.ToChar(code));
                        isEscape = false;
                        code = 0;
                    }
                    else
                    {
                        // An ordinary character combines with any pending high part and code is
                        // reset; without a high part the character is copied unchanged.
                        code = code * 256 + ch;
                        result += Convert.ToString(Convert.ToChar(code));
                        code = 0;
                    }
                }

                a = result;
            }
        }

        return a;
    }

    /// <summary>
    /// Shifts a hex group by a fixed offset chosen from its first two digits and, for the second
    /// prefix, from its third digit, then reformats it with a fixed format string. Groups with
    /// other prefixes pass through unchanged.
    /// </summary>
    internal string ShiftHexCode(string a)
    {
        if (a.Substring(0, 2) == StringResolver.Decode(-75510809))
        {
            // For the first prefix, adds 816, so 4096 becomes 4912.
            var code = int.Parse(a, NumberStyles.HexNumber);
            code += 816;
            a = code.ToString(StringResolver.Decode(-75685407));
        }
        else if (a.Substring(0, 2) == StringResolver.Decode(-75510831))
        {
            // For the second prefix, adds 29 when the third digit is one of two values and 1335
            // otherwise, so 4096 becomes 4125 or 5431.
            if (a.Substring(2, 1) == StringResolver.Decode(-75684773) ||
                a.Substring(2, 1) == StringResolver.Decode(-75684756))
            {
                var code = int.Parse(a, NumberStyles.HexNumber);
                code += 29;
                a = code.ToString(StringResolver.Decode(-75685407));
            }
            else
            {
                var code = int.Parse(a, NumberStyles.HexNumber);
                code += 1335;
                a = code.ToString(StringResolver.Decode(-75685407));
            }
        }

        return a;
    }
}
