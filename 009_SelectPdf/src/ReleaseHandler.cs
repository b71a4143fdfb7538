/// <summary>
/// Each Apply call gets the parser's sink and calls its Release method with null.
/// </summary>
internal sealed class ReleaseHandler : HandlerRegistry
{
	public override void Apply(ObjectParser parser)
	{
		parser.GetSink().Release((object)null);
	}
}
