/// <summary>
/// Wraps a single LayoutInfo rectangle as a bounding box.
/// </summary>
internal struct BoundingBox2 {
    public LayoutInfo rclBox;
}
