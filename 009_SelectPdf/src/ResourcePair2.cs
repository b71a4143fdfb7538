/*
 * Holds an object identifier paired with an element set. It is read from a two-item encodable
 * sequence and encoded back as a two-item ElementCollection2 in the same order.
 */
using System;

internal sealed class ResourcePair2 : DerEncodableBase
{
    private ObjectIdentifier first;
    private ElementSet second;

    /// <summary>
    /// The items must come in this order and be of these types, or the casts throw.
    /// </summary>
    internal ResourcePair2(EncodableSequence sequence)
    {
        first = (ObjectIdentifier)(object)sequence[0];
        second = (ElementSet)(object)sequence[1];
    }

    internal ObjectIdentifier GetFirst()
    {
        return first;
    }

    internal ElementSet GetSecond()
    {
        return second;
    }

    /// <summary>
    /// Null and existing instances pass through unchanged and a sequence is wrapped. Any other type
    /// throws an ArgumentException naming that type.
    /// </summary>
    internal static ResourcePair2 FromObject(object value)
    {
        if (value == null || value is ResourcePair2)
        {
            return (ResourcePair2)value;
        }
        if (value is EncodableSequence)
        {
            return new ResourcePair2((EncodableSequence)value);
        }
        throw new ArgumentException(StringResolver.Decode(-75586860) + value.GetType().Name, StringResolver.Decode(-75926589));
    }

    public override EncodedValue GetMetadata()
    {
        DerEncodableBase[] items = new DerEncodableBase[2];
        items[0] = first;
        items[1] = second;
        return new ElementCollection2(items);
    }
}
