/// <summary>
/// Applying it appends this handler to the end of the parser's sink deque.
/// </summary>
internal sealed class VisitAcceptor : HandlerRegistry
{
	public override void Apply(ObjectParser p2)
	{
		ObjectDeque deque = p2.GetSink();
		deque.AddLast(this);
	}
}
