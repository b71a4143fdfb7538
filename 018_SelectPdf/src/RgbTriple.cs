/// <summary>
/// One colour stored as bytes in blue, green, red order.
/// </summary>
internal struct RgbTriple {
    public byte Blue;
    public byte Green;
    public byte Red;
}
