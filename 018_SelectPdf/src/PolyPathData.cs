/// <summary>
/// A poly-path record: a bounds rectangle, a point count and an array of PointShort points.
/// </summary>
internal struct PolyPathData {
    public LayoutInfo rclBounds;
    public uint cpts;
    public PointShort[] apts;
}
