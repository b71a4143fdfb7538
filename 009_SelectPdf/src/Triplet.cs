/*
 * Holds three values of any types as one immutable object that compares by value. Equals checks
 * the components in order with each type's default equality comparer. GetHashCode folds the same
 * three values into one number, so equal triples always hash alike. ToString passes all three to a
 * format string resolved through StringResolver. Null components are allowed throughout.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

internal sealed class Triplet<T0, T1, T2>
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private readonly T0 frameIdValue;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private readonly T1 toolNameValue;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private readonly T2 inputValue;

	public T0 frameId => frameIdValue;

	public T1 toolName => toolNameValue;

	public T2 input => inputValue;

	[DebuggerHidden]
	public Triplet(T0 frameId, T1 toolName, T2 input)
	{
		this.frameIdValue = frameId;
		this.toolNameValue = toolName;
		this.inputValue = input;
	}

	[DebuggerHidden]
	public override bool Equals(object value)
	{
		Triplet<T0, T1, T2> other = value as Triplet<T0, T1, T2>;
		// A value of any other type, or of another type-argument combination, becomes null through
		// the "as" cast, so it is never equal.
		if (this == other)
		{
			return true;
		}
		if (other != null)
		{
			EqualityComparer<T0> @default = EqualityComparer<T0>.Default;
			T0 val = this.frameIdValue;
			if (@default.Equals(val, other.frameIdValue))
			{
				EqualityComparer<T1> default2 = EqualityComparer<T1>.Default;
				T1 val2 = this.toolNameValue;
				if (default2.Equals(val2, other.toolNameValue))
				{
					EqualityComparer<T2> default3 = EqualityComparer<T2>.Default;
					T2 val3 = this.inputValue;
					return default3.Equals(val3, other.inputValue);
				}
			}
		}
		return false;
	}

	[DebuggerHidden]
	public override int GetHashCode()
	{
		// Each component's hash is added to a fixed seed and then multiplied, so position matters:
		// swapping the first two values generally changes the result. Overflow wraps silently
		// because arithmetic is unchecked by default.
		int num = -1823655061;
		EqualityComparer<T0> @default = EqualityComparer<T0>.Default;
		T0 val = this.frameIdValue;
		num = (num + @default.GetHashCode(val)) * -1521134295;
		EqualityComparer<T1> default2 = EqualityComparer<T1>.Default;
		T1 val2 = this.toolNameValue;
		num = (num + default2.GetHashCode(val2)) * -1521134295;
		EqualityComparer<T2> default3 = EqualityComparer<T2>.Default;
		T2 val3 = this.inputValue;
		return num + default3.GetHashCode(val3);
	}

	[DebuggerHidden]
	public override string ToString()
	{
		// A null component becomes a null string, which string.Format renders as empty text
		// instead of throwing.
		string result = this.frameIdValue == null ? null : this.frameIdValue.ToString();
		string result2 = this.toolNameValue == null ? null : this.toolNameValue.ToString();
		string result3 = this.inputValue == null ? null : this.inputValue.ToString();
		return string.Format((IFormatProvider)null, StringResolver.Decode(-75669810), new object[3] { result, result2, result3 });
	}
}
