/// <summary>
/// Draws the pending content as an arc.
/// </summary>
internal sealed class ContentWriter : PathBuilder2
{
    /// <summary>
    /// Draws using the specified interpreter.
    /// </summary>
    /// <param name="a">The interpreter.</param>
    public override void Draw(ContentInterpreter a)
    {
        PathBuilder2.SetOptionalIndex(a, 1);
        // The count is read from the pending state before AddArc uses it, and rjk runs on that
        // state only after the arc is added.
        int count = a.Pending().rjp();
        PathBuilder2.AddArc(a, count, 0);
        a.Pending().rjk();
    }
}
