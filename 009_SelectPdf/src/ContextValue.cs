/*
 * Holds a typed value alongside a TextHolder context and an optional converter.
 */
using System.Runtime.CompilerServices;

internal sealed class ContextValue<T0> : IStateHolder
{

	private readonly IValueConverter converter;

	private T0 value;

	private TextHolder context;

	public ContextValue(TextHolder context)
	{
		this.SetContext(context);
	}

	public ContextValue(TextHolder context, IValueConverter converter) : this(context)
	{
		this.converter = converter;
	}

	public ContextValue(TextHolder context, T0 value) : this(context)
	{
		this.value = value;
	}

	public ContextValue(TextHolder context, IValueConverter converter, T0 value) : this(context)
	{
		this.value = value;
		this.converter = converter;
	}

	[SpecialName]
	public TextHolder GetState()
	{
		return this.context;
	}

	public void SetContext(TextHolder context)
	{
		this.context = context;
	}

	public T0 GetValue()
	{
		return this.value;
	}

	/// <summary>
	/// Tests and stores at once: a T0 instance is taken as is, otherwise a converter's result is
	/// cast to T0 and taken; with no converter it returns false and leaves the value unchanged. A
	/// null candidate is never a T0 here, so it goes to the converter or fails.
	/// </summary>
	public bool IsCompatible(object candidate)
	{
		bool result;
		if (candidate is T0)
		{
			this.value = (T0)candidate;
			result = true;
		}
		else if (this.converter != null)
		{
			this.value = (T0)this.converter.ConvertValue(typeof(T0), candidate);
			result = true;
		}
		else
		{
			result = false;
		}
		return result;
	}
}
