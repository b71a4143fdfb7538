/// <summary>
/// Holds one point that can be copied and moved: Accept replaces the point with its image under the
/// given affine transform, and Clone copies it into a new segment.
/// </summary>
internal sealed class LineSegment : ExpressionNode
{
    private PointD state;

    public PointD GetState()
    {
        return state;
    }

    public void SetState(PointD value)
    {
        state = value;
    }

    #region Clone
    public override ExpressionNode Clone()
    {
        var clone = new LineSegment();
        clone.SetState(GetState());
        return clone;
    }
    #endregion Clone

    public override void Accept(AffineTransform transform)
    {
        SetState(transform.TransformPoint(GetState()));
    }
}
