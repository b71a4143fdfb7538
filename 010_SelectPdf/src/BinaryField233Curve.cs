/// <summary>
/// Defines a curve over a binary field of degree 233, passing 233 and 74 to the base and fixing its
/// remaining constants in the constructor. It creates field elements and points of its own types
/// and accepts only coordinate system 6. It can also pack a run of points into one flat ulong table
/// for later indexed lookup.
/// </summary>
internal sealed class BinaryField233Curve : BinaryCurveBase2
{
    protected readonly avo Core;

    public BinaryField233Curve()
        : base(233, 74, 0, 0)
    {
        Core = new avo(this, null, null);
        // Both coefficients go through fmk(BigNumber), so they are stored as this curve's own
        // element type; Core, built just above with null coordinates, is what fml returns.
        yfj = fmk(BigNumber.jik);
        yfk = fmk(BigNumber.jil);
        yfl = new BigNumber(1, HexCodec.DecodeText(StringTable.qdu(-1703230837)));
        yfm = BigNumber.jjj(4L);
        yfn = 6;
    }

    private static readonly FieldElement[] unitElements = new FieldElement[1] { new cze(BigNumber.jil) };

    protected override CipherFactory3 fmj()
    {
        return new BinaryField233Curve();
    }

    public override bool fmk(int coordinateSystem)
    {
        if (coordinateSystem == 6)
        {
            return true;
        }
        return false;
    }

    protected override IPathApplier gfo()
    {
        return new ScalarMultiplier();
    }

    public override int fmm()
    {
        return 233;
    }

    public override FieldElement fmk(BigNumber value)
    {
        cze element = new cze(value);
        return element;
    }

    protected internal override FieldElement2 fmk(FieldElement x, FieldElement y, bool compressed)
    {
        avo point = new avo(this, x, y, compressed);
        return point;
    }

    protected internal override FieldElement2 fmk(FieldElement x, FieldElement y, FieldElement[] zs, bool compressed)
    {
        avo point = new avo(this, x, y, zs, compressed);
        return point;
    }

    public override FieldElement2 fml()
    {
        return Core;
    }

    public override bool fmn()
    {
        return true;
    }

    public int GetFieldDegree()
    {
        return 233;
    }

    public bool IsCharacteristicTwo()
    {
        return true;
    }

    public int GetSecondCoefficient()
    {
        return 74;
    }

    public int GetCurveA()
    {
        return 0;
    }

    public int GetCurveB()
    {
        return 0;
    }

    public override IPageIndex fmk(FieldElement2[] points, int offset, int count)
    {
        // Each point takes 8 ulongs, 4 for x and 4 for y, since a 233-bit element fits in four
        // 64-bit words (256 bits); for count 3 the table holds 24 ulongs.
        ulong[] table = new ulong[count * 4 * 2];
        int position = 0;
        for (int index = 0; index < count; index++)
        {
            FieldElement2 point = points[offset + index];
            // The casts to cze require every point's coordinates to be this curve's element type,
            // otherwise an InvalidCastException is thrown.
            FieldElementFactory.otj(((cze)point.rxa()).yvs, 0, table, position);
            position += 4;
            FieldElementFactory.otj(((cze)point.rxb()).yvs, 0, table, position);
            position += 4;
        }
        return new PrecomputedTable(this, table, count);
    }

    private sealed class PrecomputedTable : IndexedSequence
    {
        private readonly BinaryField233Curve curve;
        private readonly ulong[] table;
        private readonly int count;

        internal PrecomputedTable(BinaryField233Curve curve, ulong[] table, int count)
        {
            this.curve = curve;
            this.table = table;
            this.count = count;
        }
    }
}
