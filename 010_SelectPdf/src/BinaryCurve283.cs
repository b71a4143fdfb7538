/// <summary>
/// Defines a fixed binary-field curve of degree 283 with reduction exponents 5, 7 and 12,
/// coefficients a = 0 and b = 1, and cofactor 4. Coordinate system 6 is the only one it supports.
/// Field elements are BinaryFieldElement3 values whose Words are copied five 64-bit entries at a
/// time, and points are CurvePoint2 instances bound to this curve. CreateLookupTable flattens a run
/// of points into one ulong array, which PrecompTable keeps together with the point count.
/// </summary>
internal sealed class BinaryCurve283 : BinaryCurveBase2
{
  protected readonly CurvePoint2 BasePoint;

  public BinaryCurve283()
    : base(283, 5, 7, 12)
  {
    // The generator is created with null coordinates and returned as is by Generator.
    this.BasePoint = new CurvePoint2(this, (FieldElement)null, (FieldElement)null);
    this.CoefficientA = this.CreateFieldElement(BigNumber.Zero);
    this.CoefficientB = this.CreateFieldElement(BigNumber.One);
    this.CurveOrder = new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703231433)));
    this.CurveCofactor = BigNumber.ValueOf(4L);
    // This must agree with IsSupportedFieldType, which accepts only 6.
    this.CoordinateSystem = 6;
  }

  private static readonly FieldElement[] AffineZs = new FieldElement[] { new BinaryFieldElement3(BigNumber.One) };

  protected override CipherFactory3 CreateCurve()
  {
    return new BinaryCurve283();
  }

  public override bool IsSupportedFieldType(int coord)
  {
    return coord == 6;
  }

  protected override IPathApplier CreateMultiplier()
  {
    return new ScalarMultiplier();
  }

  public override FieldElement2 Generator
  {
    get { return this.BasePoint; }
  }

  public override int FieldSize
  {
    get { return 283; }
  }

  public override FieldElement CreateFieldElement(BigNumber value)
  {
    return new BinaryFieldElement3(value);
  }

  protected internal override FieldElement2 CreateCurvePoint(FieldElement x, FieldElement y, bool withCompression)
  {
    return new CurvePoint2(this, x, y, withCompression);
  }

  protected internal override FieldElement2 CreateCurvePointWithPrecomp(
    FieldElement x,
    FieldElement y,
    FieldElement[] zs,
    bool withCompression)
  {
    return new CurvePoint2(this, x, y, zs, withCompression);
  }

  public override bool IsBinaryField
  {
    get { return true; }
  }

  public int GetFieldDegree()
  {
    return 283;
  }

  public bool HasTrivialCofactor()
  {
    // Returns false, consistent with the cofactor of 4 set in the constructor.
    return false;
  }

  public int GetReductionExponent1()
  {
    return 5;
  }

  public int GetReductionExponent2()
  {
    return 7;
  }

  public int GetReductionExponent3()
  {
    return 12;
  }

  public override IPageIndex CreateLookupTable(FieldElement2[] points, int off, int len)
  {
    // Each point takes ten entries: five for x, then five for y. For len 3 the array has 30
    // entries, and point i starts at i * 10.
    ulong[] table = new ulong[len * 5 * 2];
    int pos = 0;
    for (int index = 0; index < len; ++index)
    {
      FieldElement2 point = points[off + index];
      // The casts require both coordinates to be BinaryFieldElement3, otherwise an
      // InvalidCastException is thrown.
      LongArrayUtil.Copy(((BinaryFieldElement3)(object)point.GetRawX()).Words, 0, table, pos);
      pos += 5;
      LongArrayUtil.Copy(((BinaryFieldElement3)(object)point.GetRawY()).Words, 0, table, pos);
      pos += 5;
    }
    return new BinaryCurve283.PrecompTable(this, table, len);
  }

  private sealed class PrecompTable : IndexedSequence
  {
    private readonly BinaryCurve283 outer;
    private readonly ulong[] table;
    private readonly int size;

    internal PrecompTable(BinaryCurve283 outer, ulong[] table, int size)
    {
      this.outer = outer;
      this.table = table;
      this.size = size;
    }
  }
}
