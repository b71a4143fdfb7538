/// <summary>
/// Reads two bytes and returns (first − 247) × 256 + second + 108 as a boxed short; for example,
/// 247, 0 gives 108 and 248, 10 gives 374.
/// </summary>
internal sealed class ExtendedMarker : ValidatorBase
{
    public override object Evaluate(ResolvedObject reader)
    {
        object result = null;
        byte second;
        byte first = reader.ReadByte();
        second = reader.ReadByte();
        result = (short)(((int)first - 247) * 256 + (int)second + 108);
        return result;
    }
}
