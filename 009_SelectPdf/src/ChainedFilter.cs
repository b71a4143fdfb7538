/// <summary>
/// DER structure that holds an object identifier and an optional inner value, which arrives inside
/// a shared ResourceKey of kind 0. FromObject is the entry point: it returns null or an existing
/// instance unchanged and parses an EncodableSequence. GetMetadata rebuilds a sequence with the
/// identifier first and, when present, the inner value wrapped in an AnnotationWriter with 0.
/// </summary>
internal sealed class ChainedFilter : DerEncodableBase
{
    private ObjectIdentifier operand = null;
    private DerEncodableBase inner = null;

    private ChainedFilter(EncodableSequence sequence)
    {
        // Only one or two elements are accepted. Other counts throw ArgumentException, and
        // elements of the wrong type throw InvalidCastException on the casts.
        if (sequence.GetCount() < 1 || sequence.GetCount() > 2)
            throw new System.ArgumentException(StringResolver.Decode(-75586472));

        operand = (ObjectIdentifier)sequence[0];
        if (sequence.GetCount() > 1)
        {
            ResourceKey key = (ResourceKey)sequence[1];
            // Only a shared key of kind 0 is accepted, and its source key becomes the inner value.
            if (!key.GetShared() || key.GetKind() != 0)
                throw new System.ArgumentException(StringResolver.Decode(-75931984));

            inner = key.GetSourceKey();
        }
    }
    internal static ChainedFilter FromObject(object value)
    {
        if (value == null || value is ChainedFilter)
            return (ChainedFilter)value;
        if (value is EncodableSequence)
            return new ChainedFilter((EncodableSequence)value);
        throw new System.ArgumentException(StringResolver.Decode(-75586439));
    }
    internal ObjectIdentifier GetOperand() { return operand; }
    internal DerEncodableBase GetInner() { return inner; }

    public override EncodedValue GetMetadata()
    {
        ElementList4 elements = new ElementList4(new DerEncodableBase[] { operand });
        // When there is no inner value the output is a one-element sequence, the same form as the
        // one-element input.
        if (inner != null)
            elements.AddRange(new DerEncodableBase[] { new AnnotationWriter(0, inner) });
        return new EmptySequence2(elements);
    }
}
