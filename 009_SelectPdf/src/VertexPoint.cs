/*
 * Pairs a float point with a byte of flags. The double values passed to the constructor are
 * narrowed to float.
 */
using System.Drawing;
using System.Web;
using System.Web.UI;

internal sealed class VertexPoint
{
    private PointF point;

    private byte flags;

    public VertexPoint(double x, double y, byte pointFlags)
    {
        point = new PointF((float)x, (float)y);
        flags = pointFlags;
    }

    public VertexPoint(byte pointFlags)
        : this(0f, 0f, pointFlags)
    {
    }

    public PointF GetPoint()
    {
        return point;
    }

    public void SetPoint(PointF value)
    {
        point = value;
    }

    public byte GetFlags()
    {
        return flags;
    }

    public void SetFlags(byte value)
    {
        flags = value;
    }

    /// <summary>
    /// True only when bit 0 is set: flags 3 give true and flags 2 give false.
    /// </summary>
    public bool HasLowBitSet()
    {
        return (GetFlags() & 1) != 0;
    }
}
