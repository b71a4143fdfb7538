/*
 * Keeps one T value for a host, storing assigned objects directly when they are already T, else
 * through an optional converter, and reports whether the value was set.
 */
using System;

internal sealed class ValueSlot2<T> : Bindable
{
	private readonly ConverterBase converter;
	private T value;
	private Host host;

	public ValueSlot2(Host host)
	{
		SetHost(host);
	}

	public ValueSlot2(Host host, ConverterBase converter) : this(host)
	{
		this.converter = converter;
	}

	public ValueSlot2(Host host, T value) : this(host)
	{
		this.value = value;
	}

	public ValueSlot2(Host host, ConverterBase converter, T value) : this(host)
	{
		this.value = value;
		this.converter = converter;
	}

	public Host GetHost()
	{
		return host;
	}

	public void SetHost(Host host)
	{
		this.host = host;
	}

	public T GetValue()
	{
		return value;
	}

	public bool TrySetValue(object newValue)
	{
		// A null is never T here, so a null goes to the converter or fails.
		if (newValue is T)
		{
			value = (T)newValue;
			return true;
		}
		if (converter != null)
		{
			value = (T)converter.Convert(typeof(T), newValue);
			return true;
		}
		// Without a converter, a value of another type leaves the stored value unchanged.
		return false;
	}
}
