/// <summary>
/// Appends the parser's root dictionary to the end of its result deque and leaves everything
/// already on the deque in place.
/// </summary>
internal sealed class ItemWriter : CommandHandler
{
    // -------------------------------------------
    // CLASS METHODS
    // -------------------------------------------

    public override void Execute(ObjectStreamParser parser)
    {
        ObjectStreamParser focusableObject = parser;
        Deque s = focusableObject.GetResult();
        ObjectStreamParser focusableObject1 = parser;
        s.Append(focusableObject1.GetRootDictionary());
    }
}
