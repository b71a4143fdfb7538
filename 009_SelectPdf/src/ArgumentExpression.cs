/*
 * Wraps a DER sequence of one or two elements. The first element is parsed into a value sequence
 * and the optional second into an extension sequence. Create normalizes its input, GetMetadata
 * re-encodes the parts in the same order, and ToValues turns each value element into
 * CallArguments.
 */
using System;

/// <summary>
/// Encodable expression holding one or two sequences.
/// </summary>
internal sealed class ArgumentExpression : DerEncodableBase
{
    private EncodableSequence _values;
    private EncodableSequence _extensions;

    internal ArgumentExpression(EncodableSequence sequence)
    {
        // Only counts of 1 and 2 are accepted; for example, a three-element sequence throws with 3
        // appended to the message.
        if (sequence.GetCount() < 1 || sequence.GetCount() > 2)
        {
            throw new ArgumentException(StringResolver.Decode(-75927040) + sequence.GetCount().ToString());
        }

        _values = EncodableSequence.ParseObject(sequence[0]);
        if (sequence.GetCount() > 1)
        {
            _extensions = EncodableSequence.ParseObject(sequence[1]);
        }
    }

    internal static ArgumentExpression Create(object value)
    {
        // Null passes through as null, and an existing instance is returned without being wrapped
        // again.
        if (value == null || value is ArgumentExpression)
        {
            return (ArgumentExpression)value;
        }
        if (value is EncodableSequence)
        {
            return new ArgumentExpression((EncodableSequence)value);
        }
        // Any other type throws, and the message names the runtime type.
        throw new ArgumentException(StringResolver.Decode(-75926954) + value.GetType().Name + StringResolver.Decode(-75678977));
    }

    public override EncodedValue GetMetadata()
    {
        ElementList4 list = new ElementList4(new DerEncodableBase[] { _values });
        // Extensions are appended only when present, so a one-element input re-encodes as a
        // one-element collection.
        if (_extensions != null)
        {
            list.AddRange(new DerEncodableBase[] { _extensions });
        }
        return new ElementCollection2(list);
    }

    internal CallArguments[] ToValues()
    {
        CallArguments[] result = new CallArguments[_values.GetCount()];
        // An empty value sequence yields an empty array.
        for (int i = 0; i != _values.GetCount(); i++)
        {
            result[i] = CallArguments.From(_values[i]);
        }
        return result;
    }
}
