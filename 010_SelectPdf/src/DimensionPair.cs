/// <summary>
/// Holds two Dimension values. The one-argument constructors put the same value in both, and the
/// float constructors convert their arguments through Dimension.pth.
/// </summary>
internal sealed class DimensionPair
{
    private Dimension primary;
    private Dimension secondary;

    public DimensionPair(Dimension value)
    {
        primary = value;
        secondary = value;
    }

    public DimensionPair(float value)
    {
        primary = Dimension.pth(value);
        secondary = primary;
    }

    public DimensionPair(Dimension primary, Dimension secondary)
    {
        this.primary = primary;
        this.secondary = secondary;
    }

    public DimensionPair(float primary, float secondary)
    {
        this.primary = Dimension.pth(primary);
        this.secondary = Dimension.pth(secondary);
    }

    public Dimension GetPrimary()
    {
        return primary;
    }

    public Dimension GetSecondary()
    {
        return secondary;
    }
}
