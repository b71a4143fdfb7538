/*
 * Poly-polygon metafile record: bounds, polygon count, total point count, per-polygon point counts
 * and points. For example, counts {3,4} give a cpts of 7.
 */
namespace Select.Pdf
{
    using System.Runtime.InteropServices;

    internal struct PolyPolygonData2
    {
        public GlyphBounds rclBounds;
        public uint nPolys;
        public uint cpts;
        [MarshalAs(UnmanagedType.LPArray, ArraySubType = UnmanagedType.SysUInt)]
        public uint[] aPolyCounts;
        [MarshalAs(UnmanagedType.LPArray, ArraySubType = UnmanagedType.Struct, SizeParamIndex = 1)]
        public ShortPoint[] apts;
    }
}
