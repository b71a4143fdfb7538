/// <summary>
/// Mutable holder of a name and a role string, both unvalidated and null until set.
/// </summary>
internal sealed class ParticipantInfo
{
	private string name;

	private string role;

	public string Name
	{
		get
		{
			return this.name;
		}
		set
		{
			this.name = value;
		}
	}

	public string Role
	{
		get
		{
			return this.role;
		}
		set
		{
			this.role = value;
		}
	}
}
