/*
 * Event data that carries a value accessor. The constructor rejects null with
 * ArgumentNullException, and Context returns the same instance it was given.
 */
#nullable enable
using System;

public sealed class ContextEventArgs2 : EventArgs
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private IValueAccessor context;

	public ContextEventArgs2(IValueAccessor decryptor)
	{
		if (decryptor == null)
		{
			throw new ArgumentNullException("decryptor");
		}

		context = decryptor;
	}

	public IValueAccessor Context()
	{
		return context;
	}
}
