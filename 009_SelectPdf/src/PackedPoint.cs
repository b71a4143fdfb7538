/*
 * Pairs two integers and converts implicitly to and from System.Drawing points, with Low as X and
 * High as Y. The single-integer constructor splits one packed value into the two halves.
 */
using System.Drawing;

internal struct PackedPoint
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Low;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int High;

    public PackedPoint(int low, int high)
    {
        this.Low = low;
        this.High = high;
    }

    public PackedPoint(int packed)
    {
        // The low 16 bits become Low and the arithmetic shift gives High; for example, 196610
        // gives Low 2 and High 3.
        this.Low = packed & 65535;
        this.High = packed >> 16;
    }

    public static implicit operator Point(PackedPoint point)
    {
        return new Point(point.Low, point.High);
    }

    public static implicit operator PointF(PackedPoint point)
    {
        return new PointF(point.Low, point.High);
    }

    public static implicit operator PackedPoint(Point point)
    {
        return new PackedPoint(point.X, point.Y);
    }
}
