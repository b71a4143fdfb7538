/// <summary>
/// Apply appends the parser's root dictionary to the end of the parser's sink deque.
/// </summary>
internal sealed class ExpressionWriter : HandlerRegistry
{
    public override void Apply(ObjectParser parser)
    {
        ObjectDeque sink = parser.GetSink();
        sink.AddLast(parser.GetRootDict());
    }
}
