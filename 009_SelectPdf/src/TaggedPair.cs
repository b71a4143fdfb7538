/// <summary>
/// Pairs a DistinguishedName with a BinaryValue taken from the first two items of a sequence, and
/// encodes back as a two-element collection in the same order. GetInstance returns null for null,
/// returns the same object for an existing TaggedPair, and otherwise parses through
/// EncodableSequence.ParseObject.
/// </summary>
internal sealed class TaggedPair : DerEncodableBase
{
    private DistinguishedName tag;
    private BinaryValue value;

    internal TaggedPair(EncodableSequence items)
    {
        this.tag = DistinguishedName.FromObject(items[0]);
        // The cast is direct, so a second item that is not a BinaryValue throws
        // InvalidCastException.
        this.value = (BinaryValue)items[1];
    }

    internal static TaggedPair GetInstance(object obj)
    {
        if (obj == null)
        {
            return null;
        }

        TaggedPair temp = obj as TaggedPair;
        if (temp != null)
        {
            return temp;
        }

        return new TaggedPair(EncodableSequence.ParseObject(obj));
    }

    internal DistinguishedName GetTag()
    {
        return this.tag;
    }

    internal BinaryValue GetValue()
    {
        return this.value;
    }

    public override EncodedValue GetMetadata()
    {
        DerEncodableBase[] arr = new DerEncodableBase[2];
        arr[0] = this.tag;
        arr[1] = this.value;
        ElementCollection2 temp = new ElementCollection2(arr);
        return temp;
    }
}
