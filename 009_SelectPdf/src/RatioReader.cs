/// <summary>
/// Skips one byte, then reads two big-endian 16-bit values and returns their integer quotient, or
/// the numerator when the denominator is zero; bytes 00 0A 00 04 after the skip give 2.
/// </summary>
internal sealed class RatioReader : ValidatorBase
{
    public override object Evaluate(ResolvedObject reader)
    {
        reader.ReadByte();
        byte numeratorHigh = reader.ReadByte();
        byte numeratorLow = reader.ReadByte();
        byte denominatorHigh = reader.ReadByte();
        byte denominatorLow = reader.ReadByte();
        int numerator = (numeratorHigh << 8) | numeratorLow;
        int denominator = (denominatorHigh << 8) | denominatorLow;
        object result;
        result = denominator == 0 ? numerator : numerator / denominator;
        return result;
    }
}
