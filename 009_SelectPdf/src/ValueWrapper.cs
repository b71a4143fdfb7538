/*
 * Wraps a single value that cannot change and gives the wrapper value-based equality, hashing and
 * formatting.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

internal sealed class ValueWrapper<T>
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private readonly T _format;

    [DebuggerHidden]
    public ValueWrapper(T format)
    {
        this._format = format;
    }

    public T format
    {
        get
        {
            return this._format;
        }
    }

    /// <summary>
    /// Equal when it is the same instance, or another ValueWrapper&lt;T&gt; whose values match
    /// under EqualityComparer&lt;T&gt;.Default; null and other types give false.
    /// </summary>
    [DebuggerHidden]
    public override bool Equals(object value)
    {
        ValueWrapper<T> other = default(ValueWrapper<T>);
        ValueWrapper<T> obj = value as ValueWrapper<T>;
        if (obj != null)
        {
            other = obj;
        }
        if (this == other)
        {
            return true;
        }
        if (other != null)
        {
            return EqualityComparer<T>.Default.Equals(this._format, other._format);
        }
        return false;
    }

    [DebuggerHidden]
    public override int GetHashCode()
    {
        // The default comparer hashes a null value to 0, so that wrapper's hash is the constant
        // alone.
        int num = 331860485;
        EqualityComparer<T> @default = EqualityComparer<T>.Default;
        ValueWrapper<T> wrapper = this;
        return num + @default.GetHashCode(wrapper._format);
    }

    [DebuggerHidden]
    public override string ToString()
    {
        // A null value is passed to the format as null instead of being converted to a string.
        return string.Format(null, StringResolver.Decode(-75669855), new object[]
        {
            this._format != null ? this._format.ToString() : null
        });
    }
}
