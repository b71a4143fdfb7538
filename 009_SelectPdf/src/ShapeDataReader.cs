/// <summary>
/// Reads one component record of a TrueType composite glyph: a flags word, a second 16-bit word,
/// two arguments and an optional scale, which it combines into one affine transform. Read must run
/// before the getters return meaningful values, and it consumes exactly the bytes the flags
/// announce.
/// </summary>
internal sealed class ShapeDataReader
{
    private ushort featureMask;
    private ushort extraMask;
    private AffineMatrix2 transform;

    public ushort GetFeatureMask() => this.featureMask;

    private void SetFeatureMask(ushort value) => this.featureMask = value;

    public ushort GetExtraMask() => this.extraMask;

    private void SetExtraMask(ushort value) => this.extraMask = value;

    public AffineMatrix2 GetTransform() => this.transform;

    private void SetTransform(AffineMatrix2 value) => this.transform = value;

    internal bool HasFeature(byte bit)
    {
        bool isSet = BitUtility.TestBit(this.GetFeatureMask(), bit);
        return isSet;
    }

    public void Read(BinaryPacketReader reader)
    {
        this.SetFeatureMask(reader.ReadUInt16());
        this.SetExtraMask(reader.ReadUInt16());
        int offsetX = 0;
        int offsetY = 0;
        // Bit 0 selects 16-bit arguments instead of 8-bit ones, and bit 1 marks them as x/y
        // offsets; when bit 1 is clear they are still read to keep the stream aligned, but the
        // offsets stay 0.
        if (this.HasFeature(0))
        {
            if (this.HasFeature(1))
            {
                offsetX = reader.ReadInt16();
                offsetY = reader.ReadInt16();
            }
            else
            {
                reader.ReadUInt16();
                reader.ReadUInt16();
            }
        }
        else if (this.HasFeature(1))
        {
            offsetX = reader.ReadSByte();
            offsetY = reader.ReadSByte();
        }
        else
        {
            reader.ReadSByte();
            reader.ReadSByte();
        }

        float scaleX = 1f;
        float scale01 = 0f;
        float scale10 = 0f;
        float scaleY = 1f;
        // Bits 3, 6 and 7 select one uniform scale, separate x and y scales, or a full 2x2 matrix,
        // all read as F2Dot14 values; with none of them set the matrix stays identity.
        if (this.HasFeature(3))
        {
            scaleY = scaleX = reader.ReadF2Dot14();
        }
        else if (this.HasFeature(6))
        {
            scaleX = reader.ReadF2Dot14();
            scaleY = reader.ReadF2Dot14();
        }
        else if (this.HasFeature(7))
        {
            scaleX = reader.ReadF2Dot14();
            scale01 = reader.ReadF2Dot14();
            scale10 = reader.ReadF2Dot14();
            scaleY = reader.ReadF2Dot14();
        }

        // Flags 0x0003 with arguments 10 and -5 give the matrix (1, 0, 0, 1, 10, -5).
        this.SetTransform(new AffineMatrix2(scaleX, scale01, scale10, scaleY, offsetX, offsetY));
    }
}
