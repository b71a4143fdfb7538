/*
 * Builds an encodable sequence holding a required element, followed, when one is given, by an
 * optional element wrapped in a tagged encoder.
 */
using System;

internal sealed class OptionalSequenceNode : DerEncodableBase
{
    private ObjectArray3 element;
    private ExpressionTable optionalElement;

    internal OptionalSequenceNode(ObjectArray3 element, ExpressionTable optionalElement)
    {
        // A missing required element is refused at construction, so GetMetadata never needs to
        // check it.
        if (element == null)
            throw new ArgumentNullException(StringResolver.Decode(-75924713));
        this.element = element;
        this.optionalElement = optionalElement;
    }

    public override EncodedValue GetMetadata()
    {
        ElementList4 list = new ElementList4(new DerEncodableBase[] { element });
        if (optionalElement != null)
        {
            // When optionalElement is null the list holds only the required element; otherwise a
            // second entry wraps it with tag 0 and the flag true.
            list.AddRange(new DerEncodableBase[] { new TaggedEncoder(true, 0, optionalElement) });
        }
        return new ElementCollection2(list);
    }
}
