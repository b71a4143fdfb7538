/*
 * Wraps an encodable value together with a small integer tag. ParseTagged turns a tagged source, a
 * ResourceKey or raw bytes into this form, choosing the inner parser from the tag number.
 * GetMetadata produces the encoder that writes it back out.
 */
using System;

internal sealed class TaggedObject : DerEncodableBase
{
    internal DerEncodableBase innerObject;

    internal int tagNumber;

    internal TaggedObject(int tag, DerEncodableBase inner)
    {
        innerObject = inner;
        tagNumber = tag;
    }

    internal TaggedObject ParseTagged(object source)
    {
        // A null source returns null, and an existing TaggedObject is returned as is, not copied.
        if (source == null || source is TaggedObject)
        {
            return (TaggedObject)source;
        }
        if (source is ResourceKey)
        {
            ResourceKey key = (ResourceKey)source;
            int kind = key.GetKind();
            switch (kind)
            {
                // Unknown kinds fall out of the switch and end at the final ArgumentException;
                // kind 3 throws its own.
                default:
                    break;
                case 0:
                    return new TaggedObject(kind, EncodableSequence.ParseEncodable(key, false));
                case 1:
                    return new TaggedObject(kind, AsciiName.FromSource(key, false));
                case 2:
                    return new TaggedObject(kind, AsciiName.FromSource(key, false));
                case 3:
                    throw new ArgumentException(StringResolver.Decode(-75586596) + kind.ToString());
                case 4:
                    // Kind 4 is the only one parsed with the flag set to true, which GetMetadata
                    // mirrors by passing tagNumber == 4.
                    return new TaggedObject(kind, DistinguishedName.FromTypedName(key, true));
                case 5:
                    return new TaggedObject(kind, EncodableSequence.ParseEncodable(key, false));
                case 6:
                    return new TaggedObject(kind, AsciiName.FromSource(key, false));
                case 7:
                    return new TaggedObject(kind, OctetStringValue.GetOctetStringOptional(key, false));
                case 8:
                    return new TaggedObject(kind, ObjectIdentifier.FromReference(key, false));
            }
        }
        if (source is byte[])
        {
            try
            {
                // Raw bytes are decoded first and then parsed again through this method; a read
                // failure surfaces as ArgumentException.
                return ParseTagged(EncodedValue.FromBytes((byte[])source));
            }
            catch (System.IO.IOException)
            {
                throw new ArgumentException(StringResolver.Decode(-75935012));
            }
        }
        throw new ArgumentException(StringResolver.Decode(-75586074));
    }

    internal int GetTagNumber()
    {
        return tagNumber;
    }

    public override EncodedValue GetMetadata()
    {
        return new TaggedEncoder(tagNumber == 4, tagNumber, innerObject);
    }
}
