/// <summary>
/// Holds a 16-bit width, a 16-bit height and a 32-bit length. ReadFrom fills them from the reader
/// in the fixed order width, height, length, so the calls must match the stored layout.
/// </summary>
internal sealed class Dimensions2
{
    ushort width; ushort height; uint length;
    public uint GetLength() => this.length;

    public void SetLength(uint value) => this.length = value;

    public ushort GetWidth() => this.width;

    public void SetWidth(ushort value) => this.width = value;

    public ushort GetHeight() => this.height;

    public void SetHeight(ushort value) => this.height = value;

    public void ReadFrom(ByteReader3 reader)
    {
        this.SetWidth(reader.ReadUInt16());
        this.SetHeight(reader.ReadUInt16());
        this.SetLength(reader.ReadUInt32());
    }
}
