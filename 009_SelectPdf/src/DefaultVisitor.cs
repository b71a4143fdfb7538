/// <summary>
/// Handles any parsed object by calling rjl on the parser's sink.
/// </summary>
internal sealed class DefaultVisitor : HandlerRegistry
{
    public override void Apply(ObjectParser parser)
    {
        parser.GetSink().rjl();
    }
}
