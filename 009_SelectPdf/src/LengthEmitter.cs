internal sealed class LengthEmitter : HandlerRegistry
{
    public override void Apply(ObjectParser parser)
    {
        int count = parser.GetSink().PopLastInt();
        parser.GetSink().AddLast(parser.GetSink().PeekAt(ListEnd.End, count));
    }
}
