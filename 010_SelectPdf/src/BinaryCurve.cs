/// <summary>
/// Defines one fixed curve whose coefficients and order are decoded from hex strings in the string
/// table, with cofactor one and coordinate system 2. Field elements are stored as 17 32-bit words.
/// Points are built through CreatePoint and CreateProjectivePoint, and CreatePrecomputation packs
/// their raw coordinate words into one flat table. Random elements come from P521FieldOps filling a
/// fresh 17-word buffer.
/// </summary>
internal sealed class BinaryCurve : BinaryCurveBase {
    protected readonly BinaryPoint InfinityPoint;
    public static readonly BigNumber BaseField = BinaryFieldElement2.FieldSize;
    private static readonly FieldElement[] unitElements = new FieldElement[] { new BinaryFieldElement2(BigNumber.One) };
    public BinaryCurve()
        : base(BaseField) {
        // The point at infinity has null coordinates; it is built once and returned by every
        // GetInfinityPoint call.
        InfinityPoint = new BinaryPoint(this, null, null);
        CoefficientA = CreateElement(new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703225811))));
        CoefficientB = CreateElement(new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703225867))));
        Order = new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703226061)));
        Cofactor = BigNumber.One;
        CoordinateSystem = 2;
    }

    protected override CipherFactory3 CreateCurve() {
        return new BinaryCurve();
    }

    public override bool IsSupportedDimension(int dimension) {
        int value = dimension;
        // Only 2 is accepted, the coordinate system set in the constructor.
        if (value != 2) {
            return false;
        }

        return true;
    }

    public BigNumber GetBaseField() {
        return BaseField;
    }

    public override FieldElement2 GetInfinityPoint() {
        BinaryCurve curve = this;
        BinaryPoint point = curve.InfinityPoint;
        return point;
    }

    public override int GetDimension() {
        // Reports the bit length of the field size as the dimension.
        return BaseField.GetBitLength();
    }

    public override FieldElement CreateElement(BigNumber number) {
        BigNumber value = number;
        BinaryFieldElement2 element = new BinaryFieldElement2(value);
        return element;
    }

    protected internal override FieldElement2 CreatePoint(FieldElement x, FieldElement y, bool compressed) {
        BinaryCurve curve = this;
        FieldElement xCoord = x;
        FieldElement yCoord = y;
        BinaryPoint point = new BinaryPoint(curve, xCoord, yCoord, compressed);
        return point;
    }

    protected internal override FieldElement2 CreateProjectivePoint(FieldElement x, FieldElement y, FieldElement[] zs, bool compressed) {
        BinaryCurve curve = this;
        FieldElement xCoord = x;
        FieldElement yCoord = y;
        BinaryPoint point = new BinaryPoint(curve, xCoord, yCoord, zs, compressed);
        return point;
    }

    public override IPageIndex CreatePrecomputation(FieldElement2[] points, int offset, int count) {
        // Each point takes 34 words, x then y. For example, count 3 gives 102 words, with point
        // i's x at 34i and its y at 34i+17.
        uint[] table = new uint[count * 17 * 2];
        int position = 0;
        for (int index = 0; index < count; index++) {
            FieldElement2 point = points[offset + index];
            // The casts require every point's coordinates to be BinaryFieldElement2 instances; any
            // other type throws InvalidCastException.
            BigIntMath.Copy(17, ((BinaryFieldElement2)point.GetXCoord()).Words, 0, table, position);
            position += 17;
            BigIntMath.Copy(17, ((BinaryFieldElement2)point.GetYCoord()).Words, 0, table, position);
            position += 17;
        }

        return new PrecomputedTable(this, table, count);
    }

    public override FieldElement DecodeElement(RandomSource2 random) {
        uint[] words = BigIntMath.Create(17);
        // Fills a fresh 17-word buffer with a random field element drawn from the given source.
        P521FieldOps.RandomElement(random, words);
        return new BinaryFieldElement2(words);
    }

    public override FieldElement DecodeElementReversed(RandomSource2 random) {
        uint[] words = BigIntMath.Create(17);
        // Same as DecodeElement, except the element drawn is non-zero.
        P521FieldOps.RandomNonZeroElement(random, words);
        return new BinaryFieldElement2(words);
    }

    /// <summary>
    /// Holds the packed coordinate table, the curve it came from and the point count.
    /// </summary>
    private sealed class PrecomputedTable : IndexedSequence {
        private readonly BinaryCurve outer;
        private readonly uint[] table;
        private readonly int count;
        internal PrecomputedTable(BinaryCurve outer, uint[] table, int count) {
            this.outer = outer;
            this.table = table;
            this.count = count;
        }
    }
}
