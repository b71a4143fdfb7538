internal sealed partial class PngFilter
{
	/// <summary>
	/// The delegates are created once, when the class is first used, and are then reused for every
	/// row, one per filter type.
	/// </summary>
	private static FilterMethod noneFilter = ApplyNone;

	private static FilterMethod subFilter = ApplySub;

	private static FilterMethod upFilter = ApplyUp;

	private static FilterMethod averageFilter = ApplyAverage;

	private static FilterMethod paethFilter = ApplyPaeth;

	/// <summary>
	/// Declaration order gives values 0 to 4, matching PNG's per-row filter type byte.
	/// </summary>
	internal enum FilterType
	{
		None,
		Sub,
		Up,
		Average,
		Paeth
	}

	private delegate void FilterMethod(byte[] p0, long p1, int p2, byte[] p3, long p4, int p5);
}
