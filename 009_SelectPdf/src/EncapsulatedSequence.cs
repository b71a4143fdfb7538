/*
 * Splits a sequence into an optional octet string and an optional binary value according to each
 * item's kind, and rebuilds a collection from them as tagged elements 0 and 2.
 */
using System;

internal sealed class EncapsulatedSequence : DerEncodableBase
{
	internal OctetStringValue PrimaryOctets;
	internal BinaryValue TaggedValue;
	protected internal EncapsulatedSequence(EncodableSequence sequence)
	{
		// Kind 0 sets PrimaryOctets and kind 2 sets TaggedValue, and a later duplicate replaces
		// the earlier one; kind 1 is skipped and any other kind throws.
		foreach (ResourceKey item in sequence)
		{
			switch (item.GetKind())
			{
			case 0:
				PrimaryOctets = OctetStringValue.GetInstance(item);
				continue;
			case 2:
				TaggedValue = BinaryValue.FromEncoded(item, false);
				continue;
			case 1:
				continue;
			default:
				throw new ArgumentException(StringResolver.Decode(-75586074));
			}
		}
	}
	internal byte[] GetValueBytes()
	{
		if (PrimaryOctets == null)
		{
			return null;
		}
		return PrimaryOctets.GetOctets();
	}
	internal static EncapsulatedSequence GetInstance(object value)
	{
		if (value is EncapsulatedSequence)
		{
			return (EncapsulatedSequence)value;
		}
		if (value is EncodableSequence)
		{
			return new EncapsulatedSequence((EncodableSequence)value);
		}
		// A LookupKey is turned into a handle and resolved again.
		if (value is LookupKey)
		{
			return GetInstance(LookupKey.CreateHandle((LookupKey)value));
		}
		throw new ArgumentException(StringResolver.Decode(-75586439));
	}
	public override EncodedValue GetMetadata()
	{
		ElementList4 list = new ElementList4(Array.Empty<DerEncodableBase>());
		// Absent fields are left out, so an instance with neither field yields an empty
		// collection.
		if (PrimaryOctets != null)
		{
			list.AddRange(new DerEncodableBase[] { new TaggedEncoder(false, 0, PrimaryOctets) });
		}
		if (TaggedValue != null)
		{
			list.AddRange(new DerEncodableBase[] { new TaggedEncoder(false, 2, TaggedValue) });
		}
		return new ElementCollection2(list);
	}
	public override string ToString()
	{
		string prefix = StringResolver.Decode(-75933665);
		byte[] bytes = GetValueBytes();
		string text = bytes != null ? BitConverter.ToString(bytes) : null;
		return prefix + text + StringResolver.Decode(-75670783);
	}
}
