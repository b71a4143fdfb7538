/*
 * A path item that holds one point; cloning copies the point, and visiting with a matrix replaces
 * it with the transformed value.
 */
using System.Drawing;

internal sealed class SlotHolder : PathItem
{
    private PointD slot;

    public PointD GetSlot()
    {
        return slot;
    }

    public void SetSlot(PointD value)
    {
        slot = value;
    }

    public override PathItem Clone()
    {
        var clone = new SlotHolder();
        clone.SetSlot(GetSlot());
        return clone;
    }

    public override void Visit(AffineMatrix2 matrix)
    {
        SetSlot(matrix.Transform(GetSlot()));
    }
}
