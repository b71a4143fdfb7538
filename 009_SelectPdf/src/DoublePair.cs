/// <summary>
/// Holds a mutable pair of double coordinates whose getters and setters store values unchanged.
/// </summary>
internal sealed class DoublePair
{
    #region - Fields -
    private double x;
    private double y;
    #endregion

    public double GetX()
    {
        return x;
    }
    public void SetX(double value)
    {
        x = value;
    }

    public double GetY()
    {
        return y;
    }
    public void SetY(double value)
    {
        y = value;
    }
}
