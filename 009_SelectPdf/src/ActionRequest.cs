/*
 * Pairs a cth action with a sequence of file strings. The sequence is stored without being
 * enumerated.
 */
using System.Collections.Generic;

internal sealed class ActionRequest
{
	private cth action;

	private IEnumerable<string> files;

	public cth Action
	{
		get
		{
			return action;
		}
		set
		{
			action = value;
		}
	}

	public IEnumerable<string> Files
	{
		get
		{
			return files;
		}
		set
		{
			files = value;
		}
	}
}
