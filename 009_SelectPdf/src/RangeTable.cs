/// <summary>
/// Holds code ranges for a font character map. ReadFrom reads a count followed by the entries, and
/// WriteTo writes a leading 2 before the count. ParseCode returns the mapped value from the first
/// range that holds the code inclusively, or -1 when none does.
/// </summary>
internal sealed class RangeTable : TaggedRecord
{
	private ChannelTriple[] ranges;
	public override void ReadFrom(BinaryPacketReader reader)
	{
		var count = reader.ReadUInt16();
		this.ranges = new ChannelTriple[(int)count];
		for (int i = 0; i < count; i++)
		{
			this.ranges[i] = new ChannelTriple();
			this.ranges[i].zdm(reader);
		}
	}

	internal override void WriteTo(BinarySerializer writer)
	{
		writer.WriteUInt16((ushort)2);
		writer.WriteUInt16((ushort)this.ranges.Length);
		for (int i = 0; i < (int)this.ranges.Length; i++)
		{
			this.ranges[i].zdm(writer);
		}
	}

	public override int ParseCode(ushort code)
	{
		ChannelTriple[] rangeArray = this.ranges;
		for (int i = 0; i < (int)rangeArray.Length; i++)
		{
			ChannelTriple range = rangeArray[i];
			if (range.First() <= code && code <= range.Second())
			{
				return range.zdp(code);
			}
		}
		return -1;
	}
}
