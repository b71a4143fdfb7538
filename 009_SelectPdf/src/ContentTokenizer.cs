/*
 * Static readers that pull PDF content tokens byte by byte from a CharSource. They skip whitespace
 * and % comments, and read names with #xx escapes, keywords, hex strings and literal strings with
 * backslash escapes and nested parentheses. Each token reader expects the source to sit on the
 * token's first byte, usually its opening delimiter, and consumes its closing delimiter if it has
 * one. The hexValues table, filled in the static constructor, backs every hex-to-byte conversion.
 */
using System.Text;

internal static class ContentTokenizer
{
    /// <summary>
    /// Indexed by ASCII code, holding the values of 0-9, a-f and A-F. All other entries stay 0.
    /// </summary>
    private static int[] hexValues;

    static ContentTokenizer()
    {
        hexValues = new int[128];

        for (int x = 0; x < 10; x++)
        {
            hexValues[(int)'0' + x] = x;
        }

        for (int x = 0; x < 6; x++)
        {
            hexValues[(int)'a' + x] = 10 + x;

            hexValues[(int)'A' + x] = 10 + x;
        }
    }

    /// <param name="toWrite"></param>
    public static void SkipLine(CharSource toWrite)
    {
        // Consumes bytes up to and including the first LF (10). A lone CR does not end the line.
        while (!toWrite.IsAtEnd())
        {
            if ((toWrite.ReadByte() == 10))
            {
                break;
            }
        }
    }

    /// <param name="toWrite"></param>
    public static void SkipComments(CharSource toWrite)
    {
        // A % that appears after whitespace starts a comment to the end of the line. The loop
        // handles several comment lines in a row.
        SkipWhitespace(toWrite);

        while ((!toWrite.IsAtEnd()) && (toWrite.PeekByteAt(0) == '%'))
        {
            ContentTokenizer.SkipLine(toWrite);

            SkipWhitespace(toWrite);
        }
    }

    /// <param name="toWrite"></param>
    public static void SkipWhitespace(CharSource toWrite)
    {
        while (!toWrite.IsAtEnd() && CharRules.IsWhiteSpace(toWrite.PeekByteAt(0)))
        {
            toWrite.ReadByte();
        }
    }

    /// <param name="item"></param>
    /// <returns></returns>
    public static string DecodeUtf8(byte[] item)
    {
        Encoding encoding = Encoding.UTF8;

        return encoding.GetString(item, 0, item.Length);
    }

    /// <param name="toWrite"></param>
    /// <returns></returns>
    public static string ReadRegularChars(CharSource toWrite)
    {
        System.Text.StringBuilder builder = new System.Text.StringBuilder();

        // Stops when the source ends or when CharRules.IsSignedNumber rejects the current
        // position. Each byte is appended as one char.
        while (!toWrite.IsAtEnd() && CharRules.IsSignedNumber(toWrite))
        {
            builder.Append((char)toWrite.ReadByte());
        }

        return builder.ToString();
    }

    /// <summary>
    /// Reads Name tokens
    /// </summary>
    /// <param name="toWrite"></param>
    /// <returns></returns>
    public static string ReadNameWithEscapes(CharSource toWrite)
    {
        System.Text.StringBuilder builder = new System.Text.StringBuilder();

        // Ignore '/'
        toWrite.ReadByte();

        // The delimiter that ends the name is left in the source. A '#' followed by two hex digits
        // becomes one character, so "/A#20B" reads as "A B". If the escape fails, the '#' and the
        // digits accepted so far are kept as text.
        while (!toWrite.IsAtEnd() && !CharRules.IsDelimiter(toWrite.PeekByteAt(0)))
        {
            char c = (char)toWrite.ReadByte();

            if (c == '#')
            {
                string enc;

                if (TryReadHexEscape(toWrite, out enc))
                {
                    builder.Append(enc);
                }
                else
                {
                    builder.Append(c);

                    builder.Append(enc);
                }
            }
            else
            {
                builder.Append(c);
            }
        }

        return builder.ToString();
    }

    /// <param name="toWrite"></param>
    /// <returns></returns>
    public static string ReadKeyword(CharSource toWrite)
    {
        StringBuilder builder = new StringBuilder();

        // Reading also stops at a digit, so "abc1" yields "abc" and leaves the 1 in the source.
        while ((!toWrite.IsAtEnd()) && (!CharRules.IsDelimiter(toWrite.PeekByteAt(0)) && !char.IsNumber((char)toWrite.PeekByteAt(0))))
        {
            builder.Append((char)toWrite.ReadByte());
        }

        return builder.ToString();
    }

    /// <param name="toWrite"></param>
    /// <returns></returns>
    public static byte[] ReadHexString(CharSource toWrite)
    {
        System.Text.StringBuilder hexChars = new System.Text.StringBuilder();

        // Disregard '<'
        toWrite.ReadByte();

        // Reads until '>' (62) or the end of the source. Non-hex bytes such as whitespace are
        // dropped.
        while (!toWrite.IsAtEnd() && toWrite.PeekByteAt(0) != 62)
        {
            if (CharRules.IsHexDigit(toWrite.PeekByteAt(0)))
            {
                hexChars.Append((char)toWrite.ReadByte());
            }
            else
            {
                // Ignore non hex chars
                toWrite.ReadByte();
            }
        }

        // Read '>'
        if (!toWrite.IsAtEnd())
        {
            toWrite.ReadByte();
        }

        // Fix for odd length char sequences
        if (hexChars.Length % 2 == 1)
        {
            // A trailing '0' is added, so "<ABC>" gives the bytes 0xAB and 0xC0.
            hexChars.Append('0');
        }

        return ContentTokenizer.HexToBytes(hexChars.ToString());
    }

    /// <param name="toWrite"></param>
    /// <returns></returns>
    public static byte[] ReadLiteralString(CharSource toWrite)
    {
        System.Collections.Generic.List<byte> tokenBytes = new System.Collections.Generic.List<byte>();

        // (
        toWrite.ReadByte();

        // Counts nesting. Inner '(' (40) and ')' (41) are stored as data, and only the ')' that
        // brings the count to zero, or the end of the source, ends the loop. For example,
        // "(a(b)c)" yields "a(b)c".
        int openParanthesis = 1;

        while (openParanthesis > 0 && !toWrite.IsAtEnd())
        {
            // Escape handling
            if (toWrite.PeekByteAt(0) == 92)
            {
                if ((ContentTokenizer.IsEscapeChar(toWrite.PeekByteAt(1))))
                {
                    toWrite.ReadByte();

                    // A backslash followed by CR or LF joins lines. Only that line break (CR, LF
                    // or CR LF) is dropped.
                    if (toWrite.PeekByteAt(0) != 13 && toWrite.PeekByteAt(0) != 10)
                    {
                        tokenBytes.Add((byte)ContentTokenizer.UnescapeChar(toWrite.ReadByte()));
                    }
                    else
                    {
                        if (toWrite.ReadByte() == 13 && !toWrite.IsAtEnd() && toWrite.PeekByteAt(0) == 10)
                        {
                            toWrite.ReadByte();
                        }
                    }
                }
                else if (CharRules.IsOctalDigit(toWrite.PeekByteAt(1)))
                {
                    // Max three octal digits
                    int octalCount = 3;

                    System.Collections.Generic.List<byte> traverseCharCode;

                    toWrite.ReadByte();

                    traverseCharCode = new System.Collections.Generic.List<byte>();

                    while (!toWrite.IsAtEnd() && CharRules.IsOctalDigit(toWrite.PeekByteAt(0)))
                    {
                        if ((octalCount <= 0))
                        {
                            break;
                        }

                        traverseCharCode.Add((byte)(toWrite.ReadByte() - 48));

                        --octalCount;
                    }

                    // Up to three octal digits are left-padded to three and read in base 8. For
                    // example, "\53" becomes [0,5,3], giving 5*8+3 = 43, and "\101" gives 65. The
                    // byte cast keeps only the low 8 bits, so "\777" (511) becomes 255.
                    while (traverseCharCode.Count < 3)
                    {
                        traverseCharCode.Insert(0, 0);
                    }

                    int charCode = 0;

                    int factor = 1;

                    for (int i = 2; i >= 0; i--)
                    {
                        charCode += traverseCharCode[i] * factor;

                        factor *= 8;
                    }

                    tokenBytes.Add((byte)charCode);
                }
                else
                {
                    // @note From Adobe Reference 08.1.08
                    // "If a character sequence after a backslash does not match any of
                    // the escape sequences described in Table 3.2 and is not composed
                    // of three octal digits, the backslash is ignored and the character
                    // sequence simply becomes the string data for the object, without
                    // the backslash"
                    toWrite.ReadByte();
                }
            }
            else
            {
                if (toWrite.PeekByteAt(0) == 40)
                {
                    openParanthesis++;
                }
                else if (toWrite.PeekByteAt(0) == 41)
                {
                    openParanthesis--;

                    if (openParanthesis == 0)
                    {
                        break;
                    }
                }

                tokenBytes.Add(toWrite.ReadByte());
            }
        }

        // ')'
        if (!toWrite.IsAtEnd())
        {
            toWrite.ReadByte();
        }

        return tokenBytes.ToArray();
    }

    /// <param name="toWrite"></param>
    /// <returns></returns>
    public static byte[] HexToBytes(string toWrite)
    {
        if (string.IsNullOrEmpty(toWrite))
        {
            return new byte[0];
        }

        if (toWrite.Length % 2 != 0)
        {
            // Odd-length input gets a fixed prefix before the pairs are read.
            toWrite = StringResolver.Decode(-75684773) + toWrite;
        }

        byte[] data = new byte[toWrite.Length >> 1];

        for (int i = 0, length = toWrite.Length; i < length; i += 2)
        {
            // Each pair becomes one byte, high nibble first. For example, "4F" gives 4*16+15 = 79.
            data[i >> 1] = (byte)((hexValues[(int)toWrite[i]] << 4) | hexValues[(int)toWrite[i + 1]]);
        }

        return data;
    }

    /// <param name="toWrite"></param>
    /// <returns></returns>
    public static bool IsEscapeChar(int toWrite)
    {
        // CR and LF count here so that ReadLiteralString can treat a backslash before a line break
        // as a line continuation.
        switch (toWrite)
        {
            case '\n':
            case '\r':
            case '(':
            case ')':
            case '\\':
            case 'b':
            case 'f':
            case 'n':
            case 'r':
            case 't':
                return true;
            default:
                return false;
        }
    }

    /// <param name="toWrite"></param>
    /// <returns></returns>
    public static char UnescapeChar(int toWrite)
    {
        // The default '\0' covers CR and LF, but ReadLiteralString never passes those in.
        switch (toWrite)
        {
            case '(':
                return '(';
            case ')':
                return ')';
            case '\\':
                return '\\';
            case 'b':
                return '\b';
            case 'f':
                return '\f';
            case 'n':
                return '\n';
            case 'r':
                return '\r';
            case 't':
                return '\t';
            default:
                return '\0';
        }
    }

    /// <summary>
    /// Reads a two digit hex escape in a name, and returns true for a successful
    /// escape.
    /// </summary>
    /// <param name="ptr">The source to read from</param>
    /// <param name="escaped">output, the string</param>
    /// <returns></returns>
    private static bool TryReadHexEscape(CharSource ptr, out string escaped)
    {
        // Each byte is checked before it is consumed. On failure, escaped holds only the digits
        // accepted before the check that failed, and the failing byte stays in the source.
        StringBuilder buffer = new System.Text.StringBuilder();

        for (int j = 0; j < 2; j++)
        {
            char c = ptr.IsAtEnd() ? '\0' : (char)ptr.PeekByteAt(0);

            if (ptr.IsAtEnd() || CharRules.IsDelimiter(c) || !CharRules.IsHexDigit(c))
            {
                escaped = buffer.ToString();

                return false;
            }

            ptr.ReadByte();

            buffer.Append(c);
        }

        // Two digits always give exactly one byte, which becomes a single char; "41" gives 'A'.
        char num = (char)ContentTokenizer.HexToBytes(buffer.ToString())[0];

        escaped = num.ToString();

        return true;
    }
}
