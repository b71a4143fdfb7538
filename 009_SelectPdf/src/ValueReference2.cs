/*
 * Reads and writes a two-part encoded value: an optional boolean flag followed by an optional
 * integer. FromObject accepts an existing instance or null as is, parses a sequence, and turns a
 * LookupKey into a handle with CreateHandle before trying again; any other input throws. The
 * constructor decides which field the first element fills by its type. GetMetadata writes back
 * only the fields that are set, keeping the flag first.
 */
using System;

internal sealed class ValueReference2 : DerEncodableBase {
    private PdfBoolean primary;

    private BinaryValue target;

    /// <summary>
    /// An empty sequence leaves both fields null, so HasPrimary returns false and GetTarget returns
    /// null. For example, [true, 5] sets both fields, [5] sets only target, and [5, 6] throws
    /// because a second element is accepted only after a boolean first element.
    /// </summary>
    private ValueReference2(EncodableSequence sequence) {
        if (sequence.GetCount() > 0) {
            if ((object)sequence[0] is PdfBoolean) {
                primary = PdfBoolean.FromObject((object)sequence[0]);
            } else {
                target = BinaryValue.FromObject((object)sequence[0]);
            }

            if (sequence.GetCount() > 1) {
                if (primary == null) {
                    throw new ArgumentException(StringResolver.Decode(-75586472));
                }

                target = BinaryValue.FromObject((object)sequence[1]);
            }
        }
    }

    /// <summary>
    /// Returns null when no integer element was present.
    /// </summary>
    internal BigInteger GetTarget() {
        if (target != null) {
            return target.ToBuffer();
        }

        return null;
    }

    internal bool HasPrimary() {
        if (primary != null) {
            return primary.IsTrue();
        }

        return false;
    }

    internal static ValueReference2 FromObject(object value) {
        if (value == null || value is ValueReference2) {
            return (ValueReference2)value;
        }
        else if (value is EncodableSequence) {
            return new ValueReference2((EncodableSequence)value);
        }
        else if (value is LookupKey) {
            return FromObject((object)LookupKey.CreateHandle((LookupKey)value));
        }
        else {
            throw new ArgumentException(StringResolver.Decode(-75586439));
        }
    }

    /// <summary>
    /// Fields are added in the order flag then integer, so a parsed sequence is written back with
    /// the same element order and no placeholders for absent parts.
    /// </summary>
    public override EncodedValue GetMetadata() {
        ElementList4 elements = new ElementList4(Array.Empty<DerEncodableBase>());
        if (primary != null) {
            elements.AddRange(new DerEncodableBase[] { primary });
        }

        if (target != null) {
            elements.AddRange(new DerEncodableBase[] { target });
        }

        return new ElementCollection2(elements);
    }

    public override string ToString() {
        if (target == null) {
            return StringResolver.Decode(-75587440) + HasPrimary().ToString() + StringResolver.Decode(-75670783);
        }

        return StringResolver.Decode(-75587440) + HasPrimary().ToString() + StringResolver.Decode(-75587406) + ((target.ToBuffer() == null) ? ((string)null) : target.ToBuffer().ToString());
    }
}
