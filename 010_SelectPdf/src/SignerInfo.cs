/*
 * Models one signer entry of a signed-data structure: a signer identifier, a digest algorithm, and
 * optional signed and unsigned attribute sets tagged 0 and 1. FromObject either passes an existing
 * instance through or parses a sequence. In that sequence the first two elements are the mandatory
 * fields and the remaining elements are tagged. ekp writes the same layout back out as a DER
 * sequence.
 */
using System;

/// <summary>
/// Signer information of a signed data structure.
/// </summary>
internal sealed class SignerInfo : Asn1Object
{
    #region Fields

    private readonly CipherStream m_signerIdentifier;
    private readonly DigestAlgorithmIdentifier m_digestAlgorithm;
    private ObjectIdentifier m_signedAttributes;
    private UnsignedAttributeSet m_unsignedAttributes;

    #endregion

    #region Constructors

    /// <summary>
    /// No argument is checked here, so any field, including the attribute sets, may be null.
    /// </summary>
    public SignerInfo(CipherStream signerIdentifier, DigestAlgorithmIdentifier digestAlgorithm, ObjectIdentifier signedAttributes, UnsignedAttributeSet unsignedAttributes)
    {
        m_signerIdentifier = signerIdentifier;
        m_digestAlgorithm = digestAlgorithm;
        m_signedAttributes = signedAttributes;
        m_unsignedAttributes = unsignedAttributes;
    }

    private SignerInfo(ItemCollection sequence)
    {
        m_signerIdentifier = CipherStream.abgq(sequence[0]);
        m_digestAlgorithm = DigestAlgorithmIdentifier.spo(sequence[1]);
        // Every element after the two mandatory ones must be tagged: tag 0 fills the signed
        // attributes, tag 1 the unsigned ones, and any other tag aborts parsing. A repeated tag
        // overwrites the earlier value.
        for (int i = 2; i < sequence.kuo(); i++)
        {
            Asn1Helper tagged = Asn1Helper.xvo(sequence[i]);
            switch (tagged.emq())
            {
                case 0:
                    m_signedAttributes = ObjectIdentifier.llm(tagged, false);
                    break;
                case 1:
                    m_unsignedAttributes = UnsignedAttributeSet.adfe(tagged, false);
                    break;
                default:
                    throw new ArgumentException(StringTable.qdu(-1703263599));
            }
        }
    }

    #endregion

    #region Methods

    public static SignerInfo FromObject(object obj)
    {
        if (obj is SignerInfo)
            return (SignerInfo)obj;
        // Null input yields null rather than an exception; any other object goes through
        // ItemCollection.kum before parsing.
        if (obj != null)
            return new SignerInfo(ItemCollection.kum(obj));
        return null;
    }

    public CipherStream GetSignerIdentifier()
    {
        return m_signerIdentifier;
    }

    public DigestAlgorithmIdentifier GetDigestAlgorithm()
    {
        return m_digestAlgorithm;
    }

    public ObjectIdentifier GetSignedAttributes()
    {
        return m_signedAttributes;
    }

    public UnsignedAttributeSet GetUnsignedAttributes()
    {
        return m_unsignedAttributes;
    }

    public override Asn1Object2 ekp()
    {
        Asn1Object[] items = new Asn1Object[2];
        items[0] = m_signerIdentifier;
        items[1] = m_digestAlgorithm;
        ItemList3 list = new ItemList3(items);
        // The attribute sets are added under tags 0 and 1, the same tags the parser accepts.
        list.evp(false, 0, m_signedAttributes);
        list.evp(false, 1, m_unsignedAttributes);
        return new DerSequence(list);
    }

    #endregion
}
