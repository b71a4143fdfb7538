/// <summary>
/// Removes the last item from the parser's result deque and keeps nothing of it.
/// </summary>
internal sealed class ItemReader : CommandHandler
{
    // -------------------------------------------
    // CLASS METHODS
    // -------------------------------------------

    public override void Execute(ObjectStreamParser parser)
    {
        ObjectStreamParser focusableObject = parser;
        Deque s = focusableObject.GetResult();
        object x3 = s.PopLast();
    }
}
