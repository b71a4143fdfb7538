/*
 * Stores a point as two 16-bit coordinates and converts implicitly to and from System.Drawing
 * Point and PointF.
 */
using System.Drawing;


/// <summary>
/// Represents a 2-dimensional point with short coordinates.
/// </summary>
internal struct ShortPoint2
{
    #region fields
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short X;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public short Y;
    #endregion // fields

    #region Constructors

    public ShortPoint2(short a, short c)
    {
        X = a;
        Y = c;
    }
    #endregion // Constructors

    #region methods

    public static implicit operator Point(ShortPoint2 a)
    {
        return new Point(a.X, a.Y);
    }


    public static implicit operator PointF(ShortPoint2 a)
    {
        return new PointF(a.X, a.Y);
    }


    public static implicit operator ShortPoint2(Point a)
    {
        // In an unchecked context, narrowing keeps only the low 16 bits, so an X of 40000 becomes
        // -25536.
        return new ShortPoint2((short)a.X, (short)a.Y);
    }

    public static implicit operator ShortPoint2(PointF a)
    {
        // The cast drops the fraction toward zero: 2.7 becomes 2 and -2.7 becomes -2.
        return new ShortPoint2((short)a.X, (short)a.Y);
    }
    #endregion
}
