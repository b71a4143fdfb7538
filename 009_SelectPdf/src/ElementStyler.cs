/// <summary>
/// Appends the root dictionary's entry for one decoded key to the end of the parser's sink deque.
/// </summary>
internal sealed class ElementStyler : HandlerRegistry
{
    public override void Apply(ObjectParser parser)
    {
        ObjectDeque deque = parser.GetSink();
        deque.AddLast(parser.GetRootDict()[StringResolver.Decode(-75588255)]);
    }
}
