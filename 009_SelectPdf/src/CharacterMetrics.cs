/// <summary>
/// Holds six ushort values that ReadFrom fills in a fixed order, one 16-bit read per field from
/// first to sixth; nothing else can set them. Equals and GetHashCode use only the first five
/// values. Two records that differ only in the sixth value therefore compare equal and hash the
/// same. The hash starts at 391 and, for each of the five values, multiplies by 23 and adds the
/// value's hash.
/// </summary>
internal sealed class CharacterMetrics
{
	public ushort GetFirst()
	{
		return this.first;
	}

	private void SetFirst(ushort value)
	{
		this.first = value;
	}

	public ushort GetSecond()
	{
		return this.second;
	}

	private void SetSecond(ushort value)
	{
		this.second = value;
	}

	public ushort GetThird()
	{
		return this.third;
	}

	private void SetThird(ushort value)
	{
		this.third = value;
	}

	public ushort GetFourth()
	{
		return this.fourth;
	}

	private void SetFourth(ushort value)
	{
		this.fourth = value;
	}

	public ushort GetFifth()
	{
		return this.fifth;
	}

	private void SetFifth(ushort value)
	{
		this.fifth = value;
	}

	public ushort GetSixth()
	{
		return this.sixth;
	}

	private void SetSixth(ushort value)
	{
		this.sixth = value;
	}

	public override bool Equals(object obj)
	{
		CharacterMetrics other = obj as CharacterMetrics;
		return other != null && this.GetSecond() == other.GetSecond() && this.GetThird() == other.GetThird() && this.GetFifth() == other.GetFifth() && this.GetFourth() == other.GetFourth() && this.GetFirst() == other.GetFirst();
	}

	public override int GetHashCode()
	{
		return ((((391 + this.GetFirst().GetHashCode()) * 23 + this.GetSecond().GetHashCode()) * 23 + this.GetThird().GetHashCode()) * 23 + this.GetFourth().GetHashCode()) * 23 + this.GetFifth().GetHashCode();
	}

	public void ReadFrom(BinaryPacketReader reader)
	{
		this.SetFirst(reader.ReadUInt16());
		this.SetSecond(reader.ReadUInt16());
		this.SetThird(reader.ReadUInt16());
		this.SetFourth(reader.ReadUInt16());
		this.SetFifth(reader.ReadUInt16());
		this.SetSixth(reader.ReadUInt16());
	}

	private ushort first;

	private ushort second;

	private ushort third;

	private ushort fourth;

	private ushort fifth;

	private ushort sixth;
}
