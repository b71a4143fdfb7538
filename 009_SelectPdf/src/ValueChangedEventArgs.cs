/*
 * Event arguments that carry one integer value, which must be positive; it reads as zero until
 * SetValue is called.
 */
using System;
using System.Diagnostics;
internal sealed class ValueChangedEventArgs : EventArgs
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int currentValue;

	public int Value()
	{
		return currentValue;
	}

	public void SetValue(int value)
	{
		// Zero and negative values are rejected before the field changes, so a failed call keeps
		// the old value.
		if (value <= 0)
		{
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75949895));
		}
		currentValue = value;
	}
}
