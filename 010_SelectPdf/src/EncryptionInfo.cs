/*
 * Holds a salt with an optional iteration count and an optional algorithm identifier. It is built
 * from values or parsed from a sequence of one to three items, and written back as a DER sequence
 * of the fields present, in that order.
 */
using System;
using System.Configuration.Provider;
using System.Linq;
using System.Text;

/// <summary>
/// <pre>
/// SEQUENCE {
///     salt OCTET STRING,
///     iterationCount INTEGER OPTIONAL,
///     prf AlgorithmIdentifier OPTIONAL
/// }
/// </pre>
/// </summary>
internal sealed class EncryptionInfo
    : Asn1Object
{
    private ByteSupplier salt;
    private AsnInteger iterationCount;
    private AlgorithmIdentifier prf;

    public EncryptionInfo(ByteSupplier salt, AsnInteger iterationCount, AlgorithmIdentifier prf)
    {
        this.salt = salt;
        this.iterationCount = iterationCount;
        this.prf = prf;
    }

    public EncryptionInfo(byte[] salt, AsnInteger iterationCount, AlgorithmIdentifier prf)
    {
        // Raw salt bytes are wrapped in a ByteArrayWrapper, so both constructors keep salt as a
        // ByteSupplier.
        this.salt = new ByteArrayWrapper(salt);
        this.iterationCount = iterationCount;
        this.prf = prf;
    }

    public EncryptionInfo(ItemCollection seq)
    {
        salt = ByteSupplier.GetInstance(seq[0]);

        // The item count decides which optional fields exist. With two items, the type tells them
        // apart: an AsnInteger is the iteration count and anything else is parsed as the algorithm
        // identifier, so (salt, INTEGER 2048) sets only the count. With three items, the second
        // must be an AsnInteger or the cast throws.
        switch (seq.Count())
        {
            case 1:
                break;
            case 2:
                if (seq[1] is AsnInteger)
                {
                    iterationCount = (AsnInteger)seq[1];
                }
                else
                {
                    prf = AlgorithmIdentifier.FromObject(seq[1]);
                }
                break;
            case 3:
                iterationCount = (AsnInteger)seq[1];
                prf = AlgorithmIdentifier.FromObject(seq[2]);
                break;
            default:
                // A sequence with more than three items is rejected here.
                throw new ArgumentException(StringTable.GetString(-1703260257));
        }   
    }

    public static EncryptionInfo FromTagged(
        Asn1Helper obj,
        bool explicitly)
    {
        return FromObject(ItemCollection.GetInstance(obj, explicitly));
    }

    public static EncryptionInfo FromObject(
        object obj)
    {
        if (obj == null || obj is EncryptionInfo)
        {
            return (EncryptionInfo)obj;
        }
        else if (obj is ItemCollection)
        {
            return new EncryptionInfo((ItemCollection)obj);
        }

        // Any type other than null, an instance or an ItemCollection is rejected, with the type
        // name in the message.
        throw new ArgumentException(StringTable.GetString(-1703260238) + ListFactory.GetTypeName(obj));
    }

    public ByteSupplier GetPrimary()
    {
        return salt;
    }

    public AsnInteger GetSecondary()
    {
        return iterationCount;
    }

    public AlgorithmIdentifier GetAlgorithm()
    {
        return prf;
    }

    public override Asn1Object2 ToPrimitive()
    {
        ItemList3 v = new ItemList3(salt);

        v.AddOptional(iterationCount, prf);

        return new DerSequence(v);
    }
}
