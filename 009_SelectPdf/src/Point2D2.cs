/// <summary>
/// Mutable decimal X/Y point; a default instance is the origin.
/// </summary>
internal struct Point2D2
{
    decimal x; decimal y;

    public Point2D2(decimal X, decimal Y)
    {
        // Both fields must be assigned before the struct's property setters may be called.
        this.x = 0;
        this.y = 0;
        this.X = X;
        this.Y = Y;
    }

    public decimal X
    {
        readonly get => x;
        set => x = value;
    }

    public decimal Y
    {
        readonly get => y;
        set => y = value;
    }
}
