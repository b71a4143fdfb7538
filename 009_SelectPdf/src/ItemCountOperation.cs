/// <summary>
/// Pushes the sink's current count onto that same sink as a CharBuffer2.
/// </summary>
internal sealed class ItemCountOperation : HandlerRegistry
{
	#region Methods
	public override void Apply(ObjectParser parser)
	{
		int position = parser.GetSink().GetCount();

		parser.GetSink().Push(new CharBuffer2(position));
	}
	#endregion
}
