/// <summary>
/// Header holding two 16-bit values and a ColorValue2. ReadFrom fills them in stream order: first
/// value, then the ReadHeader metadata, then the second value. Metadata stays Defaults2.zhl until
/// ReadFrom runs.
/// </summary>
internal sealed class TripleHeader : IntegerHolder
{
	internal int firstValue;

	internal int secondValue;

	internal ColorValue2 metadata = Defaults2.zhl;

	public TripleHeader()
		: base(2)
	{
	}

	public void ReadFrom(BinaryStreamReader reader)
	{
		firstValue = reader.ReadUInt16();
		metadata = reader.ReadHeader();
		secondValue = reader.ReadUInt16();
	}

	public int GetFirstValue()
	{
		return firstValue;
	}

	public int GetSecondValue()
	{
		return secondValue;
	}

	public ColorValue2 GetMetadata()
	{
		return metadata;
	}
}
