/*
 * Defines one fixed curve over a binary field. The constructor passes fixed parameters to
 * BinaryCurveBase2, fills curveA, curveB and the order from stored hex strings, and sets the
 * cofactor to 2. Points and field elements are made only through the overrides here, so every
 * point for this curve is a CurvePoint over BinaryFieldElement values. CreateTable flattens a run
 * of points into one word array for PrecomputedTable.
 */
using System;

internal sealed class CurveGroup
    : BinaryCurveBase2
{
    protected readonly CurvePoint Context;
    public CurveGroup()
        : base(113, 9, 0, 0)
    {
        // Built with null coordinates before anything else, and returned by Host().
        Context = new CurvePoint(this, null, null);
        curveA = MakeBlock(new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703224408))));
        curveB = MakeBlock(new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703224509))));
        order = new BigNumber(1, HexCodec.DecodeText(StringTable.Get(-1703224553)));
        cofactor = BigNumber.Two;
        // ValidateMode accepts only 6, so this value and ValidateMode must change together.
        coordinateSystem = 6;
    }

    protected override CipherFactory3 CreateNew()
    {
        return new CurveGroup();
    }

    public override bool ValidateMode(int mode)
    {
        return mode == 6;
    }
    [System.Runtime.CompilerServices.SpecialName]
    public override FieldElement2 Host()
    {
        return Context;
    }
    [System.Runtime.CompilerServices.SpecialName]
    public override int Identifier()
    {
        return 113;
    }
    public override FieldElement MakeBlock(BigNumber value)
    {
        return new BinaryFieldElement(value);
    }
    protected internal override FieldElement2 MakePair(FieldElement x, FieldElement y, bool compressed)
    {
        return new CurvePoint(this, x, y, compressed);
    }
    protected internal override FieldElement2 MakeGroup(FieldElement x, FieldElement y, FieldElement[] extra, bool compressed)
    {
        return new CurvePoint(this, x, y, extra, compressed);
    }
    [System.Runtime.CompilerServices.SpecialName]
    public override bool UsesFallback()
    {
        return false;
    }
    public int Rows()
    {
        return 113;
    }
    public bool IsEnabled()
    {
        return true;
    }
    public int Columns()
    {
        return 9;
    }
    public int Offset()
    {
        return 0;
    }
    public int Padding()
    {
        return 0;
    }
    public override IPageIndex CreateTable(FieldElement2[] points, int offset, int length)
    {
        // Each point takes four words: two for x, then two for y, since position advances by two
        // per coordinate. For length 3 the array holds 12 words, and point i starts at word 4*i.
        ulong[] table = new ulong[length * 2 * 2];
        int position = 0;
        for (int i = 0; i < length; ++i)
        {
            // The casts below only hold for coordinates made by MakeBlock. A point whose
            // coordinates are another element type throws InvalidCastException.
            FieldElement2 point = points[offset + i];
            ArrayUtil3.CopyTo(((BinaryFieldElement)point.GetRawX()).words, 0, table, position);
            position += 2;
            ArrayUtil3.CopyTo(((BinaryFieldElement)point.GetRawY()).words, 0, table, position);
            position += 2;
        }
        return new PrecomputedTable(this, table, length);
    }

    /// <summary>
    /// Keeps only the owning curve, the flat word array and the point count that CreateTable passes
    /// in.
    /// </summary>
    private sealed class PrecomputedTable
        : IndexedSequence
    {
        private readonly CurveGroup owner;
        private readonly ulong[] table;
        private readonly int count;
        internal PrecomputedTable(CurveGroup owner, ulong[] table, int count)
        {
            this.owner = owner;
            this.table = table;
            this.count = count;
        }
    }
}
