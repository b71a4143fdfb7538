/*
 * PackedPoint2 is an integer point that can be unpacked from one 32-bit int. It converts
 * implicitly to and from System.Drawing's Point, and implicitly or through ConvertF to PointF.
 */
using System.Drawing;

struct PackedPoint2
{
    public int x;
    public int y;
    public PackedPoint2(int aPoint, int bPoint)
    {
        x = aPoint;
        y = bPoint;
    }

    /// <summary>
    /// Constructs a point from an integer value holding x in the low and y in the high 16 bits.
    /// </summary>
    public PackedPoint2(int value)
    {
        // Example: 0x00030002 gives x 2 and y 3. x is always in 0..65535, and the arithmetic shift
        // makes y negative when the top bit is set.
        x = value & 0x0000ffff;
        y = value >> 16;
    }

    /// <summary>
    /// Convert PackedPoint2 to generic Point
    /// </summary>
    public static implicit operator Point(PackedPoint2 p)
    {
        return new Point(p.x, p.y);
    }

    /// <summary>
    /// Convert PackedPoint2 to generic PointF
    /// </summary>
    public static implicit operator PointF(PackedPoint2 p)
    {
        return new PointF(p.x, p.y);
    }

    /// <summary>
    /// Convert generic Point to PackedPoint2
    /// </summary>
    public static implicit operator PackedPoint2(Point p)
    {
        return new PackedPoint2(p.X, p.Y);
    }

    /// <summary>
    /// Converts PackedPoint2 to a PointF
    /// </summary>
    public static PointF ConvertF(PackedPoint2 p)
    {
        return new PointF(p.x, p.y);
    }
}
