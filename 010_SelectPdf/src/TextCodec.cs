/// <summary>
/// Encodes ASCII text as Base64 with a random key byte drawn from Next(256). The first output byte
/// is the key XOR 202, and each data byte is XORed with the key and 202. For example, key 0x10
/// gives first byte 0xDA, and 'A' (0x41) becomes 0x9B. DecodeText recovers the key from the first
/// byte and reverses the XOR. Characters outside ASCII do not survive the round trip.
/// </summary>
internal sealed class TextCodec
{
    private const int SYNCH_EN = 202;

    public static string EncodeText(string text)
    {
        byte[] data = ToAsciiBytes(text);

        // The first byte holds the masked random key.
        byte[] result = new byte[data.Length + 1];
        byte key = (byte)ahv.lsb().Next(256);
        result[0] = (byte)(key ^ SYNCH_EN);
        for (int index = 0; index < data.Length; index++)
        {
            result[index + 1] = (byte)(data[index] ^ key ^ SYNCH_EN);
        }
        return System.Convert.ToBase64String(result);
    }

    public static string DecodeText(string text)
    {
        byte[] encoded = System.Convert.FromBase64String(text);
        byte[] data = new byte[encoded.Length - 1];
        byte key = (byte)(encoded[0] ^ SYNCH_EN);

        for (int index = 1; index < encoded.Length; index++)
        {
            data[index - 1] = (byte)(encoded[index] ^ SYNCH_EN ^ key);
        }

        return FromAsciiBytes(data);
    }

    private static byte[] ToAsciiBytes(string text)
    {
        System.Text.ASCIIEncoding encoding = new System.Text.ASCIIEncoding();
        return encoding.GetBytes(text);
    }

    private static string FromAsciiBytes(byte[] data)
    {
        System.Text.ASCIIEncoding encoding = new System.Text.ASCIIEncoding();
        return encoding.GetString(data);
    }
}
