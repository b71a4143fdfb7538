/*
 * Fixed curve parameter set built on BinaryCurveBase over NarrowFieldElement: coefficients A and B
 * and the order come from stored hex strings, the cofactor is one, and only coordinate system 2 is
 * accepted. Points are NarrowPoint instances bound to this object, and CreateLookupTable and the
 * random element helpers work on 32-bit word arrays.
 */
using System;

internal sealed class NarrowCurveParameters
	: BinaryCurveBase
{
	protected readonly NarrowPoint curvePoints;

	public NarrowCurveParameters()
		: base(DefaultCurve)
	{
		// A point with null coordinates, made once per instance and returned by GetInfinity.
		curvePoints = new NarrowPoint(this, null, null);
		curveA = FromBigInteger(new BigNumber(1, HexCodec.DecodeText(StringTable.GetString(-1703272963))));
		curveB = FromBigInteger(new BigNumber(1, HexCodec.DecodeText(StringTable.GetString(-1703273034))));
		curveOrder = new BigNumber(1, HexCodec.DecodeText(StringTable.GetString(-1703273201)));
		curveCofactor = BigNumber.One;
		coordinateSystem = 2;
	}

	public static readonly BigNumber DefaultCurve = NarrowFieldElement.Modulus;

	private static readonly FieldElement[] oneElements = new FieldElement[]
	{
		new NarrowFieldElement(BigNumber.One),
	};

    protected override CipherFactory3 CloneCurve()
	{
		return new NarrowCurveParameters();
	}

	public override bool SupportsCoordinateSystem(int coord)
	{
		switch (coord)
		{
		case 2:
			return true;
		default:
			return false;
		}
	}

    public BigNumber GetDefaultCurve() { return DefaultCurve; }

	public override FieldElement2 GetInfinity()
	{
		return curvePoints;
	}

	/// <summary>
	/// The field size is the bit length of the modulus, not a fixed constant.
	/// </summary>
	public override int FieldSize() { return DefaultCurve.BitLength(); }

    public override FieldElement FromBigInteger(BigNumber value)
	{
		return new NarrowFieldElement(value);
	}

	protected internal override FieldElement2 CreateRawPoint(FieldElement x, FieldElement y, bool withCompression)
	{
		return new NarrowPoint(this, x, y, withCompression);
	}

	protected internal override FieldElement2 CreateRawPoint(FieldElement x, FieldElement y, FieldElement[] zs, bool withCompression)
	{
		return new NarrowPoint(this, x, y, zs, withCompression);
	}

	public override IPageIndex CreateLookupTable(FieldElement2[] points, int offset, int length)
	{
		// Each point takes 16 words, eight for X and eight for Y, so 3 points fill 48 words, and
		// the Y of point i starts at 16i+8.
		uint[] table = new uint[length * 8 * 2];

		int position = 0;
		for (int i = 0; i < length; ++i)
		{
			FieldElement2 point = points[offset + i];
			FieldElementFactory.Copy32(((NarrowFieldElement)point.GetX()).Words, 0, table, position);
			position += 8;
			FieldElementFactory.Copy32(((NarrowFieldElement)point.GetY()).Words, 0, table, position);
			position += 8;
		}

		return new NarrowPrecomputedTable(this, table, length);
	}

	public override FieldElement RandomElement(RandomSource2 random)
    {
		uint[] words = FieldElementFactory.Create();
		NarrowFieldMath.Random(random, words);
		return new NarrowFieldElement(words);
    }

	/// <summary>
	/// Uses the same word layout as RandomElement, but the words are filled by
	/// NarrowFieldMath.RandomNonZero instead of Random.
	/// </summary>
	public override FieldElement RandomNonZeroElement(RandomSource2 random)
    {
		uint[] words = FieldElementFactory.Create();
		NarrowFieldMath.RandomNonZero(random, words);
		return new NarrowFieldElement(words);
    }

	private sealed class NarrowPrecomputedTable
		: IndexedSequence
	{
		private readonly NarrowCurveParameters	outer;
		private readonly uint[] table;
		private readonly int	size;

		internal NarrowPrecomputedTable(
			NarrowCurveParameters		outer,
			uint[]	table,
			int		size)
		{
			this.outer	= outer;
			this.table	= table;
			this.size	= size;
		}
	}
}
