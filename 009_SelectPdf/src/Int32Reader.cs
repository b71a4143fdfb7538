/*
 * Skips one leading byte, then returns the next four as a big-endian int, boxed.
 */
#nullable enable
internal sealed class Int32Reader : ValidatorBase
{
  public override object Evaluate(ResolvedObject value)
  {
    value.ReadByte();
    byte num1 = value.ReadByte();
    byte num2 = value.ReadByte();
    byte num3 = value.ReadByte();
    byte num4 = value.ReadByte();
    // For example, bytes 12 34 56 78 give 0x12345678, and a first byte of 0x80 or more gives a
    // negative int.
    return num1 << 24 | num2 << 16 | num3 << 8 | num4;
  }
}
