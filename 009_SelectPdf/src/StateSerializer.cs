/// <summary>
/// Wraps the sink's rjm result in a PropertyBag2 and passes it to rjk.
/// </summary>
internal sealed class StateSerializer : HandlerRegistry
{
	public override void Apply(ObjectParser parser)
	{
		PropertyBag2 value = new PropertyBag2(parser.GetSink().rjm());
		parser.GetSink().rjk(value);
	}
}
