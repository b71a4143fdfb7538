/*
 * Wraps a settable list of cij items, kept by reference and null until assigned.
 */
using System.Collections.Generic;

internal sealed class ExtensionHolder
{
	private List<cij> extensions;

	public List<cij> Extensions
	{
		get
		{
			return extensions;
		}
		set
		{
			extensions = value;
		}
	}
}
