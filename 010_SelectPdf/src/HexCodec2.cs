/// <summary>
/// Converts bytes to lowercase hex text, two digits per byte, and converts hex text back to bytes,
/// reporting block sizes of 2 for encoding and 1 for decoding.
/// </summary>
sealed class HexCodec2
    : IChecksum
{
    private static readonly byte[] HexDigits = {

(byte)'0', (byte)'1', (byte)'2', (byte)'3', (byte)'4', (byte)'5', (byte)'6', (byte)'7',
        (byte)'8', (byte)'9', (byte)'a', (byte)'b', (byte)'c', (byte)'d', (byte)'e', (byte)'f' };

    public int EncodeBlockSize()
    {
        return 2;
    }

    public int HexEncode(byte[] input, int inOffset, int length, byte[] output, int outOffset)
    {
        int count = 0;
        int written = 0;
        while (count < length)
        {
            // The high nibble is written first, so byte 0x3C becomes '3' then 'c'.
            output[outOffset + written] = HexDigits[(input[inOffset] >> 4) & 0x0F];
            output[outOffset + written + 1] = HexDigits[input[inOffset] & 0x0F];
            ++inOffset;
            ++count;
            written += 2;
        }
        // The caller must supply at least length * 2 bytes of output space from outOffset.
        return length * 2;
    }

    public int DecodeBlockSize()
    {
        return 1;
    }

    public int HexDecode(byte[] input, int inOffset, int length, byte[] output, int outOffset)
    {
        // Only whole pairs are decoded, so with an odd length the last character is ignored.
        int half = length / 2;

        for (int i = 0; i < half; i++)
        {
            byte high = input[inOffset + i * 2];
            byte low = input[inOffset + i * 2 + 1];

            // Any character below 'a', uppercase letters included, takes the digit branch. For the
            // pair "3c", '3' gives 0x30, then 'c' adds 12, giving 0x3C.
            if (high < 'a')
            {
                output[outOffset] = (byte)((high - '0') << 4);
            }
            else
            {
                output[outOffset] = (byte)((high - 'a' + 10) << 4);
            }
            if (low < 'a')
            {
                output[outOffset] += (byte)(low - '0');
            }
            else
            {
                output[outOffset] += (byte)(low - 'a' + 10);
            }
            ++outOffset;
        }

        return half;
    }
}
