/// <summary>
/// Wraps a tile source and chooses the per-component table that Measure2 returns. Apply and Reset
/// first move the source, then cache Normalize(), then pick a mode. Mode 0 keeps baseMap, while
/// modes 1 and 2 use ColorConversionFilter.DeriveComponentBits(baseMap, mode). Subclasses supply
/// block creation and Scale.
/// </summary>
internal abstract class ReshapedLayer : ForwardingWrapper, IMeasure, IDimensional, IVector
{
    static readonly string[][] names;

    internal ISurface source;
    /// <summary>
    /// Unset until Apply or Reset runs, so Measure2 needs one of them first.
    /// </summary>
    internal int[] activeMap;
    internal int[] baseMap;

    SignalState signalStates;
    CellGrid2 cellGrid;

    public abstract PixelFormat2 CreateNode(int column, int row, int component, QuadNode node, PixelFormat2 block);

    public abstract int Scale(int component);

    public abstract PixelFormat2 CreateReversed(int column, int row, int component, QuadNode node, PixelFormat2 block);

    internal ReshapedLayer(ISurface decoder, int[] paletteTable, ParameterSet2 context)
        : base(decoder)
    {
        // Requires exactly one table entry per component the decoder reports; any other length
        // throws ArgumentException.
        if (paletteTable.Length != ((IVector)decoder).__n82be57e7f06feaade5be16b1())
        {
            throw new System.ArgumentException();
        }

        this.source = decoder;
        this.baseMap = paletteTable;
        // Both are taken from the context once here and then read on every Apply or Reset.
        this.signalStates = context.Oscillator;
        this.cellGrid = context.aass;
    }

    public virtual int Width() => source.Width();

    public virtual int Height() => source.Height();

    public static string[][] GetNames() => names;

    public virtual int Measure2(int component) => this.activeMap[component];

    public override QuadNode __n62a53631becc854618dcda35(int band, int prgn) => this.source.__n62a53631becc854618dcda35(band, prgn);

    public override void Apply(int tx, int ty)
    {
        ((IVector)source).Apply(tx, ty);

        this.CachedValue = Normalize();

        int component_mode = 0;
        // A row value of 0 keeps the components unchanged, and no cells are checked.
        if ((int)signalStates.GetRowValue(this.CachedValue) == 0)
        {
            component_mode = 0;
        }
        else
        {
            // At most the first three components are checked. All three empty selects mode 1, none
            // empty selects mode 2, and a mix such as two of three throws. A source with fewer
            // than three components can never count 3, so it gets either mode 2 or an exception.
            var counter_max = (((IVector)source).__n82be57e7f06feaade5be16b1() > 3) ? 3 : ((IVector)source).__n82be57e7f06feaade5be16b1();
            var enabled = 0;
            for (var i = 0; i < counter_max; i += 1)
            {
                enabled += (cellGrid.IsEmptyCell(this.CachedValue, i) ? 1 : 0);
            }

            if (enabled == 3)
            {
                component_mode = 1;
            }
            else if (enabled == 0)
            {
                component_mode = 2;
            }
            else
            {
                throw new System.ArgumentException(StringResolver.Decode(-75526737) + CachedValue.ToString());
            }
        }

        switch (component_mode)
        {
            case 0:
                // Mode 0 shares the baseMap array itself rather than a derived copy.
                this.activeMap = this.baseMap;
                break;
            case 1:
                this.activeMap = ColorConversionFilter.DeriveComponentBits(this.baseMap, 1, null);
                break;
            case 2:
                this.activeMap = ColorConversionFilter.DeriveComponentBits(this.baseMap, 2, null);
                break;
            default:
                throw new System.ArgumentException(StringResolver.Decode(-75526786) + CachedValue.ToString());
        }
    }
    public override void Reset()
    {
        ((IVector)source).Reset();

        this.CachedValue = Normalize();

        // Unlike Apply, Reset takes the mode directly from the row value without inspecting cells,
        // and any value outside 0–2 throws.
        switch ((int)signalStates.GetRowValue(this.CachedValue))
        {
            default:
                throw new System.ArgumentException(StringResolver.Decode(-75526786) + CachedValue.ToString());
            case 0:
                this.activeMap = baseMap;
                break;
            case 1:
                this.activeMap = ColorConversionFilter.DeriveComponentBits(this.baseMap, 1, null);
                break;
            case 2:
                this.activeMap = ColorConversionFilter.DeriveComponentBits(this.baseMap, 2, null);
                break;
        }
    }
}
