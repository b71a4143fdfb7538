/// <summary>
/// Handles one parser token. The walker state is pushed only while the items are processed, and the
/// popped integer is adjusted by the walker's final index before the array is written.
/// </summary>
internal sealed class LineBreakProcessor : HandlerRegistry
{
	public static bool IsReservedWord(string a)
	{
		// True for either of two fixed words.
		if (!(a == StringResolver.Decode(-75575528)))
		{
			return a == StringResolver.Decode(-75588781);
		}
		return true;
	}
	public override void Apply(ObjectParser parser)
	{
		parser.GetLexer().Advance();
		int num = parser.GetSink().PopLastInt();
		RecordListWalker walker = new RecordListWalker(parser.GetLexer());
		parser.GetLexer().PushState(walker);
		walker.ProcessItems();
		parser.GetSink().AddLast(num - walker.GetIndex());
		parser.WriteArray(parser.GetCurrentArray());
		parser.GetLexer().PopState();
	}
}
