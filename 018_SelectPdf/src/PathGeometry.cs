/// <summary>
/// A path record: a bounds rectangle, a point count and an array of Header points.
/// </summary>
internal struct PathGeometry {
    public LayoutInfo rclBounds;
    public uint cpts;
    public Header[] apts;
}
