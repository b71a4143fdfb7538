/*
 * Holds an object identifier paired with an octet string. The pair is built from a two-element
 * encodable sequence and re-encoded as a two-element collection in the same order.
 */
using System;

internal sealed class SequencePair : DerEncodableBase
{
    ObjectIdentifier first;
    OctetStringValue second;

    private SequencePair(EncodableSequence seq)
    {
        // Any other element count throws ArgumentException before either field is set.
        if (seq.GetCount() != 2)
            throw new ArgumentException(StringResolver.Decode(-75586472));

        first = ObjectIdentifier.FromObject(seq[0]);
        second = OctetStringValue.GetInstance(seq[1]);
    }

    /// <summary>
    /// Parses the sequence from the key with the given explicit flag, then converts it through
    /// FromObject.
    /// </summary>
    public static SequencePair FromTemplate(ResourceKey key, bool isExplicit)
    {
        return FromObject(EncodableSequence.ParseEncodable(key, isExplicit));
    }

    public static SequencePair FromObject(object obj)
    {
        // Null passes through as null, and an existing instance is returned unchanged.
        if (obj == null || obj is SequencePair)
            return (SequencePair)obj;

        if (obj is EncodableSequence)
            return new SequencePair((EncodableSequence)obj);

        throw new ArgumentException(StringResolver.Decode(-75586074));
    }

    public ObjectIdentifier GetFirst()
    {
        return first;
    }

    public OctetStringValue GetSecond()
    {
        return second;
    }

    public override EncodedValue GetMetadata()
    {
        DerEncodableBase[] objs = new DerEncodableBase[2];
        objs[0] = first;
        objs[1] = second;
        return new ElementCollection2(objs);
    }
}
