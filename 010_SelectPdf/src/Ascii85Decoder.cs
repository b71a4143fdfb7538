/*
 * Decodes ASCII85 text into bytes. Whitespace is skipped, '~' stops decoding, a 'z' at a group
 * boundary stands for four zero bytes, and every five characters from '!' to 'u' form one base-85
 * number, written as four big-endian bytes. A shorter trailing group yields one byte fewer than
 * its character count. The static DecodeBytes writes into a fresh MemoryStream, while the Encrypt
 * override decodes into the stream returned by CreateOutputStream.
 */
using System.IO;
using System.Linq;
internal sealed class Ascii85Decoder : ArchiveTransform
{
    public static byte[] DecodeBytes(byte[] data)
    {
        return Ascii85Decoder.DecodeBytes(data, new MemoryStream());
    }

    /// <summary>
    /// Ignores key and value; attributes only choose the output stream.
    /// </summary>
    public override byte[] Encrypt(byte[] data, AttributeKey key, Value value, AttributeSet attributes)
    {
        MemoryStream output = this.CreateOutputStream(attributes);
        data = Ascii85Decoder.DecodeBytes(data, output);
        return data;
    }

    private static byte[] DecodeBytes(byte[] data, MemoryStream output)
    {
        int[] chars;
        int state = 0;
        chars = new int[5];
        int ch;
        int value;
        int index;
        int i;
        for (index = 0; index < data.Length; index++)
        {
            ch = data[index] & 255;
            if (ch == 126)
            {
                break;
            }

            if (CharClassifier.IsWhitespace(ch))
            {
                continue;
            }

            // A 'z' in the middle of a group is not handled here and then fails the range check
            // below, since 122 is above 117.
            if (ch == 122 && state == 0)
            {
                Extensions.WriteByte(output, 0);
                Extensions.WriteByte(output, 0);
                Extensions.WriteByte(output, 0);
                Extensions.WriteByte(output, 0);
                continue;
            }

            if (ch < 33 || ch > 117)
            {
                throw new CryptoException4(StringTable.GetString(-1702930790));
            }

            chars[state] = ch - 33;
            state++;
            if (state != 5)
            {
                continue;
            }

            // Example: "s8W-!" gives digits 82, 23, 54, 12 and 0, which sum to 4294967295. That
            // overflows int to -1, but the shifts still write FF FF FF FF.
            state = 0;
            value = 0;
            for (i = 0; i < 5; i++)
            {
                value = value * 85 + chars[i];
            }

            Extensions.WriteByte(output, (int)(byte)(value >> 24));
            Extensions.WriteByte(output, (int)(byte)(value >> 16));
            Extensions.WriteByte(output, (int)(byte)(value >> 8));
            Extensions.WriteByte(output, (int)(byte)value);
        }

        int fourValue;
        int threeValue;
        // Leftover digits after the loop are completed with fixed additions, and only the top
        // bytes are kept. A single leftover digit writes nothing.
        if (state == 2)
        {
            int twoValue = chars[0] * 85 * 85 * 85 * 85 + chars[1] * 85 * 85 * 85 + 614125 + 7225 + 85;
            Extensions.WriteByte(output, (int)(byte)(twoValue >> 24));
        }
        else if (state == 3)
        {
            threeValue = chars[0] * 85 * 85 * 85 * 85 + chars[1] * 85 * 85 * 85 + chars[2] * 85 * 85 + 7225 + 85;
            Extensions.WriteByte(output, (int)(byte)(threeValue >> 24));
            Extensions.WriteByte(output, (int)(byte)(threeValue >> 16));
        }
        else if (state == 4)
        {
            fourValue = chars[0] * 85 * 85 * 85 * 85 + chars[1] * 85 * 85 * 85 + chars[2] * 85 * 85 + chars[3] * 85 + 85;
            Extensions.WriteByte(output, (int)(byte)(fourValue >> 24));
            Extensions.WriteByte(output, (int)(byte)(fourValue >> 16));
            Extensions.WriteByte(output, (int)(byte)(fourValue >> 8));
        }

        return output.ToArray();
    }
}
