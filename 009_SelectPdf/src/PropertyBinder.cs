/*
 * Maps key text to state holders. Each Create helper builds a ContextValue, registers it under its
 * state key and returns it. ApplyState then gives each bag entry to the holder registered under
 * the same key, and entries with no holder are skipped.
 */
using System.Collections.Generic;

internal abstract class PropertyBinder
{
	private readonly Dictionary<string, IStateHolder> bindings;

	public PropertyBinder()
	{
		bindings = new Dictionary<string, IStateHolder>();
	}

	public void ApplyState(PropertyBag2 state)
	{
		foreach (KeyValuePair<string, object> item in state)
		{
			IStateHolder holder;
			if (bindings.TryGetValue(item.Key, out holder))
			{
				holder.IsCompatible(item.Value);
			}
		}
	}

	protected ContextValue<T> CreateBinding<T>(TextHolder key)
	{
		ContextValue<T> obj = new ContextValue<T>(key);
		Register(obj);
		return obj;
	}

	protected ContextValue<T> CreateConvertedBinding<T>(TextHolder key, IValueConverter converter)
	{
		ContextValue<T> obj = new ContextValue<T>(key, converter);
		Register(obj);
		return obj;
	}

	protected ContextValue<T> CreateBindingWithDefault<T>(TextHolder key, T defaultValue)
	{
		ContextValue<T> obj = new ContextValue<T>(key, defaultValue);
		Register(obj);
		return obj;
	}

	protected ContextValue<T> CreateConvertedBindingWithDefault<T>(TextHolder key, IValueConverter converter, T defaultValue)
	{
		ContextValue<T> obj = new ContextValue<T>(key, converter, defaultValue);
		Register(obj);
		return obj;
	}

	private void Register(TextHolder key, IStateHolder holder)
	{
		// A holder whose key text is null is never registered, so it never receives values. A
		// later holder with the same text replaces the earlier one.
		if (key.GetText() == null)
		{
			return;
		}
		bindings[key.GetText()] = holder;
	}

	private void Register(IStateHolder holder)
	{
		Register(holder.GetState(), holder);
	}
}
