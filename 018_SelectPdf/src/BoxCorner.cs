/// <summary>
/// A rectangle together with the size of its rounded corners.
/// </summary>
internal struct BoxCorner {
    public LayoutInfo rclBox;
    public SizeLong szlCorner;
}
