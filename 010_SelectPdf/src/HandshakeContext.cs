/// <summary>
/// Unpacks an encoded descriptor once, in the constructor, into a header, an algorithm profile, a
/// key-derived channel, two optional attribute sets and a payload byte array, then hands these
/// parts out through getters.
/// </summary>
internal sealed class HandshakeContext
{
    internal avz Channel;
    internal byc Descriptor;
    private AlgorithmIdentifier2 profile;
    private IAttributeValue primaryKey;
    private IAttributeValue secondaryKey;
    private byte[] payload;

    public HandshakeContext(byc descriptor)
    {
        Descriptor = descriptor;
        cpt structure = cpt.xgf(descriptor.tvd());
        IAttributeValue header = structure.xgh();
        profile = structure.xgi();
        // The channel is built from the profile together with a stream over the structure's key
        // bytes, so the profile must be read before this step and the next.
        IContentStream stream = new KeyEncoding(ByteSupplier.shg(structure.xgk().tvd()).shh());
        IContentProvider provider = new KeyFormatter.app(profile, stream);
        Channel = KeyFormatter.ngp(header, provider);
        primaryKey = structure.xgl();
        payload = structure.xgm().shh();
        secondaryKey = structure.xgn();
    }

    public byte[] CopyPayload()
    {
        byte[] copy = ArrayUtil.umo(payload);
        return copy;
    }

    public AlgorithmIdentifier2 GetProfile()
    {
        return profile;
    }

    public string GetProfileName()
    {
        string name = profile.xkg().sgc();
        return name;
    }

    public avz GetChannel()
    {
        return Channel;
    }

    public byc GetDescriptor()
    {
        return Descriptor;
    }

    public AttributeTable GetPrimaryKey()
    {
        // A missing optional key yields null rather than an empty table; the secondary key follows
        // the same rule.
        if (primaryKey != null)
        {
            return new AttributeTable(primaryKey);
        }
        return null;
    }

    public AttributeTable GetSecondaryKey()
    {
        if (secondaryKey != null)
        {
            return new AttributeTable(secondaryKey);
        }
        return null;
    }

    public byte[] GetDescriptorBytes()
    {
        byte[] bytes = Descriptor.ouh();
        return bytes;
    }
}
