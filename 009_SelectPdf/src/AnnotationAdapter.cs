/*
 * Wraps a ChainedFilter whose inner value is read as an encoded sequence, and exposes the
 * sequence's third element as an identifier and an optional byte content. BuildRows turns the
 * trailing elements into SignatureInfo entries grouped once and cached.
 */
using System.Collections.Generic;

internal sealed class AnnotationAdapter
{
    private ByteStreamWriter content;

    private ContextualSequence sequence;

    private ChainedFilter source;

    private KeyedGrouping rows;

    internal AnnotationAdapter(ChainedFilter filter)
    {
        source = filter;
        sequence = new ContextualSequence(source.GetInner() as EncodableSequence);
        // Content stays null when the third element has no inner value, and that null is passed on
        // to every SignatureInfo.
        if (sequence.GetThirdElement().GetInner() != null)
        {
            // The cast throws InvalidCastException if the inner value is not an OctetStringValue.
            content = new ByteStreamWriter(((OctetStringValue)(object)sequence.GetThirdElement().GetInner()).GetOctets());
        }
    }

    internal ObjectIdentifier GetPageSource()
	{
        return sequence.GetThirdElement().GetOperand();
    }

    internal ByteStreamWriter GetId()
	{
        return content;
    }

    internal KeyedGrouping BuildRows()
	{
        // Built on the first call only, so later changes to the sequence are not reflected.
        if (rows == null)
		{
            List<SignatureInfo> num = new List<SignatureInfo>();
            foreach (object item in sequence.GetTrailingElement())
			{
                EncodedSequence cGPoint = EncodedSequence.FromObject(item);
                ObjectIdentifier name = sequence.GetThirdElement().GetOperand();
                // Every entry shares the same identifier and content taken from the third element.
                num.Add(new SignatureInfo(cGPoint, name, content));
            }

            rows = new KeyedGrouping(num);
        }

        return rows;
    }
}
