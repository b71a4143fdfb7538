/// <summary>
/// Stores a tile's origin, extent, step, index, count, offset, limit and level as public fields
/// that the constructor copies in. The constructor sizes reports and lengths to one slot at level 0
/// and to four slots at any other level. ToString joins decoded labels with the values in the order
/// index, count, offset, limit, originX, originY, extent, step, leaving out level, reports and
/// lengths.
/// </summary>
internal sealed class SpanDescriptor
{
	public int originX;

	public int originY;

	public int extent;

	public int step;

	public int index = 0;

	public int count = 0;

	public int offset;

	public int limit;

	public int level;

	public TraceReport[][][] reports;

	public int[] lengths;

	public SpanDescriptor(int level, int index, int count, int offset, int limit, int originX, int originY, int extent, int step)
	{
		this.level = level;
		this.index = index;
		this.count = count;
		this.offset = offset;
		this.limit = limit;
		this.originX = originX;
		this.originY = originY;
		this.extent = extent;
		this.step = step;
		if (level == 0)
		{
			this.reports = new TraceReport[1][][];
			this.lengths = new int[1];
		}
		else
		{
			this.reports = new TraceReport[4][][];
			this.lengths = new int[4];
		}
	}

	public override string ToString()
	{
		string[] obj = new string[16]
		{
			StringResolver.Decode(-75500135),
			null,
			null,
			null,
			null,
			null,
			null,
			null,
			null,
			null,
			null,
			null,
			null,
			null,
			null,
			null
		};
		obj[1] = this.index.ToString();
		obj[2] = StringResolver.Decode(-75525867);
		obj[3] = this.count.ToString();
		obj[4] = StringResolver.Decode(-75525855);
		obj[5] = this.offset.ToString();
		obj[6] = StringResolver.Decode(-75525825);
		obj[7] = this.limit.ToString();
		obj[8] = StringResolver.Decode(-75580427);
		obj[9] = this.originX.ToString();
		obj[10] = StringResolver.Decode(-75580537);
		obj[11] = this.originY.ToString();
		obj[12] = StringResolver.Decode(-75580527);
		obj[13] = this.extent.ToString();
		obj[14] = StringResolver.Decode(-75580499);
		obj[15] = this.step.ToString();
		return string.Concat(obj);
	}
}
