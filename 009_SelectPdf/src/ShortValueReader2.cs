/// <summary>
/// Reads two bytes and returns −(first − 251)·256 − second − 108; for example, 251 and 0 give −108.
/// </summary>
internal sealed class ShortValueReader2 : ConverterBase2
{
    public override object Read(ValueReader2 reader)
    {
        var first = reader.ReadByte();
        var second = reader.ReadByte();

        var s = (short)(-(first - 251) * 256 - second - 108);

        return s;
    }
}
