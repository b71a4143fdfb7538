/// <summary>
/// Holds a handle, a number and a byte array, all set once in the constructor. The getters return
/// the same references, so callers can still change the array's contents.
/// </summary>
internal sealed class KeyBundle
{
    protected readonly KeyHandle handle;
    protected readonly BigNumber descriptor;
    protected readonly byte[] payload;
    public KeyBundle(KeyHandle handle, BigNumber descriptor, byte[] payload)
    {
        this.handle = handle;
        this.descriptor = descriptor;
        this.payload = payload;
    }
    public KeyHandle Handle()
    {
        return handle;
    }
    public byte[] Payload()
    {
        return payload;
    }
    public BigNumber Descriptor()
    {
        return descriptor;
    }
}
