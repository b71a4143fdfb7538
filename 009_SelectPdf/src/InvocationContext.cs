/*
 * Pairs the argument array of a drawing call with its DrawOperation2 and a ready flag. The flag
 * starts false and changes only through Ready(bool).
 */
using System;

internal sealed class InvocationContext
{
	private object[] arguments;

	private bool ready;

	private DrawOperation2 context;

	public InvocationContext(object[] arguments, DrawOperation2 context)
	{
		// Refusing null here means Arguments never returns null, while context is stored
		// unchecked.
		if (arguments == null)
		{
			throw new Exception(StringResolver.Decode(-75901179));
		}
		this.arguments = arguments;
		this.context = context;
	}

	public object[] Arguments()
	{
		return arguments;
	}

	public DrawOperation2 Context()
	{
		return context;
	}

	public bool Ready()
	{
		return ready;
	}

	public void Ready(bool value)
	{
		if (ready != value)
		{
			ready = value;
		}
	}
}
