/// <summary>
/// Pops the graphics stack's last entry and appends it to the operand stack.
/// </summary>
internal sealed class StyleApplier : PathBuilder3
{
    public override void Execute(ContentParser2 a)
    {
        Deque deque = a.GetOperandStack();
        deque.Append(a.GetGraphicsStack().PopLast());
    }
}
