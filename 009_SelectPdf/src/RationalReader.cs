/// <summary>
/// Reads five bytes, discards the first, and returns a boxed int: the truncated quotient of two
/// big-endian 16-bit values, numerator first, then denominator.
/// </summary>
internal sealed class RationalReader : ConverterBase2
{
   public override object Read(ValueReader2 reader)
   {
      reader.ReadByte();
      byte numeratorHigh = reader.ReadByte();
      byte numeratorLow = reader.ReadByte();
      byte denominatorHigh = reader.ReadByte();
      byte denominatorLow = reader.ReadByte();
      int numerator = numeratorHigh << 8 | numeratorLow;
      int denominator = denominatorHigh << 8 | denominatorLow;
      object value = numerator / denominator;
      return value;
   }
}
