/*
 * Reversibly scrambles ASCII text. Encode picks a random key byte, stores it XORed with a fixed
 * constant as the first byte, XORs every text byte with the key and the constant, and returns
 * Base64. Decode reads the key back from the first byte and reverses the XOR.
 */
using System;
using System.Text;

internal sealed class TextCodec
{
    public static string Encode(string text)
    {
        byte[] data = ToBytes(text);
        byte[] result = new byte[data.Length + 1];
        byte key = (byte)RandomSource2.CreateSeededRandom().Next(256);
        result[0] = (byte)(key ^ 202);
        for (int index = 0; index < data.Length; index++)
        {
            result[index + 1] = (byte)(data[index] ^ key ^ 202);
        }
        return Convert.ToBase64String(result);
    }

    public static string Decode(string encoded)
    {
        byte[] data = Convert.FromBase64String(encoded);
        byte[] result = new byte[data.Length - 1];
        byte key = (byte)(data[0] ^ 202);
        for (int index = 1; index < data.Length; index++)
        {
            result[index - 1] = (byte)(data[index] ^ 202 ^ key);
        }
        return ToText(result);
    }

    private static byte[] ToBytes(string text)
    {
        // ASCIIEncoding replaces non-ASCII characters with '?', so such text does not come back
        // unchanged.
        ASCIIEncoding encoding = new ASCIIEncoding();
        byte[] bytes = encoding.GetBytes(text);
        return bytes;
    }

    private static string ToText(byte[] bytes)
    {
        ASCIIEncoding encoding = new ASCIIEncoding();
        string text = encoding.GetString(bytes);
        return text;
    }
}
