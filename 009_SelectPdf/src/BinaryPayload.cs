/// <summary>
/// Empty payload: its content is always zero bytes, encoded through Encode for GetBytes and written
/// with the number 5 by WriteTo; CreateEmpty returns a BinaryChunk of size 0.
/// </summary>
internal abstract class BinaryPayload : EncodedValue
{
    internal static BinaryPayload CreateEmpty()
    {
        return new BinaryChunk(0);
    }

    private byte[] GetContent()
    {
        return new byte[0];
    }

    internal byte[] GetBytes()
    {
        return Encode(GetContent());
    }

    public override string ToString()
    {
        return StringResolver.Decode(-75589499);
    }

    internal override void WriteTo(TlvWriter writer)
    {
        writer.WriteBytes(5, GetContent());
    }
}
