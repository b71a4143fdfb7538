/// <summary>
/// Holds a tag, a critical flag, a length-form flag and a body, and writes them as a length header,
/// a tag byte and then the body. The length counts the body plus the tag byte. Under 192 it takes
/// one byte. Up to 8383 it takes two bytes: for a 300-byte body, 301 - 192 = 109 gives bytes 192
/// and 109. Larger lengths, or any length when isLongLength is set, take 255 followed by four
/// big-endian bytes. A critical tag has 0x80 set, and GetBody returns a copy of the body.
/// </summary>
internal class Packet
{
	private readonly ExtensionKind	kind;
	private readonly bool			critical;
	private readonly bool			isLongLength;
	internal byte[]					Body;

	protected internal Packet(
		ExtensionKind	kind,
		bool			critical,
		bool			isLongLength,
		byte[]			body)
	{
		this.kind = kind;
		this.critical = critical;
		this.isLongLength = isLongLength;
		this.Body = body;
	}

	public ExtensionKind GetTag()
	{
		return kind;
	}

	public bool GetIsCritical()
	{
		return critical;
	}

	public bool GetUseLongLength()
	{
		return isLongLength;
	}

	/// <summary>Return the generic data making up the packet.</summary>
	public byte[] GetBody()
	{
		return (byte[]) Body.Clone();
	}

	public void WriteTo(
		System.IO.Stream os)
	{
		int bodyLen = Body.Length + 1;

		if (this.isLongLength)
		{
			os.WriteByte(255);

			os.WriteByte((byte)(bodyLen >> 24));
			os.WriteByte((byte)(bodyLen >> 16));
			os.WriteByte((byte)(bodyLen >> 8));
			os.WriteByte((byte)bodyLen);
		}
		else
		{
			if (bodyLen < 192)
			{
				os.WriteByte((byte)bodyLen);
			}
			else if (bodyLen <= 8383)
			{
				bodyLen -= 192;

				os.WriteByte((byte)(((bodyLen >> 8) & 0xff) + 192));
				os.WriteByte((byte)bodyLen);
			}
			else
			{
				os.WriteByte(255);

				os.WriteByte((byte)(bodyLen >> 24));
				os.WriteByte((byte)(bodyLen >> 16));
				os.WriteByte((byte)(bodyLen >> 8));
				os.WriteByte((byte)bodyLen);
			}
		}

		if (critical)
		{
			os.WriteByte((byte)(0x80 | (int)kind));
		}
		else
		{
			os.WriteByte((byte)kind);
		}

		os.Write(Body, 0, Body.Length);
	}
}
