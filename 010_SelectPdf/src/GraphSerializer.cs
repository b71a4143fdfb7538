/*
 * Writes attribute sets and node lists to a byte sink as nested groups, each enclosed in opening
 * and closing markers. For every attribute it recurses into the key and the value, and keys pass
 * through the lvo overload that takes a Value. The constructor gets a buffer from HashUtilities
 * and rethrows any failure wrapped in CryptoException4.
 */
using System;
using System.Collections.Generic;

internal sealed partial class GraphSerializer
{
	[NonSerialized]
	private IByteBuffer buffer;

	private Dictionary<ByteArrayKey, OrderedEntry> entries = new Dictionary<ByteArrayKey, OrderedEntry>();

	internal GraphSerializer()
	{
		try
		{
			buffer = HashUtilities.qdk(StringTable.qdu(-1703239425));
		}
		catch (Exception inner)
		{
			throw new CryptoException4(inner);
		}
	}

	private void lvo(AttributeSet attributes, ByteSink sink, int depth, IDictionary<OrderedEntry, byte[]> written)
	{
		sink.kdl(StringTable.qdu(-1702949067));
		// When depth is zero or less, the group ends after its opening marker, so no entries and
		// no closing marker are written.
		if (depth <= 0)
		{
			return;
		}
		foreach (AttributeKey key in attributes.aagu())
		{
			if (ShouldSkip(attributes, key))
			{
				continue;
			}
			lvo((Value)key, sink, depth, written);
			lvo(attributes.aagt(key, false), sink, depth, written);
		}
		sink.kdl(StringTable.qdu(-1702949172));
	}

	private void lvo(NodeList list, ByteSink sink, int depth, IDictionary<OrderedEntry, byte[]> written)
	{
		sink.kdl(StringTable.qdu(-1702949158));
		if (depth <= 0)
		{
			return;
		}
		// Each element is written in index order through the overload matching its runtime kind.
		for (int i = 0; i < list.wlb(); i++)
		{
			lvo(list.piq(i, false), sink, depth, written);
		}
		sink.kdl(StringTable.qdu(-1702949167));
	}

	/// <summary>
	/// Always skips the afds key, and skips the afdd key only when its entry reports true for adqw
	/// or adqu.
	/// </summary>
	private bool ShouldSkip(AttributeSet attributes, AttributeKey key)
	{
		if (!key.Equals(AttributeKey.afdd) || (!attributes.tja(key).adqw() && !attributes.tja(key).adqu()))
		{
			return key.Equals(AttributeKey.afds);
		}
		return true;
	}
}
