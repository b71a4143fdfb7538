/// <summary>
/// Returns the input unchanged unless CharPredicates.IsAscii accepts its first byte; in that case
/// ByteStream strips the marked bytes. An empty array throws.
/// </summary>
internal sealed class StreamDecoder : TokenReader
{
    public static byte[] Decompress(byte[] input)
    {
        if (CharPredicates.IsAscii(input[0]))
        {
            ByteStream stream = new ByteStream();
            return stream.RemoveMarkedBytes(input);
        }

        return input;
    }
}
