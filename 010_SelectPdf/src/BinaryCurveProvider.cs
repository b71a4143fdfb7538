/// <summary>
/// Defines an elliptic curve over a binary field of degree 409 with a single reduction term at 87
/// (k2 and k3 are 0), with A = 0, B = 1, cofactor 4 and coordinate system 6, and creates its field
/// elements and points. CreateLookupTable flattens the coordinates of a run of points into one
/// ulong array wrapped by PrecomputedTable.
/// </summary>
internal sealed class BinaryCurveProvider : BinaryCurveBase2
{
	protected readonly BinaryPoint Generator;

	public BinaryCurveProvider() : base(409, 87, 0, 0)
	{
		// A point with null coordinates is created once and returned by Infinity.
		this.Generator = new BinaryPoint(this, null, null);

		this.A = this.CreatePoint(BigNumber.Zero);
		this.B = this.CreatePoint(BigNumber.One);
		// The order is decoded from a hex string and taken as a positive number.
		this.Order = new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703229995)));
		this.Cofactor = BigNumber.ValueOf(4L);
		this.CoordinateSystem = 6;
	}

	private static readonly FieldElement[] affineZs = new FieldElement[]{new BinaryFieldElement(BigNumber.One)};

	protected override CipherFactory3 CreateInstance()
	{
		return new BinaryCurveProvider();
	}

	/// <summary>
	/// Only coordinate system 6, the one set in the constructor, is reported as supported.
	/// </summary>
	public override bool IsSupportedDegree(int index)
	{
		switch(index)
		{
			case 6:
				return true;
			default:
				return false;
		}
	}

	protected override IPathApplier CreateDefaultMultiplier()
	{
		return new ScalarMultiplier();
	}

	public override FieldElement2 Infinity()
	{
		return this.Generator;
	}

	public override int FieldSize()
	{
		return 409;
	}

	public override FieldElement CreatePoint(BigNumber oid)
	{
		return new BinaryFieldElement(oid);
	}

	protected internal override FieldElement2 CreateRawPoint(FieldElement rxx, FieldElement rxy, bool rxz)
	{
		return new BinaryPoint(this, rxx, rxy, rxz);
	}

	protected internal override FieldElement2 CreateProjectivePoint(FieldElement rxx, FieldElement rxy, FieldElement[] values, bool rya)
	{
		return new BinaryPoint(this, rxx, rxy, values, rya);
	}

	public override bool SupportsPrecomputation()
	{
		return true;
	}

	public int GetDegree()
	{
		return 409;
	}

	public bool IsNormalBasis()
	{
		return true;
	}

	public int GetK1()
	{
		return 87;
	}

	public int GetK2()
	{
		return 0;
	}

	public int GetK3()
	{
		return 0;
	}

	public override IPageIndex CreateLookupTable(FieldElement2[] cids, int offset, int count)
	{
		// Each point takes 14 words, 7 for x and then 7 for y, since 409 bits need seven 64-bit
		// words; for count 3 the array has 42 words, and point i starts at 14 * i.
		ulong[] m7 = new ulong[count * 7 * 2];
		int j = 0;
		for(int i = 0; i < count; i++)
		{
			FieldElement2 m = cids[offset + i];
			// The casts require every point in the range to use BinaryFieldElement coordinates.
			NatMath64.Copy(((BinaryFieldElement)m.GetRawX()).Words, 0, m7, j);
			j += 7;
			NatMath64.Copy(((BinaryFieldElement)m.GetRawY()).Words, 0, m7, j);
			j += 7;
		}
		return new BinaryCurveProvider.PrecomputedTable(this, m7, count);
	}

	private sealed class PrecomputedTable : IndexedSequence
	{
		private readonly BinaryCurveProvider curve;
		private readonly ulong[] table;
		private readonly int size;

		internal PrecomputedTable(BinaryCurveProvider curve, ulong[] table, int size)
		{
			this.curve = curve;
			this.table = table;
			this.size = size;
		}
	}
}
