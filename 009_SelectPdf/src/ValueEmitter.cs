/// <summary>
/// Appends the parser's PeekDict result to the end of its sink deque.
/// </summary>
internal sealed class ValueEmitter : HandlerRegistry
{
    public override void Apply(ObjectParser parser)
    {
        ObjectDeque sink = parser.GetSink();
        sink.AddLast(parser.PeekDict());
    }
}
