/*
 * Base for DER values, each of which carries one tag byte. The static readers parse with BerParser
 * and turn an InvalidCastException into an IOException. Encode builds tag-length-value bytes for
 * subclasses, and GetEncoded2 serializes the whole value through TlvWriter.
 */
using System;
using System.IO;

internal abstract class EncodedValue : DerEncodableBase
{
	private DataKind tag;

	private MemoryStream buffer;

	internal abstract void WriteTo(TlvWriter writer);

	protected abstract bool IsEqualTo(EncodedValue other);

	public abstract int ContentLength();

	internal EncodedValue(DataKind tag)
	{
		this.tag = tag;
	}

	internal static EncodedValue FromBytes(byte[] data)
	{
		EncodedValue result;
		try
		{
			result = new BerParser(data).ReadNextElement();
		}
		catch (InvalidCastException)
		{
			throw new IOException("malformed DER construction");
		}
		return result;
	}

	internal static EncodedValue FromStream(Stream inStr)
	{
		EncodedValue result;
		try
		{
			result = new BerParser(inStr).ReadNextElement();
		}
		catch (InvalidCastException)
		{
			throw new IOException("malformed DER construction");
		}
		return result;
	}

	public sealed override EncodedValue GetMetadata()
	{
		return this;
	}

	internal bool Matches(EncodedValue other)
	{
		return this.IsEqualTo(other);
	}

	internal int EncodedLength()
	{
		return this.ContentLength();
	}

	/// <summary>
	/// Writes the tag, the DER length and then the content into a new buffer on each call. The
	/// buffer is kept in a field because WriteLength writes into it.
	/// </summary>
	internal byte[] Encode(byte[] bytes)
	{
		this.buffer = new MemoryStream();
		this.buffer.WriteByte((byte)this.tag);
		this.WriteLength(bytes.Length);
		this.buffer.Write(bytes, 0, bytes.Length);
		this.buffer.Close();
		return this.buffer.ToArray();
	}

	/// <summary>
	/// Any exception during writing is swallowed and null is returned, so callers must check for
	/// null.
	/// </summary>
	internal byte[] GetEncoded2()
	{
		byte[] result;
		try
		{
			MemoryStream memoryStream = new MemoryStream();
			new TlvWriter(memoryStream).WriteValue(this);
			result = memoryStream.ToArray();
		}
		catch (Exception)
		{
			result = null;
		}
		return result;
	}

	/// <summary>
	/// Lengths up to 127 take the short form of one byte. Longer lengths count their bytes, write
	/// 0x80 plus that count, then the bytes high byte first. For example, 300 is 0x012C, which is
	/// written as 0x82 0x01 0x2C.
	/// </summary>
	private void WriteLength(int num)
	{
		bool flag = num <= 127;
		if (flag)
		{
			this.buffer.WriteByte((byte)num);
		}
		else
		{
			int num2 = 1;
			uint num3 = (uint)num;
			while ((num3 >>= 8) != 0u)
			{
				num2++;
			}
			this.buffer.WriteByte((byte)(num2 | 128));
			for (int i = (num2 - 1) * 8; i >= 0; i -= 8)
			{
				this.buffer.WriteByte((byte)(num >> i));
			}
		}
	}
}
