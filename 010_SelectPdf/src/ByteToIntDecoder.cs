/// <summary>
/// Packs each group of four bytes into one 32-bit word, least significant byte first, so bytes 01
/// 02 03 04 give 0x04030201; SetBuffers must run before ConvertWords, and bytes must hold at least
/// 4×count entries.
/// </summary>
sealed class ByteToIntDecoder
{
    private byte[] bytes;

    private int[] words;

    internal static void SetBuffers(ByteToIntDecoder decoder, byte[] bytes, int[] words)
    {
        decoder.bytes = bytes;
        decoder.words = words;
    }

    internal static void ConvertWords(ByteToIntDecoder decoder, int count)
    {
        for (int i = 0; i < count; i++)
        {
            decoder.words[i] = ((int)decoder.bytes[i * 4] & 255) | (((int)decoder.bytes[i * 4 + 1] & 255) << 8) | (((int)decoder.bytes[i * 4 + 2] & 255) << 16) | (((int)decoder.bytes[i * 4 + 3] & 255) << 24);
        }
    }
}
