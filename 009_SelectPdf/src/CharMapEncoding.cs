/*
 * Encodes text by mapping each character through the static table charMap and decodes by turning
 * each byte back into a character one for one; only the string-based GetBytes and the ranged
 * GetString are implemented.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Text;
using System.Diagnostics;

internal sealed class CharMapEncoding : Encoding
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private static int[] charMap;

    public override byte[] GetBytes(string s)
    {
        List<byte> list = new List<byte>();
        string text = s;
        foreach (char num in text)
        {
            // Characters whose code is not below the table length are dropped without error, so
            // output can be shorter than input; with a 256-entry table, U+20AC is skipped while
            // 'A' (65) becomes the low byte of charMap[65].
            if (num < charMap.Length)
            {
                list.Add((byte)charMap[num]);
            }
        }
        return list.ToArray();
    }

    public override string GetString(byte[] bytes, int index, int count)
    {
        StringBuilder stringBuilder = new StringBuilder();
        // Each byte becomes the char with the same code, with no reverse lookup, so decoding
        // undoes GetBytes only where charMap[c] equals c.
        for (int i = index; i < index + count; i++)
        {
            stringBuilder.Append((char)bytes[i]);
        }
        return stringBuilder.ToString();
    }

    /// <summary>
    /// This and the other count and array-based overloads throw NotSupportedException, so callers
    /// must use GetBytes(string) and GetString(byte[], int, int).
    /// </summary>
    public override int GetByteCount(char[] chars, int index, int count)
    {
        throw new NotSupportedException();
    }

    public override int GetBytes(char[] chars, int charIndex, int charCount, byte[] bytes, int byteIndex)
    {
        throw new NotSupportedException();
    }

    public override int GetCharCount(byte[] bytes, int index, int count)
    {
        throw new NotSupportedException();
    }

    public override int GetChars(byte[] bytes, int byteIndex, int byteCount, char[] chars, int charIndex)
    {
        throw new NotSupportedException();
    }

    public override int GetMaxByteCount(int charCount)
    {
        throw new NotSupportedException();
    }

    public override int GetMaxCharCount(int byteCount)
    {
        throw new NotSupportedException();
    }
}
