/// <summary>
/// Holds a byte array taken directly from a caller, from a stream's bytes, or from a text value's
/// bytes. A null source leaves the current array unchanged, which may still be null. The
/// ValueReference overload looks up the referenced value and uses it if it is a stream, otherwise
/// if it is text, and ignores any other kind.
/// </summary>
internal sealed class DataBuffer
{
	private byte[] data;

	public DataBuffer(PdfStream2 stream)
	{
		bool flag = stream != null;
		if (flag)
		{
			this.data = stream.GetBytes();
		}
	}

	public DataBuffer(byte[] rawEncodable)
	{
		bool flag = rawEncodable != null;
		if (flag)
		{
			this.data = rawEncodable;
		}
	}

	internal byte[] Data()
	{
		return this.data;
	}

	internal void Data(PdfStream2 from)
	{
		bool flag = from != null;
		if (flag)
		{
			this.data = from.GetBytes();
		}
	}

	internal void Data(TextValue from)
	{
		bool flag = from != null;
		if (flag)
		{
			this.data = from.acle();
		}
	}

	internal void Data(ValueReference from)
	{
		PdfStream2 stream = from.GetValue() as PdfStream2;
		bool flag = stream != null;
		if (flag)
		{
			this.Data(stream);
		}
		else
		{
			TextValue text = from.GetValue() as TextValue;
			bool flag2 = text != null;
			if (flag2)
			{
				this.Data(text);
			}
		}
	}
}
