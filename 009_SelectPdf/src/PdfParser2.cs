/*
 * Reads the lexical pieces of PDF syntax from an ITokenSource: whitespace and percent comments,
 * bare words, keywords, names with #-escapes, hex strings and parenthesized literal strings. Each
 * reader checks for the end of the source, looks at upcoming characters to decide when to stop,
 * and consumes characters as it goes. Callers must therefore place the source on a token's first
 * character before calling. String readers return raw bytes, built from hex text by HexToBytes and
 * its static lookup table. DecodeUtf8 turns bytes into text when a caller needs it.
 */
using System;
using System.Collections.Generic;
using System.Text;


internal static class PdfParser2
{
    /// <summary>
    /// Maps ASCII hex digit codes to their values: '0' to '9' become 0 to 9, and both 'a' to 'f'
    /// and 'A' to 'F' become 10 to 15; every other code below 128 stays 0.
    /// </summary>
    private static int[] hexValues;

    static PdfParser2()
    {
        hexValues = new int[128];
        for (int i = 0; i < 10; i++)
        {
            hexValues[48 + i] = i;
        }
        for (int j = 0; j < 6; j++)
        {
            hexValues[97 + j] = 10 + j;
            hexValues[65 + j] = 10 + j;
        }
    }

    /// <summary>
    /// Discards characters up to and including the next line feed, or up to the end of the source;
    /// SkipComments uses it to drop the rest of a comment line.
    /// </summary>
    public static void SkipLiteralBody(ITokenSource source)
    {
        while (!source.__nfeff59a10fd578a8d682374e())
        {
            if (source.__na8e2ea5a25f0d38f6bcc5f51() == 10)
            {
                break;
            }
        }
    }

    /// <summary>
    /// Repeats while the next character is '%', so several comment lines separated by whitespace
    /// are all skipped and the source stops on the first character that is neither comment nor
    /// whitespace.
    /// </summary>
    public static void SkipComments(ITokenSource source)
    {
        SkipWhitespace(source);
        while (!source.__nfeff59a10fd578a8d682374e() && source.__nfeff59a10fd578a8d682374e(0) == 37)
        {
            SkipLiteralBody(source);
            SkipWhitespace(source);
        }
    }

    public static void SkipWhitespace(ITokenSource source)
    {
        while (!source.__nfeff59a10fd578a8d682374e() && CharPredicates.IsWhiteSpace(source.__nfeff59a10fd578a8d682374e(0)))
        {
            source.__na8e2ea5a25f0d38f6bcc5f51();
        }
    }

    /// <summary>
    /// Decodes the whole array as UTF-8; a null array throws when its length is read.
    /// </summary>
    public static string DecodeUtf8(byte[] bytes)
    {
        Encoding utf8 = Encoding.UTF8;
        return utf8.GetString(bytes, 0, bytes.Length);
    }

    /// <summary>
    /// Collects characters for as long as CharPredicates.StartsWithNumber holds for the source;
    /// returns an empty string if it fails at once or the source is already at its end.
    /// </summary>
    public static string ReadWord(ITokenSource source)
    {
        StringBuilder stringBuilder = new StringBuilder();
        while (true)
        {
            if (source.__nfeff59a10fd578a8d682374e())
            {
                break;
            }
            if (CharPredicates.StartsWithNumber(source))
            {
                stringBuilder.Append((char)source.__na8e2ea5a25f0d38f6bcc5f51());
                continue;
            }
            break;
        }
        return stringBuilder.ToString();
    }

    /// <summary>
    /// Drops the leading character, then collects characters up to a delimiter or the end. A '#'
    /// followed by two hex digits becomes one character, so A#20B yields "A B". If the escape is
    /// cut short, '#' and the digits read so far are kept as text.
    /// </summary>
    public static string ReadName(ITokenSource source)
    {
        StringBuilder stringBuilder = new StringBuilder();
        source.__na8e2ea5a25f0d38f6bcc5f51();
        while (true)
        {
            if (source.__nfeff59a10fd578a8d682374e())
            {
                break;
            }
            if (!CharPredicates.IsDelimiter(source.__nfeff59a10fd578a8d682374e(0)))
            {
                char c = (char)source.__na8e2ea5a25f0d38f6bcc5f51();
                if (c == '#')
                {
                    if (TryReadHexEscape(source, out string result))
                    {
                        stringBuilder.Append(result);
                    }
                    else
                    {
                        stringBuilder.Append(c);
                        stringBuilder.Append(result);
                    }
                    continue;
                }
                stringBuilder.Append(c);
                continue;
            }
            break;
        }
        return stringBuilder.ToString();
    }

    /// <summary>
    /// Stops at a delimiter or at the first digit without consuming it, so for abc12 only abc is
    /// read and the digits are left for the next reader.
    /// </summary>
    public static string ReadKeyword(ITokenSource source)
    {
        StringBuilder stringBuilder = new StringBuilder();
        while (true)
        {
            if (source.__nfeff59a10fd578a8d682374e())
            {
                break;
            }
            if (!CharPredicates.IsDelimiter(source.__nfeff59a10fd578a8d682374e(0)))
            {
                if (char.IsNumber((char)source.__nfeff59a10fd578a8d682374e(0)))
                {
                    break;
                }
                stringBuilder.Append((char)source.__na8e2ea5a25f0d38f6bcc5f51());
                continue;
            }
            break;
        }
        return stringBuilder.ToString();
    }

    /// <summary>
    /// Drops the opening character and skips anything that is not a hex digit, such as whitespace,
    /// up to the closing '&gt;', which is consumed when present. An odd count is padded with a
    /// trailing '0': &lt;ABC&gt; becomes ABC0 and yields 0xAB, 0xC0.
    /// </summary>
    public static byte[] ReadHexString(ITokenSource source)
    {
        StringBuilder stringBuilder = new StringBuilder();
        source.__na8e2ea5a25f0d38f6bcc5f51();
        while (true)
        {
            if (source.__nfeff59a10fd578a8d682374e() || source.__nfeff59a10fd578a8d682374e(0) == 62)
            {
                break;
            }
            if (CharPredicates.IsHexDigit(source.__nfeff59a10fd578a8d682374e(0)))
            {
                stringBuilder.Append((char)source.__na8e2ea5a25f0d38f6bcc5f51());
            }
            else
            {
                source.__na8e2ea5a25f0d38f6bcc5f51();
            }
        }
        if (!source.__nfeff59a10fd578a8d682374e())
        {
            source.__na8e2ea5a25f0d38f6bcc5f51();
        }
        if (stringBuilder.Length % 2 == 1)
        {
            stringBuilder.Append('0');
        }
        return HexToBytes(stringBuilder.ToString());
    }

    /// <summary>
    /// Depth starts at 1 for the opening parenthesis, which is consumed first. Unescaped '(' and
    /// ')' raise and lower the depth, so balanced inner parentheses stay part of the string. The
    /// ')' that brings depth to 0, or the end of the source, ends the string; a ')' is consumed
    /// after the loop.
    /// </summary>
    public static byte[] ReadLiteralString(ITokenSource source)
    {
        List<byte> list = new List<byte>();
        source.__na8e2ea5a25f0d38f6bcc5f51();
        int depth = 1;
        while (depth > 0 && !source.__nfeff59a10fd578a8d682374e())
        {
            // A backslash starts an escape. A known escape letter maps through UnescapeChar, and a
            // backslash before CR or LF joins lines by skipping that line break. An octal run is
            // decoded, and before any other character only the backslash is dropped.
            if (source.__nfeff59a10fd578a8d682374e(0) == 92)
            {
                if (IsEscapeChar(source.__nfeff59a10fd578a8d682374e(1)))
                {
                    source.__na8e2ea5a25f0d38f6bcc5f51();
                    if (source.__nfeff59a10fd578a8d682374e(0) != 13 && source.__nfeff59a10fd578a8d682374e(0) != 10)
                    {
                        list.Add((byte)UnescapeChar(source.__na8e2ea5a25f0d38f6bcc5f51()));
                    }
                    else
                    {
                        if (source.__na8e2ea5a25f0d38f6bcc5f51() == 13 && !source.__nfeff59a10fd578a8d682374e() && source.__nfeff59a10fd578a8d682374e(0) == 10)
                        {
                            source.__na8e2ea5a25f0d38f6bcc5f51();
                        }
                    }
                }
                else if (CharPredicates.IsOctalDigit(source.__nfeff59a10fd578a8d682374e(1)))
                {
                    // Reads up to three octal digits and left-pads them to three: \53 gives 0,5,3
                    // and 5*8+3 = 43. Values above 255 keep only their low 8 bits when cast to
                    // byte.
                    int remaining = 3;
                    source.__na8e2ea5a25f0d38f6bcc5f51();
                    List<byte> digits = new List<byte>();
                    while (!source.__nfeff59a10fd578a8d682374e() && CharPredicates.IsOctalDigit(source.__nfeff59a10fd578a8d682374e(0)) && remaining > 0)
                    {
                        digits.Add((byte)(source.__na8e2ea5a25f0d38f6bcc5f51() - 48));
                        remaining--;
                    }
                    while (digits.Count < 3)
                    {
                        digits.Insert(0, 0);
                    }
                    int value = 0;
                    int factor = 1;
                    for (int i = 2; i >= 0; i--)
                    {
                        value += digits[i] * factor;
                        factor *= 8;
                    }
                    list.Add((byte)value);
                }
                else
                {
                    source.__na8e2ea5a25f0d38f6bcc5f51();
                }
                continue;
            }
            if (source.__nfeff59a10fd578a8d682374e(0) == 40)
            {
                depth++;
            }
            else if (source.__nfeff59a10fd578a8d682374e(0) == 41)
            {
                depth--;
                if (depth == 0)
                {
                    break;
                }
            }
            list.Add(source.__na8e2ea5a25f0d38f6bcc5f51());
        }
        if (!source.__nfeff59a10fd578a8d682374e())
        {
            source.__na8e2ea5a25f0d38f6bcc5f51();
        }
        return list.ToArray();
    }

    /// <summary>
    /// Turns hex text into bytes two characters at a time through the lookup table, so "1F" becomes
    /// 0x1F. Null or empty input gives an empty array, and odd-length input first gets a fixed
    /// prefix.
    /// </summary>
    public static byte[] HexToBytes(string hex)
    {
        if (string.IsNullOrEmpty(hex))
        {
            return new byte[0];
        }
        if (hex.Length % 2 != 0)
        {
            hex = StringResolver.Decode(-75684773) + hex;
        }
        byte[] array = new byte[hex.Length >> 1];
        for (int i = 0; i < hex.Length; i += 2)
        {
            array[i >> 1] = (byte)(hexValues[hex[i]] << 4 | hexValues[hex[i + 1]]);
        }
        return array;
    }

    /// <summary>
    /// Accepts line feed, carriage return, both parentheses, backslash and the letters b, f, n, r
    /// and t as one-character escapes after a backslash.
    /// </summary>
    public static bool IsEscapeChar(int value)
    {
        switch (value)
        {
            case 10:
            case 13:
            case 40:
            case 41:
            case 92:
            case 98:
            case 102:
            case 110:
            case 114:
            case 116:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Any code without a mapping, including CR and LF, yields the null character.
    /// </summary>
    public static char UnescapeChar(int value)
    {
        switch (value)
        {
            case 40:
                return '(';
            case 41:
                return ')';
            case 92:
                return '\\';
            case 98:
                return '\b';
            case 102:
                return '\f';
            case 110:
                return '\n';
            case 114:
                return '\r';
            case 116:
                return '\t';
            default:
                return '\0';
        }
    }

    /// <summary>
    /// Checks each of up to two characters before consuming it. It fails when the source ends or a
    /// delimiter or non-hex character appears, leaving that character in the source, and returns
    /// the digits gathered before that. Otherwise it decodes the pair through HexToBytes into one
    /// character.
    /// </summary>
    private static bool TryReadHexEscape(ITokenSource source, out string text)
    {
        StringBuilder stringBuilder = new StringBuilder();
        for (int i = 0; i < 2; i++)
        {
            char c = source.__nfeff59a10fd578a8d682374e() ? '\0' : (char)source.__nfeff59a10fd578a8d682374e(0);
            if (source.__nfeff59a10fd578a8d682374e() || (CharPredicates.IsDelimiter(c) || !CharPredicates.IsHexDigit(c)))
            {
                text = stringBuilder.ToString();
                return false;
            }
            source.__na8e2ea5a25f0d38f6bcc5f51();
            stringBuilder.Append(c);
        }
        char decoded = (char)HexToBytes(stringBuilder.ToString())[0];
        text = decoded.ToString();
        return true;
    }
}
