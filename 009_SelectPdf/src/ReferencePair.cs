/// <summary>
/// Holds two PointD values; each is read by its no-argument slot method and set by its one-argument
/// overload.
/// </summary>
internal sealed class ReferencePair
{
    private PointD first;
    private PointD second;
    public PointD FirstSlot()
    {
        return first;
    }

    public void FirstSlot(PointD value)
    {
        first = value;
    }

    public PointD SecondSlot()
    {
        return second;
    }

    public void SecondSlot(PointD value)
    {
        second = value;
    }
}
