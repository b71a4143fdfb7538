/// <summary>
/// Defines a fixed prime-field curve over PrimeFieldElement.Modulus. The coefficients a and b and
/// the order are read from hex text, the cofactor is 1, and coordinate system 2 is the only one it
/// supports. Field elements are PrimeFieldElement values held as uint words, and points are
/// PrimeCurvePoint instances bound to this curve. Random elements are produced through
/// ElementCodec. CreateLookupTable packs the coordinates of a run of points into one uint array,
/// which UintLookupTable keeps with the point count.
/// </summary>
internal sealed class UintCurve : BinaryCurveBase
{
  protected readonly PrimeCurvePoint BasePoint;

  public UintCurve()
    : base(UintCurve.FieldOrder)
  {
    this.BasePoint = new PrimeCurvePoint(this, (FieldElement)null, (FieldElement)null);
    this.CoefficientA = this.CreateFieldElement(new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703271961))));
    this.CoefficientB = this.CreateFieldElement(new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703272040))));
    this.CurveOrder = new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703272094)));
    this.CurveCofactor = BigNumber.One;
    // This must agree with IsSupportedFieldType, which accepts only 2.
    this.CoordinateSystem = 2;
  }

  public static readonly BigNumber FieldOrder = PrimeFieldElement.Modulus;

  private static readonly FieldElement[] AffineZs = new FieldElement[] { new PrimeFieldElement(BigNumber.One) };

  protected override CipherFactory3 CreateCurve()
  {
    return new UintCurve();
  }

  public override bool IsSupportedFieldType(int coord)
  {
    return coord == 2;
  }

  public BigNumber GetFieldOrder()
  {
    return UintCurve.FieldOrder;
  }

  public override FieldElement2 Generator
  {
    get { return this.BasePoint; }
  }

  public override int FieldSize
  {
    // Derived from the modulus rather than stored, so it always matches FieldOrder.
    get { return UintCurve.FieldOrder.GetBitLength(); }
  }

  public override FieldElement CreateFieldElement(BigNumber value)
  {
    return new PrimeFieldElement(value);
  }

  protected internal override FieldElement2 CreateCurvePoint(FieldElement x, FieldElement y, bool withCompression)
  {
    return new PrimeCurvePoint(this, x, y, withCompression);
  }

  protected internal override FieldElement2 CreateCurvePointWithPrecomp(
    FieldElement x,
    FieldElement y,
    FieldElement[] zs,
    bool withCompression)
  {
    return new PrimeCurvePoint(this, x, y, zs, withCompression);
  }

  public override IPageIndex CreateLookupTable(FieldElement2[] points, int off, int len)
  {
    // The array reserves eight entries per point, with x written at i * 8 and y at i * 8 + 4. For
    // len 2 the array has 16 entries.
    uint[] table = new uint[len * 4 * 2];
    int pos = 0;
    for (int index = 0; index < len; ++index)
    {
      FieldElement2 point = points[off + index];
      // The casts require PrimeFieldElement coordinates, otherwise an InvalidCastException is
      // thrown.
      ArrayUtil3.Copy(((PrimeFieldElement)(object)point.GetRawX()).Words, 0, table, pos);
      pos += 4;
      ArrayUtil3.Copy(((PrimeFieldElement)(object)point.GetRawY()).Words, 0, table, pos);
      pos += 4;
    }
    return new UintCurve.UintLookupTable(this, table, len);
  }

  public override FieldElement DecodeFieldElement(RandomSource2 random)
  {
    uint[] x = ArrayUtil3.Create();
    // Fills a fresh word array from the random source. ReadFieldElement differs only in calling
    // FillRandomNonZero.
    ElementCodec.FillRandom(random, x);
    return new PrimeFieldElement(x);
  }

  public override FieldElement ReadFieldElement(RandomSource2 random)
  {
    uint[] x = ArrayUtil3.Create();
    ElementCodec.FillRandomNonZero(random, x);
    return new PrimeFieldElement(x);
  }

  private sealed class UintLookupTable : IndexedSequence
  {
    private readonly UintCurve outer;
    private readonly uint[] table;
    private readonly int size;

    internal UintLookupTable(UintCurve outer, uint[] table, int size)
    {
      this.outer = outer;
      this.table = table;
      this.size = size;
    }
  }
}
