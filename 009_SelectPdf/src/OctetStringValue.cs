/*
 * Wraps a byte array as an octet-string value, built from bytes (null is rejected) or from another
 * encodable object's output in a named format. It exposes the bytes as a non-writable stream,
 * compares and hashes them by content, and resolves instances from plain objects or from
 * ResourceKey sources.
 */
using System;
using System.IO;

internal class OctetStringValue : EncodedValue, IStreamProvider, IMetadataProvider
{
	internal byte[] Octets;
	internal OctetStringValue(byte[] octets)
		: base(DataKind.OctetString)
	{
		if (octets == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75586501));
		}
		Octets = octets;
	}
	internal OctetStringValue(DerEncodableBase source)
	{
		// An IOException from encoding becomes an ArgumentException carrying that exception's full
		// text.
		try
		{
			Octets = source.GetEncodedWithFormat(StringResolver.Decode(-75586547));
		}
		catch (IOException ex)
		{
			throw new ArgumentException(ex.ToString());
		}
	}
	internal IStreamProvider AsPrimitive()
	{
		return this;
	}
	public Stream OpenStream()
	{
		return new MemoryStream(Octets, false);
	}
	internal virtual byte[] GetOctets()
	{
		return Octets;
	}
	public override int ContentLength()
	{
		return ByteUtilities.ComputeHash(GetOctets());
	}
	protected override bool IsEqualTo(EncodedValue other)
	{
		PayloadWriter payload = other as PayloadWriter;
		if (payload == null)
		{
			return false;
		}
		return ByteUtilities.ArraysEqual(GetOctets(), payload.GetOctets());
	}
	public override string ToString()
	{
		return BitConverter.ToString(Octets);
	}
	internal byte[] GetOctetsCopy()
	{
		return Encode(Octets);
	}
	internal static OctetStringValue GetOctetStringOptional(ResourceKey key, bool isExplicit)
	{
		EncodedValue source = key.GetSourceKey();
		// Explicit keys and sources that are already octet strings are taken as they are; any
		// other source is parsed as a sequence and joined by ChunkedBytes.
		if (isExplicit || source is OctetStringValue)
		{
			return GetInstance(source);
		}
		return ChunkedBytes.FromSource(EncodableSequence.ParseObject(source));
	}
	internal static OctetStringValue GetInstance(object value)
	{
		// Null passes through and comes back as null.
		if (value == null || value is OctetStringValue)
		{
			return (OctetStringValue)value;
		}
		if (value is ResourceKey)
		{
			return GetInstance(((ResourceKey)value).GetSourceKey());
		}
		throw new ArgumentException(StringResolver.Decode(-75586506));
	}
}
