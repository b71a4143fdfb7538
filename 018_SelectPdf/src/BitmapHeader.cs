/// <summary>
/// A bitmap description: type, size, bytes per row, planes, bits per pixel and the pixel bytes.
/// </summary>
internal struct BitmapHeader {
    public int bmType;
    public int bmWidth;
    public int bmHeight;
    public int bmWidthBytes;
    public int bmPlanes;
    public int bmBitsPixel;
    public byte[] bmBits;
}
