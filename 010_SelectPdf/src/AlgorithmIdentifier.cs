/*
 * Holds an algorithm's object identifier and its optional parameters, read from a sequence or
 * given directly, and writes them back as a DER sequence in the same order.
 */
using System;
using System.Configuration.Provider;
using System.Text;

/// <summary>
/// The AlgorithmIdentifier object.
/// <pre>
/// AlgorithmIdentifier ::= SEQUENCE {
/// algorithm OBJECT IDENTIFIER,
/// parameters ANY DEFINED BY algorithm OPTIONAL }
/// </pre>
/// </summary>
internal sealed class AlgorithmIdentifier
    : Asn1Object
{
    private ObjectIdentifier2 algorithm;
    private Asn1Object parameters;

    public AlgorithmIdentifier(ItemCollection seq)
    {
        // Reads the first item and, when present, the second. The first must be an ObjectIdentifier2 or the cast
        // throws, and any further items are ignored.
        algorithm = (ObjectIdentifier2)seq[0];
        parameters = seq.Count() > 1 ? seq[1] : null;
    }

    public AlgorithmIdentifier(
        ObjectIdentifier2 algorithm,
        Asn1Object parameters)
    {
        this.algorithm = algorithm;
        this.parameters = parameters;
    }

    public static AlgorithmIdentifier FromObject(object obj)
    {
        // Null passes through as null, and an existing instance is returned as it is rather than
        // rebuilt.
        if (obj == null || obj is AlgorithmIdentifier)
        {
            return (AlgorithmIdentifier)obj;
        }
        else if (obj is ItemCollection)
        {
            return new AlgorithmIdentifier((ItemCollection)obj);
        }

        // Any other input type is rejected, with its type name in the message.
        throw new ArgumentException(StringTable.GetString(-1703263170) + ListFactory.GetTypeName(obj),
             StringTable.GetString(-1703262087));
    }

    public ObjectIdentifier2 GetAlgorithmId()
    {
        return algorithm;
    }

    public Asn1Object GetParameters()
    {
        return parameters;
    }

    public override Asn1Object2 ToPrimitive()
    {
        Asn1Object[] v = {algorithm, parameters};
        return new DerSequence(v);
    }
}
