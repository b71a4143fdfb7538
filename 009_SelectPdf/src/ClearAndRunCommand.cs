/// <summary>
/// Calls rjl on the sink and aqwf on the lexer, then registers a lexer-bound OverrideProcessor
/// through aqwb and runs it.
/// </summary>
internal sealed class ClearAndRunCommand : HandlerRegistry
{
    public override void Apply(ObjectParser parser)
    {
        parser.GetSink().rjl();
        parser.GetLexer().aqwf();
        OverrideProcessor processor = new OverrideProcessor(parser.GetLexer());
        parser.GetLexer().aqwb(processor);
        processor.ProcessItems();
    }
}
