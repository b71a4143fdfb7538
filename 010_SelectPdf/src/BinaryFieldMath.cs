/// <summary>
/// Multiplies or squares numbers made of two six-word halves into a 24-word result, using the
/// Karatsuba method. The low and high half products are computed, added into the middle words, and
/// then corrected with the product of the half differences. In Square that correction is always
/// subtracted, because a square is never negative.
/// </summary>
internal abstract class BinaryFieldMath
{
  public static void Multiply(uint[] x, uint[] y, uint[] zz)
  {
    GfArithmetic.Mul(x, y, zz);
    GfArithmetic.MulAt(x, 6, y, 6, zz, 12);
    // Folds the high product into the middle and keeps the carries, so that no overflow from the
    // 24-word sum is lost.
    uint c24 = GfArithmetic.AddToEachOther(zz, 6, zz, 12);
    uint c18 = c24 + GfArithmetic.AddTo(zz, 0, zz, 6, 0U);
    c24 += GfArithmetic.AddTo(zz, 18, zz, 12, c18);
    uint[] dx = GfArithmetic.Create();
    uint[] dy = GfArithmetic.Create();
    // The flag is true when exactly one difference is negative. The difference product is then
    // negative, so it is added instead of subtracted.
    bool negative = GfArithmetic.Diff(x, 6, x, 0, dx, 0) != GfArithmetic.Diff(y, 6, y, 0, dy, 0);
    uint[] tt = GfArithmetic.CreateExt();
    GfArithmetic.Mul(dx, dy, tt);
    c24 += (uint)(negative ? (int)BigIntMath.AddTo(12, tt, 0, zz, 6) : BigIntMath.SubFrom(12, tt, 0, zz, 6));
    // Pushes the collected carry into the top words, starting at word 18.
    BigIntMath.AddWordAt(24, c24, zz, 18);
  }

  public static void Square(uint[] x, uint[] zz)
  {
    GfArithmetic.Square(x, zz);
    GfArithmetic.SquareAt(x, 6, zz, 12);
    uint c24 = GfArithmetic.AddToEachOther(zz, 6, zz, 12);
    uint c18 = c24 + GfArithmetic.AddTo(zz, 0, zz, 6, 0U);
    c24 += GfArithmetic.AddTo(zz, 18, zz, 12, c18);
    uint[] dx = GfArithmetic.Create();
    GfArithmetic.Diff(x, 6, x, 0, dx, 0);
    uint[] tt = GfArithmetic.CreateExt();
    GfArithmetic.Square(dx, tt);
    c24 += (uint)BigIntMath.SubFrom(12, tt, 0, zz, 6);
    BigIntMath.AddWordAt(24, c24, zz, 18);
  }
}
