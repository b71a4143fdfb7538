/*
 * Mutable two-dimensional point whose double coordinates are read and written only through get and
 * set methods.
 */
using System.Diagnostics;
using System.Runtime.CompilerServices;

internal struct Point2D3
{
    /// <summary>
    /// Chaining to this() zeroes both fields first, which the struct rules require before the
    /// constructor may call the instance setters.
    /// </summary>
    internal Point2D3(double x, double y)
        : this()
    {
        this.SetX(x);
        this.SetY(y);
    }

    /// <summary>
    /// Ignores the instance's own coordinates and always returns (1, 0).
    /// </summary>
    internal Point2D3 UnitX()
    {
        return new Point2D3(1.0, 0.0);
    }

    internal double GetX()
    {
        return this.x;
    }

    internal void SetX(double value)
    {
        this.x = value;
    }

    internal double GetY()
    {
        return this.y;
    }

    internal void SetY(double value)
    {
        this.y = value;
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double x;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private double y;
}
