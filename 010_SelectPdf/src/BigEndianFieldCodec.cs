/// <summary>
/// Converts between a long and four big-endian bytes. ToBigEndianBytes keeps only the low 32 bits,
/// and ReadBigEndianValue rebuilds them unsigned from Body, so -1 is written as FF FF FF FF and
/// read back as 4294967295.
/// </summary>
internal sealed class BigEndianFieldCodec : Packet
{
    protected static byte[] ToBigEndianBytes(long value)
    {
        byte[] bytes = new byte[4];
        bytes[0] = (byte)(value >> 24);
        bytes[1] = (byte)(value >> 16);
        bytes[2] = (byte)(value >> 8);
        bytes[3] = (byte)value;
        return bytes;
    }

    public long ReadBigEndianValue()
    {
        return (long)(this.Body[0] & 255) << 24 | (long)(this.Body[1] & 255) << 16 | (long)(this.Body[2] & 255) << 8 | this.Body[3] & 255L;
    }
}
