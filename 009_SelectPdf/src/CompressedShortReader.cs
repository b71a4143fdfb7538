/// <summary>
/// Combines two read bytes as (b−247)·256+b2+108, so bytes 247, 0 yield 108.
/// </summary>
internal sealed class CompressedShortReader : ConverterBase2
{
    public override object Read(ValueReader2 reader)
    {
        byte b = reader.ReadByte();
        byte b2 = reader.ReadByte();
        return (short)((b - 247) * 256 + b2 + 108);
    }
}
