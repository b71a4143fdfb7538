/// <summary>
/// Keeps pulling items from the parser's sink until one is a VisitAcceptor.
/// </summary>
internal sealed class TerminatorReader : HandlerRegistry
{
    public override void Apply(ObjectParser parser)
    {
        while (!(parser.GetSink().rjl() is VisitAcceptor))
        {
        }
    }
}
