/// <summary>
/// Skips one leading byte, then packs the next four bytes most significant first into a boxed int;
/// for example, 00 00 01 02 gives 258.
/// </summary>
internal sealed class BigEndianInt32Reader : ConverterBase2
{
    public override object Read(ValueReader2 reader)
    {
        reader.ReadByte();
        byte byte0 = reader.ReadByte();
        byte byte1 = reader.ReadByte();
        byte byte2 = reader.ReadByte();
        byte byte3 = reader.ReadByte();
        object value = byte0 << 24 | byte1 << 16 | byte2 << 8 | byte3;
        return value;
    }
}
