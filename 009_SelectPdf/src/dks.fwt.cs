/// <summary>
/// Lookup table read from binary data. Load skips two 16-bit values, then reads a start code, a
/// count and that many values. Mode(code) returns values[code - start] only for codes from start to
/// start + count - 1, and 0 otherwise.
/// </summary>
internal sealed class StartIndexedValues : Segment2
{
	#region Fields (2)

	private ushort start;
	private ushort[] values;

	#endregion Fields

	#region Methods (3)

	[System.Runtime.CompilerServices.SpecialName]
	public override ushort Mode()
	{
		return start;
	}

	public override ushort Mode(ushort code)
	{
		if (start <= code)
		{
			if (code < start + values.Length)
			{
				return values[code - start];
			}
		}

		return 0;
	}

	public override void Load(ByteReader3 reader)
	{
		reader.ReadUInt16();
		reader.ReadUInt16();
		start = reader.ReadUInt16();

		ushort length = reader.ReadUInt16();
		values = new ushort[length];
		for (int i = 0; i < length; i++)
		{
			values[i] = reader.ReadUInt16();
		}
	}
	#endregion Methods
}
