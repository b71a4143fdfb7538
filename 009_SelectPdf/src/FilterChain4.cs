/*
 * Holds a structure read from a two- or three-item encoded sequence (an element array, a binary
 * value and an optional bit string) and writes it back in the same order.
 */
using System;

internal sealed class FilterChain4 : DerEncodableBase
{
    private ElementArray elementArray;
    private BinaryValue binaryValue;
    private BitString bitString;

    private FilterChain4(EncodableSequence sequence)
    {
        // Any other count is rejected with the count appended to the message; a two-item sequence
        // leaves bitString null.
        if (sequence.GetCount() != 2 && sequence.GetCount() != 3) throw new System.ArgumentException(StringResolver.Decode(-75926857) + sequence.GetCount());
        elementArray = ElementArray.Create(sequence[0]);
        binaryValue = BinaryValue.FromObject(sequence[1]);
        if (sequence.GetCount() == 3)
            bitString = BitString.FromObject(sequence[2]);
    }

    internal static FilterChain4 FromObject(object value)
    {
        if (value == null || value is FilterChain4) return (FilterChain4)value;
        if (value is EncodableSequence) return new FilterChain4((EncodableSequence)value);
        throw new System.ArgumentException(StringResolver.Decode(-75926954) + value.GetType().Name, StringResolver.Decode(-75926923));
    }

    /// <summary>
    /// Adds bitString only when present, so a decoded structure encodes back with its original item
    /// count.
    /// </summary>
    public override EncodedValue GetMetadata()
    {
        ElementList4 list = new ElementList4(new DerEncodableBase[] { elementArray, binaryValue });
        if (bitString != null) list.AddRange(new DerEncodableBase[] { bitString });
        return new ElementCollection2(list);
    }
}
