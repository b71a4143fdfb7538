/// <summary>
/// Context info that also carries a second coded value, returned unchanged by GetSource.
/// </summary>
internal sealed class ChainedSource : ContextInfo
{
	private CodedValue source;

	public ChainedSource(CodedValue baseValue, CodedValue sourceValue)
		: base(baseValue)
	{
		source = sourceValue;
	}

	public CodedValue GetSource()
	{
		return source;
	}
}
