/*
 * Creates the requested type through its parameterless constructor and applies the PropertyBag2
 * state to it. It returns null when either the value or the new instance has another type.
 */
using System;

internal sealed class ActivatorResolver : IValueConverter
{
	public object ConvertValue(Type type, object value)
	{
		PropertyBag2 state = value as PropertyBag2;
		if (state == null)
		{
			return null;
		}
		PropertyBinder binder = Activator.CreateInstance(type) as PropertyBinder;
		if (binder == null)
		{
			return null;
		}
		binder.ApplyState(state);
		return binder;
	}
}
