/*
 * Declares the five PNG row unfilters, whose enum order matches the PNG filter type numbers 0 to
 * 4, and binds each to a cached static delegate.
 */
using System.Resources;

namespace Select.Pdf;

internal sealed partial class PngRowFilters
{
	private static UnfilterDelegate noneFilter = UnfilterNone;

	private static UnfilterDelegate subFilter = UnfilterSub;

	private static UnfilterDelegate upFilter = UnfilterUp;

	private static UnfilterDelegate averageFilter = UnfilterAverage;

	private static UnfilterDelegate paethFilter = UnfilterPaeth;

	internal enum FilterType
	{
		None,
		Sub,
		Up,
		Average,
		Paeth
	}

	/// <summary>
	/// Reverses a filter in place on count bytes of data from dataOffset, using the prior row at
	/// priorOffset and pixelSize bytes per pixel.
	/// </summary>
	private delegate void UnfilterDelegate(byte[] data, long dataOffset, int count, byte[] prior, long priorOffset, int pixelSize);
}
