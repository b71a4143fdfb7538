/*
 * Wraps an EncodableSequence so that its elements can be turned into ContentSet values. Wrap
 * accepts null or an existing WrappedSequence and returns either one unchanged, wraps a bare
 * sequence, and throws ArgumentException for anything else. GetMetadata returns the wrapped
 * sequence itself.
 */
using System;

internal sealed class WrappedSequence : DerEncodableBase
{
    private readonly EncodableSequence transaction;

    private WrappedSequence(EncodableSequence transaction)
    {
        this.transaction = transaction;
    }

    internal static WrappedSequence Wrap(object value)
    {
        if (value == null || value is WrappedSequence)
        {
            // A null input returns null instead of throwing.
            return (WrappedSequence)value;
        }
        if (value is EncodableSequence)
        {
            return new WrappedSequence((EncodableSequence)value);
        }
        throw new ArgumentException(StringResolver.Decode(-75586074));
    }

    internal ContentSet[] ConvertItems()
    {
        ContentSet[] array = new ContentSet[transaction.GetCount()];
        // One ContentSet instance converts every element, so each array slot holds the result of
        // Tree for the element at the same index.
        ContentSet cfb = new ContentSet();
        for (int i = 0; i != transaction.GetCount(); i++)
        {
            array[i] = cfb.Tree((object)transaction[i]);
        }
        return array;
    }


    public override EncodedValue GetMetadata()
    {
        return transaction;
    }

}
