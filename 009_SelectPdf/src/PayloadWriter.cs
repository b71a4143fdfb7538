/// <summary>
/// Writes its stored octets through the TLV writer under tag 4.
/// </summary>
internal class PayloadWriter : OctetStringValue
{
    internal PayloadWriter(byte[] a) : base(a)
    {
    }
    internal override void WriteTo(TlvWriter a)
    {
        a.WriteBytes(4, this.Octets);
    }
}
