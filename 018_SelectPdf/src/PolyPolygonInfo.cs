/// <summary>
/// A set of polygons inside a bounds rectangle. nPolys counts the polygons, aPolyCounts holds their
/// point counts, and cpts counts the Header points in apts.
/// </summary>
internal struct PolyPolygonInfo {
    public LayoutInfo rclBounds;
    public uint nPolys;
    public uint cpts;
    [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray, ArraySubType = System.Runtime.InteropServices.UnmanagedType.SysUInt)]
    public uint[] aPolyCounts;
    [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray, ArraySubType = System.Runtime.InteropServices.UnmanagedType.Struct, SizeParamIndex = 1)]
    public Header[] apts;
}
