/*
 * Maps the five PNG row filter types to static row-filter methods through one shared delegate
 * signature.
 */
using System.Drawing.Imaging;

internal sealed partial class PngFilterer {
    private delegate void FilterRowDelegate(byte[] source, long sourceOffset, int length, byte[] target, long targetOffset, int bytesPerPixel);

    private static FilterRowDelegate noneFilter = FilterNone;
    private static FilterRowDelegate subFilter = FilterSub;
    private static FilterRowDelegate upFilter = FilterUp;
    private static FilterRowDelegate averageFilter = FilterAverage;
    private static FilterRowDelegate paethFilter = FilterPaeth;

    /// <summary>
    /// Members take the implicit values 0 to 4, matching the PNG filter type byte.
    /// </summary>
    internal enum FilterType {
        None,
        Sub,
        Up,
        Average,
        Paeth
    }
}
