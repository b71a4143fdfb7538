/// <summary>
/// Reads one byte minus 139 as an sbyte, so byte 139 yields 0.
/// </summary>
internal sealed class SByteReader : ConverterBase2
{
    public override object Read(ValueReader2 reader)
    {
        return (sbyte)(reader.ReadByte() - 139);
    }
}
