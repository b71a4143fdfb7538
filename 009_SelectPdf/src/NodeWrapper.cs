/*
 * Wraps one of three encodable kinds behind one DER encodable type. Wrap converts an arbitrary
 * object, passes null and existing wrappers through unchanged, and rejects any other type. An
 * octet-string value is stored inside TaggedEncoder(false, 0, value) rather than directly.
 */
using System;

internal sealed class NodeWrapper : DerEncodableBase
{
	private DerEncodableBase inner;

	internal NodeWrapper(TaggedPair value)
	{
		inner = value;
	}

	internal NodeWrapper(OctetStringValue value)
	{
		inner = new TaggedEncoder(false, 0, (DerEncodableBase)value);
	}

	internal NodeWrapper(EncodedValue value)
	{
		inner = value;
	}

	internal static NodeWrapper Wrap(object value)
	{
		if (value == null || value is NodeWrapper)
		{
			return (NodeWrapper)value;
		}
		if (value is TaggedPair)
		{
			return new NodeWrapper((TaggedPair)value);
		}
		if (value is OctetStringValue)
		{
			return new NodeWrapper((OctetStringValue)value);
		}
		if (value is EncodedValue)
		{
			return new NodeWrapper((EncodedValue)value);
		}
		// The exception message ends with the runtime type name of the rejected value.
		throw new ArgumentException(StringResolver.Decode(-75925113) + value.GetType().Name);
	}

	internal bool IsRawValue()
	{
		return (object)inner is ResourceKey;
	}

	internal DerEncodableBase Unwrap()
	{
		// An inner ResourceKey is converted through GetOctetStringOptional with false; any other
		// inner value is returned as stored.
		if ((object)inner is ResourceKey)
		{
			return OctetStringValue.GetOctetStringOptional((ResourceKey)(object)inner, false);
		}
		return inner;
	}

	public override EncodedValue GetMetadata()
	{
		return inner.GetMetadata();
	}
}
