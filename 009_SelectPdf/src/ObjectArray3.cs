/*
 * Holds four encodable parts in a fixed order: a ValueNode, two OctetStringValues and a
 * BinaryValue. They are given directly or taken from a four-element EncodableSequence, and
 * GetMetadata returns them in the same order as an ElementCollection2.
 */
using System;
using System.Web.UI;

internal sealed class ObjectArray3 : DerEncodableBase
{
    private ValueNode identifier;

    private OctetStringValue firstOctets;

    private OctetStringValue secondOctets;

    private BinaryValue content;

    internal ObjectArray3(ValueNode identifier, OctetStringValue firstOctets, OctetStringValue secondOctets, BinaryValue content)
    {
        this.identifier = identifier;
        this.firstOctets = firstOctets;
        this.secondOctets = secondOctets;
        this.content = content;
    }

    private ObjectArray3(EncodableSequence sequence)
    {
        // A sequence with any count other than exactly 4 is rejected. Positions 0 to 3 fill the
        // fields in the same order GetMetadata writes them back.
        if (sequence.GetCount() != 4)
        {
            throw new ArgumentException(StringResolver.Decode(-75586472));
        }
        identifier = ValueNode.Wrap(sequence[0]);
        firstOctets = OctetStringValue.GetInstance(sequence[1]);
        secondOctets = OctetStringValue.GetInstance(sequence[2]);
        content = BinaryValue.FromObject(sequence[3]);
    }

    internal BinaryValue GetFourthItem()
    {
        return content;
    }

    internal ObjectArray3 FromObject(object value)
    {
        // Null and existing ObjectArray3 instances are returned unchanged, a sequence is parsed,
        // and anything else throws ArgumentException.
        if (value != null && !(value is ObjectArray3))
        {
            if (value is EncodableSequence)
            {
                return new ObjectArray3((EncodableSequence)value);
            }

            throw new ArgumentException(StringResolver.Decode(-75586074));
        }

        return (ObjectArray3)value;
    }

    public override EncodedValue GetMetadata()
    {
        DerEncodableBase[] elements = new DerEncodableBase[4];
        elements[0] = identifier;
        elements[1] = firstOctets;
        elements[2] = secondOctets;
        elements[3] = content;
        return new ElementCollection2(elements);
    }
}
