/*
 * Holds a participant's name and role as two plain string properties, unvalidated.
 */
#pragma warning disable 1591

internal sealed class Participant
{
	private string name;
	private string role;

	public string Name
	{
		get
		{
			return name;
		}

		set
		{
			name = value;
		}
	}

	public string Role
	{
		get
		{
			return role;
		}

		set
		{
			role = value;
		}
	}

}
