/// <summary>
/// Mutable pair of integer coordinates with a copy constructor; ToString labels X as Width and Y as
/// Height, e.g. "{Width=3,Height=4}".
/// </summary>
internal sealed class IntPoint
{
    public int X;
    public int Y;

    public IntPoint(int x, int y)
    {
        this.X = x;
        this.Y = y;
    }

    public IntPoint(IntPoint point)
    {
        this.X = point.X;
        this.Y = point.Y;
    }

    public override string ToString()
    {
        return string.Concat(new string[]
        {
            "{Width=",
            this.X.ToString(),
            ",Height=",
            this.Y.ToString(),
            "}"
        });
    }
}
