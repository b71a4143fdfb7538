/*
 * Pairs an algorithm node with signature bytes, and GetMetadata encodes them as a two-element
 * collection. FromObject returns an existing instance unchanged or builds one from an
 * EncodableSequence, throwing ArgumentException for any other type. The base class uses
 * GetMetadata for encoding, equality and hashing.
 */
using System;

internal sealed class AlgorithmSignature : DerEncodableBase
{
    private byte[] signature;
    private ValueNode algorithm;
    internal AlgorithmSignature(ValueNode algorithm, byte[] signature)
    {
        this.signature = signature;
        this.algorithm = algorithm;
    }
    /// <summary>
    /// The sequence must hold exactly two elements: the algorithm first, then an octet string whose
    /// bytes become the signature.
    /// </summary>
    private AlgorithmSignature(EncodableSequence sequence)
    {
        if(sequence.GetCount() != 2)
        {
            throw new ArgumentException(StringResolver.Decode(-75586472));
        }
        algorithm = ValueNode.Wrap(sequence[0]);
        signature = OctetStringValue.GetInstance(sequence[1]).GetOctets();
    }
    internal static AlgorithmSignature FromObject(object value)
    {
        if(value is AlgorithmSignature)
        {
            return(AlgorithmSignature)value;
        }
        if(value is EncodableSequence)
        {
            return new AlgorithmSignature((EncodableSequence)value);
        }
        throw new ArgumentException(StringResolver.Decode(-75586439));
    }
    /// <summary>
    /// Builds a new collection from the stored fields on every call, so changes to the signature
    /// array show up in later encodings.
    /// </summary>
    public override EncodedValue GetMetadata()
    {
        DerEncodableBase[] elements = new DerEncodableBase[2];
        elements[0] = algorithm;
        elements[1] = new PayloadWriter(signature);
        ElementCollection2 collection = new ElementCollection2(elements);
        return collection;
    }
}
