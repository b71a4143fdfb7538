/// <summary>
/// Wraps cipher parameters together with extra bytes
/// </summary>
internal sealed class KeyWrapper2 : CipherParameter
{
    private CipherParameter inner;
    private byte[] bytes;

    public KeyWrapper2(CipherParameter inner, byte[] bytes)
    {
        // Both references are stored as given, with no null check and no copy of the byte array.
        this.inner = inner;
        this.bytes = bytes;
    }

    public byte[] GetBytes()
    {
        return bytes;
    }

    public CipherParameter GetInner()
    {
        return inner;
    }
}
