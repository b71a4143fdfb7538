/// <summary>
/// Collects signing inputs through chained calls that each return the same builder: most calls go
/// straight to the generator, while the signer, attributes and certificates are kept here until
/// Finish. Both Finish overloads need a signer set first. They open a stream holder from the source
/// and pass the algorithm and any attributes to the generator through Prepare. They then take the
/// content from the generator, have ComputeSignature write the DER encoding of content and signer
/// to the holder and read the signature back. CreateResult wraps content, signer, signature and,
/// when certificates were added, the chain.
/// </summary>
internal sealed class SignatureBuilder
{
    private uo generator;
    private bk signer;
    /// <summary>
    /// Attributes and certificates keep the order in which they were added and are copied into
    /// arrays only when Finish runs.
    /// </summary>
    private System.Collections.IList attributes = ListFactory.gjr();
    private System.Collections.IList certificates = ListFactory.gjr();
    public SignatureBuilder(int kind, DigestAlgorithmIdentifier firstAlgorithm, DigestAlgorithmIdentifier secondAlgorithm)
    {
        generator = new uo(kind, firstAlgorithm, secondAlgorithm);
    }
    
    public SignatureBuilder Include(byte[] data)
    {
        generator.isk(data);
        return this;
    }
    
    public SignatureBuilder Include(byg value)
    {
        generator.isi(value);
        return this;
    }
    
    public SignatureBuilder AddAttribute(bxy attribute)
    {
        attributes.Add(attribute);
        return this;
    }
    
    public SignatureBuilder Include(chr value)
    {
        generator.isi(value);
        return this;
    }
    
    public SignatureBuilder IncludeHeader(byte[] data)
    {
        generator.isj(data);
        return this;
    }
    
    public SignatureBuilder IncludeTrailer(byte[] data)
    {
        generator.ism(data);
        return this;
    }
    
    public SignatureBuilder IncludeFooter(byte[] data)
    {
        generator.isi(data);
        return this;
    }
    
    public SignatureBuilder IncludeChecksum(byte[] data)
    {
        generator.isl(data);
        return this;
    }
    
    public SignatureBuilder UseSigner(bk value)
    {
        signer = value;
        return this;
    }
    
    public SignatureBuilder AddCertificate(ChainElement certificate)
    {
        certificates.Add(certificate);
        return this;
    }
    
    public fa Finish(IStateSource source)
    {
        // Checked before OpenSession, so a missing signer fails without opening anything on the
        // source.
        if (signer == null)
        {
            throw new System.InvalidOperationException(StringTable.qdu(-1703192056));
        }
        IStreamHolder holder = source.OpenSession();
        // Storage is read twice, once for this type test and once for the cast; anything other
        // than AlgorithmIdentifier2 raises ArgumentException here.
        if (!(source.Storage() is AlgorithmIdentifier2 ))
        {
            throw new System.ArgumentException(StringTable.qdu(-1703192031));
        }
        Prepare((AlgorithmIdentifier2 )source.Storage());
        cpv content = generator.isi();
        bj signature = new bj(ComputeSignature(holder, content, signer));
        return CreateResult(content, signature);
    }
    
    public fa Finish(IRawHolder source)
    {
        if (signer == null)
        {
            throw new System.InvalidOperationException(StringTable.qdu(-1703192056));
        }
        IStreamHolder holder = source.kvd();
        // Unlike the other overload there is no type test, so a kvc result of another type raises
        // InvalidCastException at this cast.
        Prepare((AlgorithmIdentifier2 )source.kvc());
        cpv content = generator.isi();
        bj signature = new bj(ComputeSignature(holder, content, signer));
        return CreateResult(content, signature);
    }
    
    private void Prepare(AlgorithmIdentifier2 algorithm)
    {
        // The algorithm reaches the generator before the attributes, and the attribute array is
        // passed only when at least one attribute was added.
        generator.isi(algorithm); if (attributes.Count > 0)
        { bxy[] items = new bxy[attributes.Count]; for (int i = 0; i < items.Length; i++) { items[i] = (bxy )attributes[i]; }  generator.isi(items); }
    }
    
    private fa CreateResult(cpv content, bj signature)
    {
        if (certificates.Count > 0)
        {
            cpy[] chain = new cpy[certificates.Count];
            for (int i = 0; i < chain.Length; i++)
            {
                // Each certificate's encoded bytes are parsed back into an ASN.1 object and
                // converted through cpy.xhx, keeping the order in which they were added.
                byte[] encoded = ((ChainElement )certificates[i]).yea();
                chain[i] = cpy.xhx(Asn1Object2.ixv(encoded));
            }
            return new fa(new ane(content, signer, signature, chain));
        }
        // With no certificates the shorter constructor is used rather than an empty chain array.
        return new fa(new ane(content, signer, signature));
    }
    
    private byte[] ComputeSignature(IStreamHolder holder, cpv content, bk signerInfo)
    {
        ItemList3 items = new ItemList3();
        // Content goes in before the signer, and this order fixes the bytes written to the
        // holder's stream; swapping the two changes the signed encoding.
        items.evp((Asn1Object )content);
        items.evp((Asn1Object )signerInfo);
        byte[] encoded = new DerSequence(items).ouh();
        holder.gzp().Write(encoded, 0 , encoded.Length);
        // The holder may return one of three result types, and each is turned into a byte array;
        // any other type raises InvalidOperationException.
        object result = holder.gzq();
        if (result is bql)
        {
            return ((bql )result).gym();
        }
        if (result is IBitStream)
        {
            return ((IBitStream )result).gym();
        }
        if (result is byte[])
        {
            return (byte[] )result;
        }
        throw new System.InvalidOperationException(StringTable.qdu(-1703192105));
    }
}
