/// <summary>
/// Defines an elliptic curve over the prime field whose modulus is PrimeFieldElement.Modulus, and
/// creates its field elements and points. A, B and the order are decoded from hex strings, the
/// cofactor is 1 and the coordinate system is 2. CreateLookupTable flattens point coordinates into
/// one uint array for PrecomputedTable. The decode methods fill a fresh NatMath32 buffer from a
/// source, in full or in compressed form.
/// </summary>
internal sealed class PrimeCurveProvider : BinaryCurveBase
{
	protected readonly PrimePoint Generator;

	/// <summary>
	/// DefaultField is static, so it is initialized before the constructor passes it to the base.
	/// </summary>
	public PrimeCurveProvider() : base(PrimeCurveProvider.DefaultField)
	{
		this.Generator = new PrimePoint(this, null, null);

		this.A = this.CreatePoint(new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703270889))));
		this.B = this.CreatePoint(new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703270976))));
		this.Order = new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703271006)));
		this.Cofactor = BigNumber.One;
		this.CoordinateSystem = 2;
	}

	public static readonly BigNumber DefaultField = PrimeFieldElement.Modulus;

	private static readonly FieldElement[] affineZs = new FieldElement[]{new PrimeFieldElement(BigNumber.One)};

	protected override CipherFactory3 CreateInstance()
	{
		return new PrimeCurveProvider();
	}

	/// <summary>
	/// Only coordinate system 2, the one set in the constructor, is reported as supported.
	/// </summary>
	public override bool IsSupportedDegree(int index)
	{
		switch(index)
		{
			case 2:
				return true;
		}
		return false;
	}

	public BigNumber GetField()
	{
		return PrimeCurveProvider.DefaultField;
	}

	public override FieldElement2 Infinity()
	{
		return this.Generator;
	}

	public override int FieldSize()
	{
		// The field size is the bit length of the modulus.
		return PrimeCurveProvider.DefaultField.BitLength();
	}

	public override FieldElement CreatePoint(BigNumber oid)
	{
		return new PrimeFieldElement(oid);
	}

	protected internal override FieldElement2 CreateRawPoint(FieldElement rxx, FieldElement rxy, bool rxz)
	{
		return new PrimePoint(this, rxx, rxy, rxz);
	}

	protected internal override FieldElement2 CreateProjectivePoint(FieldElement rxx, FieldElement rxy, FieldElement[] values, bool rya)
	{
		return new PrimePoint(this, rxx, rxy, values, rya);
	}

	public override IPageIndex CreateLookupTable(FieldElement2[] cids, int offset, int count)
	{
		// Each point takes 10 words, 5 for x and then 5 for y; for count 4 the array has 40 words,
		// and point i starts at 10 * i.
		uint[] m6 = new uint[count * 5 * 2];
		int j = 0;
		for(int i = 0; i < count; i++)
		{
			FieldElement2 m = cids[offset + i];
			// The casts require every point in the range to use PrimeFieldElement coordinates.
			NatMath32.Copy(((PrimeFieldElement)m.GetRawX()).Words, 0, m6, j);
			j += 5;
			NatMath32.Copy(((PrimeFieldElement)m.GetRawY()).Words, 0, m6, j);
			j += 5;
		}
		return new PrimeCurveProvider.PrecomputedTable(this, m6, count);
	}

	public override FieldElement DecodePoint(RandomSource2 rxx)
	{
		uint[] sgn = NatMath32.Create();
		PointDecoder.Decode(rxx, sgn);
		return new PrimeFieldElement(sgn);
	}

	public override FieldElement DecodePointCompressed(RandomSource2 rxx)
	{
		uint[] sgn = NatMath32.Create();
		// Unlike DecodePoint, this reads the source in compressed form, but the result is still a
		// field element built from the filled buffer.
		PointDecoder.DecodeCompressed(rxx, sgn);
		return new PrimeFieldElement(sgn);
	}

	private sealed class PrecomputedTable : IndexedSequence
	{
		private readonly PrimeCurveProvider curve;
		private readonly uint[] table;
		private readonly int size;

		internal PrecomputedTable(PrimeCurveProvider curve, uint[] table, int size)
		{
			this.curve = curve;
			this.table = table;
			this.size = size;
		}
	}
}
