/// <summary>
/// Maps indices in the range start to start plus count minus one onto stored ushort values, and
/// returns 0 for any other index. For example, with start 10 and three values, Lookup(11) gives
/// values[1] and Lookup(13) gives 0. ReadBody skips two leading words before start and count,
/// ReadFrom reads them directly, and Write emits 6 before them.
/// </summary>
internal sealed class UShortTable : Node
{

	private ushort start;

	private ushort[] values;

	public override ushort GetStart()
	{
		return start;
	}

	public override ushort Lookup(ushort index)
	{
		if (start <= index && index < start + values.Length)
		{
			return values[index - start];
		}
		return 0;
	}

	public override void ReadBody(BinaryPacketReader reader)
	{
		reader.ReadUInt16();
		reader.ReadUInt16();
		start = reader.ReadUInt16();
		ushort num = reader.ReadUInt16();
		values = new ushort[num];
		for (int i = 0; i < num; i++)
		{
			values[i] = reader.ReadUInt16();
		}
	}

	public override void Write(BinarySerializer writer)
	{
		writer.WriteUInt16(6);
		writer.WriteUInt16(start);
		writer.WriteUInt16((ushort)values.Length);
		for (int i = 0; i < values.Length; i++)
		{
			writer.WriteUInt16(values[i]);
		}
	}

	public override void ReadFrom(BinaryPacketReader reader)
	{
		start = reader.ReadUInt16();
		ushort num = reader.ReadUInt16();
		values = new ushort[num];
		for (int i = 0; i < num; i++)
		{
			values[i] = reader.ReadUInt16();
		}
	}
}
