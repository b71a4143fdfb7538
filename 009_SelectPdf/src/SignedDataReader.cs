/*
 * Reads a signed ResourceRecord: its encoded bytes, the certificates listed in its header, the
 * extra certificates in its options, and whether its signature verifies against a key. The header
 * is fetched once in the constructor and reused by both the certificate path and the verification
 * path.
 */
using System.Collections;
using System.Collections.Generic;

internal sealed class SignedDataReader : BindingProvider
{
    private ResourceRecord record;
    private TaggedSequence header;

    internal SignedDataReader(ResourceRecord record)
    {
        this.record = record;
        header = record.GetHeader();
    }

    internal byte[] GetRawData()
    {
        return record.GetEncoded();
    }

    internal PlatformProvider[] ReadCertificates()
    {
        EncodableSequence items = header.GetItems();
        PlatformProvider[] certificates = new PlatformProvider[items.GetCount()];
        // Produces one certificate per header item, each parsed with its own parser; an empty
        // header gives an empty array.
        for (int i = 0; i != certificates.Length; i++)
        {
            CertificateParser parser = new CertificateParser();
            certificates[i] = new PlatformProvider(parser.Parse(items[i]));
        }
        return certificates;
    }

    internal Record[] ReadChainCertificates()
    {
        IList list = new List<Record>();
        EncodableSequence options = record.GetOptions();
        // Absent options give an empty array; otherwise each item is re-encoded and parsed
        // separately.
        if (options != null)
        {
            foreach (DerEncodableBase item in options)
            {
                list.Add(new BinaryObjectReader().ReadFromBytes(item.GetEncoded()));
            }
        }
        Record[] result = new Record[list.Count];
        for (int i = 0; i < list.Count; i++)
        {
            result[i] = (Record)list[i];
        }
        return result;
    }

    protected override ExpressionTable GetSource()
    {
        return null;
    }

    internal bool VerifySignature(FlaggedKey key)
    {
        TypeRegistry registry = new TypeRegistry();
        string algorithm = registry.GetMappedNameFor(record.GetKind().GetAlgorithm());
        Cipher signer = registry.CreateHandler(algorithm);
        signer.Init(false, (ByteSource2)key);
        // The signature covers the header's encoding and is checked against the record's source
        // bytes, using the algorithm named by the record's kind.
        byte[] data = header.TryGetEncoded();
        signer.Update(data, 0, data.Length);
        return signer.Verify(record.GetSource().GetBytes());
    }
}
