/// <summary>
/// Stores a point, a byte level and a byte kind for one layout position; kind starts at 0 and
/// changes only through its setter. IsOddLevel tests the lowest bit of level, so 3 is odd and 4 is
/// even.
/// </summary>
internal sealed class LayoutSlot
{
	private PointD bounds;
	private byte level;
	private byte kind;

	public LayoutSlot(byte level)
	{
		this.Level(level);
	}

	public LayoutSlot(double x, double y, byte level) : this(level)
	{
		this.Bounds(new PointD(x, y));
	}

	public PointD Bounds()
	{
		return this.bounds;
	}

	public void Bounds(PointD value)
	{
		this.bounds = value;
	}

	public byte Level()
	{
		return this.level;
	}

	public void Level(byte value)
	{
		this.level = value;
	}

	public byte Kind()
	{
		return this.kind;
	}

	public void Kind(byte value)
	{
		this.kind = value;
	}

	public bool IsOddLevel()
	{
		return (this.Level() & 1) != 0;
	}
}
