/// <summary>
/// Fixed parameter set for a binary curve built with base arguments 239, 158, 0 and 0: coefficient
/// A is zero, B is one, the order is decoded from a stored hex string, the cofactor is 4, and only
/// coordinate system 6 is accepted. Elements are WideFieldElement values and points are TermPair
/// instances bound to this object; the point at infinity is created once with null coordinates.
/// CreateLookupTable packs each point's X and Y as four 64-bit words apiece, so 3 points fill 24
/// words, and CloneCurve builds a fresh instance rather than copying state.
/// </summary>
internal sealed class WideCurveParameters
	: BinaryCurveBase2
{
	protected readonly TermPair basePoint;

	public WideCurveParameters()
		: base(239, 158, 0, 0)
	{
		basePoint = new TermPair(this, null, null);
        curveA = FromBigInteger(BigNumber.Zero);
        curveB = FromBigInteger(BigNumber.One);
        curveOrder = new BigNumber(1, HexCodec.DecodeText(StringTable.GetString(-1703231245)));
        curveCofactor = BigNumber.ValueOf(4);
        coordinateSystem = 6;
    }

	private static readonly FieldElement[] oneElements = new FieldElement[]
	{
		new WideFieldElement(BigNumber.One),
	};

    protected override CipherFactory3 CloneCurve()
	{
		return new WideCurveParameters();
	}

	public override bool SupportsCoordinateSystem(int coord)
	{
		switch (coord)
		{
		case 6:
			return true;
		default:
			return false;
		}
	}

    protected override IPathApplier CreateDefaultMultiplier() { return new ScalarMultiplier(); }

	public override FieldElement2 GetInfinity()
	{
		return basePoint;
	}

	public override int FieldSize() { return 239; }

    public override FieldElement FromBigInteger(BigNumber value)
	{
		return new WideFieldElement(value);
	}

	protected internal override FieldElement2 CreateRawPoint(FieldElement x, FieldElement y, bool withCompression)
	{
		return new TermPair(this, x, y, withCompression);
	}

	protected internal override FieldElement2 CreateRawPoint(FieldElement x, FieldElement y, FieldElement[] zs, bool withCompression)
	{
		return new TermPair(this, x, y, zs, withCompression);
	}

	public override bool IsKoblitz() { return true; }

    public int GetOrder() { return 239; }

    public bool IsCofactorOne() { return true; }

    public int GetCofactor() { return 158; }

    public int GetSeed() { return 0; }

    public int GetNonce() { return 0; }

    public override IPageIndex CreateLookupTable(FieldElement2[] points, int offset, int length)
	{
		ulong[] table = new ulong[length * 4 * 2];

		int position = 0;
		for (int i = 0; i < length; ++i)
		{
			FieldElement2 point = points[offset + i];
			FieldElementFactory.Copy64(((WideFieldElement)point.GetX()).Words, 0, table, position);
			position += 4;
			FieldElementFactory.Copy64(((WideFieldElement)point.GetY()).Words, 0, table, position);
			position += 4;
		}

		return new PrecomputedTable(this, table, length);
	}

	private sealed class PrecomputedTable
		: IndexedSequence
	{
		private readonly WideCurveParameters	outer;
		private readonly ulong[]	table;
		private readonly int		size;

		internal PrecomputedTable(
			WideCurveParameters		outer,
			ulong[]	table,
			int		size)
		{
			this.outer	= outer;
			this.table	= table;
			this.size	= size;
		}
	}
}
