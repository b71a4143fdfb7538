/// <summary>
/// Wraps a BitStringHolder built from either a ByteSource or a BigNumber. GetContext returns the
/// holder's bits, and WriteTo hands the holder to the writer's hdz. ToBytes returns the base
/// encoding but turns any exception into null. Name comes from the string table.
/// </summary>
internal sealed class SessionProvider : Component, INamed
{
    internal BitStringHolder hostCore;

    public SessionProvider(ByteSource source)
    {
        hostCore = new BitStringHolder(source);
    }

    public SessionProvider(BigNumber value)
    {
        hostCore = new BitStringHolder(value);
    }

    public string Name
    {
        get { return StringTable.qdu(-1703237835); }
    }

    public BigNumber GetContext()
    {
        return hostCore.GetBits();
    }

    /** <summary>Returns the encoded bytes, or null when encoding fails.</summary>
    */
    public override byte[] ToBytes()
    {
        try
        {
            return base.ToBytes();
        }
        catch (System.Exception)
        {
            return null;
        }
    }

    public override void WriteTo(ByteWriter2 writer)
    {
        writer.hdz(hostCore);
    }
}
