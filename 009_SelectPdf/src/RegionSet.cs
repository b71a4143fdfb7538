/*
 * Pairs an array of rectangle bounds with a list of region records; Bounds starts null while
 * Regions starts empty.
 */
using System.Collections.Generic;
using System.Drawing;

/// <summary>
/// Set of rectangles with their region information.
/// </summary>
internal sealed class RegionSet
{
    public RectangleF[] Bounds;
    public List<RegionInfo> Regions = new List<RegionInfo>();
}
