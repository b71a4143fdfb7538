/*
 * Pairs a flag with an octet-string payload to form a key that can be compared and hashed. The
 * hash is the payload's encoded length, complemented when the key is unflagged, so a length of 5
 * gives 5 or -6. CreateHandle decodes the payload octets and rewraps any failure as an
 * ArgumentException.
 */
using System;

internal sealed class LookupKey
{
	internal bool _flagged;
	internal OctetStringValue Payload;
	internal LookupKey(bool flagged, OctetStringValue payload)
	{
		_flagged = flagged;
		Payload = payload;
	}
	internal bool IsFlagged()
	{
		return _flagged;
	}
	internal OctetStringValue GetPayload()
	{
		return Payload;
	}
	internal DerEncodableBase ToHandle()
	{
		EncodedValue result = CreateHandle(this);
		return result;
	}
	public override int GetHashCode()
	{
		int num = GetPayload().EncodedLength();
		if (!IsFlagged())
		{
			return ~num;
		}
		return num;
	}
	public override bool Equals(object obj)
	{
		LookupKey other = obj as LookupKey;
		if (other == null)
		{
			return false;
		}
		return GetPayload().Equals((object)other.GetPayload()) && IsFlagged() == other.IsFlagged();
	}
	public static EncodedValue CreateHandle(LookupKey key)
	{
		try
		{
			return EncodedValue.FromBytes(key.GetPayload().GetOctets());
		}
		catch (Exception ex)
		{
			throw new ArgumentException(StringResolver.Decode(-75928248), ex);
		}
	}
}
