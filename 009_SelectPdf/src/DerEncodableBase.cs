/*
 * Base for values that encode themselves. GetEncoded writes through DerEncoder, and
 * GetEncodedWithFormat uses TlvWriter for one format name and DerEncoder for any other.
 * TryGetEncoded requests that format and returns null on IOException. Equality compares
 * GetMetadata values with Matches, and hash codes use their encoded length, so values that match
 * hash alike.
 */
using System.IO;

internal abstract class DerEncodableBase : IMetadataProvider
{
	public abstract EncodedValue GetMetadata();
	internal byte[] GetEncoded()
	{
		MemoryStream output = new MemoryStream();
		DerEncoder encoder = new DerEncoder(output);
		encoder.WriteValue(this);
		byte[] data = output.ToArray();
		return data;
	}
	internal byte[] GetEncodedWithFormat(string format)
	{
		if(format.Equals(StringResolver.Decode(-75586547)))
		{
			MemoryStream output = new MemoryStream();
			TlvWriter writer = new TlvWriter(output);
			writer.WriteValue(this);
			byte[] data = output.ToArray();
			return data;
		}
		byte[] encoded = GetEncoded();
		return encoded;
	}
	public byte[] TryGetEncoded()
	{
		byte[] result;
		try
		{
			result = GetEncodedWithFormat(StringResolver.Decode(-75586547));
		}
		catch(IOException)
		{
			result = null;
		}
		return result;
	}
	public sealed override int GetHashCode()
	{
		int hash = GetMetadata().EncodedLength();
		return hash;
	}
	public sealed override bool Equals(object obj)
	{
		if(obj == this)
		{
			return true;
		}
		IMetadataProvider other = obj as IMetadataProvider;
		if(other == null)
		{
			return false;
		}
		EncodedValue mine = GetMetadata();
		EncodedValue theirs = other.GetMetadata();
		// Identical metadata instances short-circuit; otherwise Matches decides.
		return (object)mine == (object)theirs || mine.Matches(theirs);
	}
}
