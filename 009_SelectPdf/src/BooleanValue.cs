/// <summary>
/// Boolean value encoded as one byte, 255 for true and 0 for false, for both Serialize and WriteTo.
/// </summary>
internal sealed class BooleanValue : EncodedValue
{
    private bool value;

    public BooleanValue(bool value)
        : base(DataKind.Boolean)
    {
        this.value = value;
    }

    public BooleanValue(byte[] bytes)
        : base(DataKind.Boolean)
    {
        // Only 255 reads as true; any other byte, including 1, gives false. An empty array throws
        // IndexOutOfRangeException.
        this.value = bytes[0] == 255;
    }

    private byte[] GetBytes()
    {
        byte[] bytes = new byte[1];
        bytes[0] = this.value ? (byte)255 : (byte)0;
        return bytes;
    }

    public byte[] Serialize()
    {
        return Encode(GetBytes());
    }

    internal override void WriteTo(TlvWriter stream)
    {
        // Writes the one-byte payload with tag 1 through the TLV writer, instead of the Encode
        // path that Serialize uses.
        stream.WriteBytes(1, GetBytes());
    }
}
