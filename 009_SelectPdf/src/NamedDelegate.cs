/*
 * Pairs a name with a Delegate; both are plain settable properties with no validation.
 */
using System;

internal sealed class NamedDelegate
{
	private string name;

	private Delegate function;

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

	public Delegate Function
	{
		get
		{
			return function;
		}
		set
		{
			function = value;
		}
	}
}
