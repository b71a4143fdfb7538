/// <summary>
/// Defines a binary curve through BinaryCurveBase2 with parameters 409, 87, 0 and 0, using aps for
/// field elements and cfc for points. The constructor sets the curve constants, two of them from
/// hex text, and creates the point at infinity once. The factory methods build aps and cfc objects
/// tied to this instance.
/// </summary>
sealed class CoverageCatalog : BinaryCurveBase2
{
    /// <summary>
    /// Built with null coordinates; fml() returns this same instance every time.
    /// </summary>
    protected readonly cfc infinity;
    public CoverageCatalog() : base(409, 87, 0, 0)
    {
        infinity = new cfc(this, null, null);
        yfj = fmk(BigNumber.jil);
        yfk = fmk(new BigNumber(1, HexCodec.DecodeText(StringTable.qdu(-1703230325))));
        yfl = new BigNumber(1, HexCodec.DecodeText(StringTable.qdu(-1703230443)));
        yfm = BigNumber.jim;
        yfn = 6;
    }
    private static readonly FieldElement[] unitElements = new FieldElement[]{new aps(BigNumber.jil)};
    protected override CipherFactory3 fmj()
    {
        return new CoverageCatalog();
    }
    /// <summary>
    /// Only mode 6 is supported, the same value the constructor stores in yfn.
    /// </summary>
    public override bool fmk(int mode)
    {
        switch (mode)
        {
            case 6:
                return true;
            default:
                return false;
        }
    }
    public override FieldElement2 fml()
    {
        return infinity;
    }
    public override int fmm()
    {
        return 409;
    }
    public override FieldElement fmk(BigNumber value)
    {
        return new aps(value);
    }
    protected internal override FieldElement2 fmk(FieldElement x, FieldElement y, bool withCompression)
    {
        return new cfc(this, x, y, withCompression);
    }
    protected internal override FieldElement2 fmk(FieldElement x, FieldElement y, FieldElement[] zs, bool withCompression)
    {
        return new cfc(this, x, y, zs, withCompression);
    }
    public override bool fmn()
    {
        return false;
    }
    public int GetMajorCode()
    {
        return 409;
    }
    public bool IsSupported()
    {
        return true;
    }
    public int GetMinorCode()
    {
        return 87;
    }
    public int GetReserved1()
    {
        return 0;
    }
    public int GetReserved2()
    {
        return 0;
    }
    /// <summary>
    /// Each point takes 14 words: x in the first 7 and y in the next 7. Three points fill 42 words,
    /// and point i starts at word 14 * i. The casts require every coordinate to be an aps.
    /// </summary>
    public override IPageIndex fmk(FieldElement2[] points, int offset, int length)
    {
        ulong[] table = new ulong[length * 7 * 2];
        int position = 0;
        for (int i = 0;i < length;i++)
        {
            FieldElement2 point = points[offset + i];
            dlk.abri(((aps)point.rxa()).nhd, 0, table, position);
            position += 7;
            dlk.abri(((aps)point.rxb()).nhd, 0, table, position);
            position += 7;
        }

        return new CoverageCatalog.PackedDataSet(this, table, length);
    }

    sealed class PackedDataSet : IndexedSequence
    {
        private readonly CoverageCatalog owner;
        private readonly ulong[] table;
        private readonly int count;
        internal PackedDataSet(CoverageCatalog owner, ulong[] table, int count)
        {
            this.owner = owner;
            this.table = table;
            this.count = count;
        }
    }
}
