/// <summary>
/// Appends the parser's current dictionary to its result when executed.
/// </summary>
internal sealed class ElementAppender : CommandHandler
{
    public override void Execute(ObjectStreamParser a)
    {
        a.GetResult().Append(a.GetCurrentDictionary());
    }
}
