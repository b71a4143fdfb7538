/*
 * Parses an encoded sequence into read-only fields and rebuilds an equivalent sequence from them.
 * The constructor reads five required items in a fixed order, then sorts any remaining items into
 * optional fields by their type or tag number. GetMetadata writes everything back in a fixed
 * order. Optional fields stay null when absent, except the boolean, which starts as False.
 */
using System;
using System.Collections;

internal sealed class ContentDescriptor : DerEncodableBase
{
    private readonly BinaryValue primaryReference;

    private readonly ObjectIdentifier secondaryReference;

    private readonly AlgorithmBlob thirdEntry;

    private readonly BinaryValue fourthValue;

    private readonly GeneralizedTime header;

    private readonly DimensionSpec annotation;

    private readonly PdfBoolean terminator;

    private readonly BinaryValue optionalReference;

    private readonly TaggedValue encodedBlock;

    private readonly ExpressionTable stream;

    internal ContentDescriptor(EncodableSequence sequence)
    {
        IEnumerator enumerator = sequence.GetEnumerator();
        enumerator.MoveNext();
        this.primaryReference = BinaryValue.FromObject(enumerator.Current);
        enumerator.MoveNext();
        this.secondaryReference = ObjectIdentifier.FromObject(enumerator.Current);
        enumerator.MoveNext();
        // The third item must itself be a two-element sequence; any other count throws
        // ArgumentException before the item is converted.
        if ((enumerator.Current as EncodableSequence).GetCount() != 2)
        {
            throw new ArgumentException("CannotConverted", "sequence");
        }
        this.thirdEntry = AlgorithmBlob.FromObject(enumerator.Current);
        enumerator.MoveNext();
        this.fourthValue = BinaryValue.FromObject(enumerator.Current);
        enumerator.MoveNext();
        this.header = GeneralizedTime.ParseFrom(enumerator.Current);
        // Starts as False so that a sequence without a boolean item still leaves this field set.
        this.terminator = PdfBoolean.False;
        while (enumerator.MoveNext())
        {
            EncodedValue o = (EncodedValue)enumerator.Current;
            // Tagged items are routed by tag number: 0 fills the encoded block, 1 fills the
            // expression table, and any other number throws ArgumentException.
            if (o is ResourceKey)
            {
                TaggedEncoder obj = (TaggedEncoder)(ResourceKey)o;
                switch (obj.GetKind())
                {
                    case 0:
                        this.encodedBlock = TaggedValue.FromSource(obj, true);
                        break;
                    case 1:
                        this.stream = ExpressionTable.Create(obj, false);
                        break;
                    default:
                        throw new ArgumentException("WrongTag");
                }
            }
            // Untagged optional items are matched by type, and a later item of the same type
            // replaces an earlier one.
            if (o is ElementCollection2)
            {
                this.annotation = DimensionSpec.FromObject(o);
            }
            else if (o is PdfBoolean)
            {
                this.terminator = PdfBoolean.ypr(o);
            }
            else if (o is BinaryValue)
            {
                this.optionalReference = BinaryValue.FromObject(o);
            }
        }
    }

    internal BinaryValue GetPrimaryReference()
    {
        return this.primaryReference;
    }

    internal AlgorithmBlob GetThirdEntry()
    {
        return this.thirdEntry;
    }

    internal ObjectIdentifier GetSecondaryReference()
    {
        return this.secondaryReference;
    }

    internal BinaryValue GetFourthValue()
    {
        return this.fourthValue;
    }

    internal DimensionSpec GetAnnotation()
    {
        return this.annotation;
    }

    internal GeneralizedTime GetHeader()
    {
        return this.header;
    }

    internal PdfBoolean GetTerminator()
    {
        return this.terminator;
    }

    internal BinaryValue GetOptionalReference()
    {
        return this.optionalReference;
    }

    internal TaggedValue GetEncodedBlock()
    {
        return this.encodedBlock;
    }

    internal ExpressionTable GetStream()
    {
        return this.stream;
    }

    public override EncodedValue GetMetadata()
    {
        // The five required items always come first, in the order they were parsed.
        ElementList4 array = new ElementList4(new DerEncodableBase[] { this.primaryReference, this.secondaryReference, this.thirdEntry, this.fourthValue, this.header });
        if (this.annotation != null)
        {
            array.AddRange(new DerEncodableBase[] { this.annotation });
        }
        // The boolean is written only when it is present and true. The default False is therefore
        // left out, and a parsed sequence without a boolean encodes back the same way.
        if (this.terminator != null && this.terminator.ypr())
        {
            array.AddRange(new DerEncodableBase[] { this.terminator });
        }
        if (this.optionalReference != null)
        {
            array.AddRange(new DerEncodableBase[] { this.optionalReference });
        }
        if (this.encodedBlock != null)
        {
            // Tagged fields are wrapped again under the tag numbers they were read from, 0 and 1,
            // each with the same boolean flag that was used when parsing it.
            array.AddRange(new DerEncodableBase[] { new TaggedEncoder(true, 0, this.encodedBlock) });
        }
        if (this.stream != null)
        {
            array.AddRange(new DerEncodableBase[] { new TaggedEncoder(false, 1, this.stream) });
        }
        return new ElementCollection2(array);
    }
}
