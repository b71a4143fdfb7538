/// <summary>
/// Pairs a FourCharTag header with a byte array; both are set once in the constructor and returned
/// as the same references.
/// </summary>
internal sealed class PayloadHolder
{
    private FourCharTag header;
    private byte[] data;

    internal PayloadHolder(FourCharTag textStamp1, byte[] textStamp2)
    {
        this.header = textStamp1;
        this.data = textStamp2;
    }

    internal FourCharTag GetHeader()
    {
        return this.header;
    }

    internal byte[] GetData()
    {
        return this.data;
    }
}
