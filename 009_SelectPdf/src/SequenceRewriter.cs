/// <summary>
///path operator handler
/// </summary>
internal sealed class SequenceRewriter : PathBuilder2
{
    #region consts
    #endregion

    #region members
    #endregion

    #region events
    #endregion

    #region constructors
    #endregion

    #region properties
    #endregion
    #region methods
    public override void Draw(ContentInterpreter e)
    {
        PathBuilder2.SetOptionalIndex(e, 1);
        // The integer from e.Pending().rjp() is read before AddArc and passed to it as the third
        // argument; rjk on the same pending object runs only after the arc is added.
        int b = e.Pending().rjp();
        PathBuilder2.AddArc(e, 0, b);
        e.Pending().rjk();
    }
    #endregion
}
