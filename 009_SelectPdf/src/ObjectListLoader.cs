/// <summary>
/// Wraps the array taken from the parser's sink in an ObjectList2 and pushes the list back onto the
/// sink.
/// </summary>
internal sealed class ObjectListLoader : HandlerRegistry
{
    public override void Apply(ObjectParser parser)
    {
        ObjectList2 list = new ObjectList2(parser.GetSink().TakeArray());
        parser.GetSink().Push(list);
    }
}
