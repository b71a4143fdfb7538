/// <summary>
/// Handles its operator by setting the parser's start point from the operand stack's arrz result.
/// </summary>
internal sealed class ItemRefresher : PathBuilder3
{
    public override void Execute(ContentParser2 lngGc)
    {
        lngGc.SetStartPoint(lngGc.GetOperandStack().arrz());
    }
}
