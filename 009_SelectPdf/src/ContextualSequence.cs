/*
 * Holds a sequence of three fixed elements, two optional context-tagged elements numbered 0 and 1,
 * and an untagged trailing element, and turns it back into a sequence in the same layout. The
 * constructor walks the decoded elements by position and tag number. GetMetadata writes them out
 * again and records, for each tagged element, whether it arrived as an AnnotationWriter, so the
 * same tagging form is used on output.
 */
using System;
using System.Collections.Generic;

internal sealed class ContextualSequence : DerEncodableBase
{
    private BinaryValue version;
    private ElementSet identifier;
    private ChainedFilter operand;
    private ElementSet firstTagged;
    private ElementSet secondTagged;
    private ElementSet trailing;
    /// <summary>
    /// True when the tagged element was an AnnotationWriter; GetMetadata then writes it back with
    /// AnnotationWriter instead of TaggedEncoder.
    /// </summary>
    private bool firstTaggedExplicit;
    private bool secondTaggedExplicit;

    internal ContextualSequence(EncodableSequence a)
    {
        // The first three elements are taken by position, so they must come first and in this
        // order; an element of the wrong type makes its cast throw.
        var z = a.GetEnumerator();
        z.MoveNext();
        version = (BinaryValue)z.Current;
        z.MoveNext();
        identifier = (ElementSet)z.Current;
        z.MoveNext();
        operand = ChainedFilter.FromObject(z.Current);

        while (z.MoveNext())
        {
            EncodedValue e = (EncodedValue)z.Current;

            // After the fixed part, tagged elements are sorted by tag number and any untagged
            // element becomes trailing, so if several appear the last one wins.
            if (e is ResourceKey)
            {
                ResourceKey i = (ResourceKey)e;

                int p = i.GetKind();

                switch (p)
                {
                    case 0:
                        firstTaggedExplicit = i is AnnotationWriter;
                        firstTagged = ElementSet.GetInstanceOptional(i, false);
                        break;
                    case 1:
                        secondTaggedExplicit = i is AnnotationWriter;
                        secondTagged = ElementSet.GetInstanceOptional(i, false);
                        break;
                    default:
                        // Only tag numbers 0 and 1 are accepted; any other number stops
                        // construction with an ArgumentException that ends with that number.
                        throw new ArgumentException(StringResolver.Decode(-75925036) + i.GetKind());
                }
            }
            else
            {
                trailing = (ElementSet)e;
            }
        }
    }

    public override EncodedValue GetMetadata()
    {
        var z = new ElementList4(new DerEncodableBase[] { version, identifier, operand });

        // Tag 0 is always written before tag 1, whatever order they were read in, and absent ones
        // are left out.
        if (firstTagged != null)
        {
            if (firstTaggedExplicit)
            {
                z.AddRange(new DerEncodableBase[] { new AnnotationWriter(false, 0, firstTagged) });
            }
            else
            {
                z.AddRange(new DerEncodableBase[] { new TaggedEncoder(false, 0, firstTagged) });
            }
        }

        if (secondTagged != null)
        {
            if (secondTaggedExplicit)
            {
                z.AddRange(new DerEncodableBase[] { new AnnotationWriter(false, 1, secondTagged) });
            }
            else
            {
                z.AddRange(new DerEncodableBase[] { new TaggedEncoder(false, 1, secondTagged) });
            }
        }

        z.AddRange(new DerEncodableBase[] { trailing });
        return new EmptySequence2(z);
    }

    internal ChainedFilter GetThirdElement()
    {
        return this.operand;
    }

    internal ElementSet GetTrailingElement()
    {
        return this.trailing;
    }
}
