/// <summary>
/// Holds a record header of two 16-bit fields and a 32-bit total, with plain getters and setters,
/// and Load fills all three from a reader.
/// </summary>
internal sealed class RecordHeader
{
	private ushort first;
	private ushort second;
	private uint total;

	public ushort GetFirst()
	{
		var result = first;
		return result;
	}

	public void SetFirst(ushort value)
	{
		first = value;
	}

	public ushort GetSecond()
	{
		var result = second;
		return result;
	}

	public void SetSecond(ushort value)
	{
		second = value;
	}

	public uint GetTotal()
	{
		var result = total;
		return result;
	}

	public void SetTotal(uint value)
	{
		total = value;
	}

	/// <summary>
	/// Reads first, then second, then total, eight bytes in that order.
	/// </summary>
	public void Load(BinaryPacketReader reader)
	{
		SetFirst(reader.ReadUInt16());
		SetSecond(reader.ReadUInt16());
		SetTotal(reader.ReadUInt32());
	}
}
