/// <summary>
/// Holds a byte range covering start up to but not including start plus length, and a CRC that Read
/// takes after skipping two bytes; start 100 with length 10 contains offsets 100 to 109.
/// </summary>
internal sealed class SegmentRange
{
	private readonly long start;

	private readonly int length;

	private uint crc;

	public SegmentRange(long begin, int count)
	{
		start = begin;
		length = count;
	}

	public long GetStart()
	{
		return start;
	}

	public int GetLength()
	{
		return length;
	}

	public uint GetCrc()
	{
		return crc;
	}

	private void SetCrc(uint value)
	{
		crc = value;
	}

	public void Read(ByteStream data)
	{
		data.ReadByte();
		data.ReadByte();
		SetCrc(data.ReadUInt32());
	}

	public bool Contains(long offset)
	{
		if (GetStart() <= offset && offset < GetStart() + GetLength())
		{
			return true;
		}
		return false;
	}
}
