/// <summary>
/// Command step that appends one entry of the parser's root dictionary, chosen by a fixed key, to
/// the parser's result deque.
/// </summary>
internal sealed class AttributeApplier : CommandHandler
{
	public override void Execute(ObjectStreamParser parser)
	{
		Deque result = parser.GetResult();
		result.Append(parser.GetRootDictionary()[StringResolver.Decode(-75588255)]);
	}
}
