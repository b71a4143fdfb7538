/// <summary>
/// Wraps the single string identifier of a script.
/// </summary>
internal sealed class ScriptReference2
{
	private string identifier;

	public string Identifier
	{
		get
		{
			return identifier;
		}
		set
		{
			identifier = value;
		}
	}
}
