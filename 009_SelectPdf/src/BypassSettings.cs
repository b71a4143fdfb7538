/*
 * Wraps one bypass flag with value equality: two instances are equal when they have the same
 * EqualityContract type and the same flag. The == and != operators, GetHashCode and both Equals
 * methods all follow that rule. ToString writes a brace-wrapped listing of the flag through
 * PrintMembers, and Clone copies the flag into a new instance through the protected copy
 * constructor.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

internal sealed class BypassSettings : IEquatable<BypassSettings>
{
	private bool _bypass;

	protected BypassSettings(BypassSettings original)
	{
		this._bypass = original._bypass;
	}

	protected Type EqualityContract
	{
		get
		{
			return typeof(BypassSettings);
		}
	}

	public bool Bypass
	{
		get
		{
			return this._bypass;
		}
		set
		{
			this._bypass = value;
		}
	}

	public override string ToString()
	{
		StringBuilder stringBuilder = new StringBuilder(StringResolver.Decode(-75686964));
		stringBuilder.Append(StringResolver.Decode(-75670723));
		// PrintMembers always returns true here, so a space always precedes the closing brace.
		if (this.PrintMembers(stringBuilder))
		{
			stringBuilder.Append(' ');
		}
		stringBuilder.Append('}');
		return stringBuilder.ToString();
	}

	protected bool PrintMembers(StringBuilder builder)
	{
		RuntimeHelpers.EnsureSufficientExecutionStack();
		builder.Append(StringResolver.Decode(-75686944));
		builder.Append(this.Bypass.ToString());
		return true;
	}

	public static bool operator !=(BypassSettings left, BypassSettings right)
	{
		return !(left == right);
	}

	public static bool operator ==(BypassSettings left, BypassSettings right)
	{
		// The same reference, including two nulls, is equal; a null left with a non-null right is
		// not, and a null right is handled inside Equals.
		if ((object)left == (object)right)
		{
			return true;
		}
		if ((object)left == null)
		{
			return false;
		}
		return left.Equals(right);
	}

	public override int GetHashCode()
	{
		// Combines the contract type's hash with the flag's hash using the multiplier -1521134295,
		// covering the same fields that Equals compares.
		return EqualityComparer<Type>.Default.GetHashCode(this.EqualityContract) * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(this._bypass);
	}

	public override bool Equals(object obj)
	{
		return this.Equals(obj as BypassSettings);
	}

	public bool Equals(BypassSettings other)
	{
		if ((object)this == (object)other)
		{
			return true;
		}
		if ((object)other == null)
		{
			return false;
		}
		return this.EqualityContract == other.EqualityContract && EqualityComparer<bool>.Default.Equals(this._bypass, other._bypass);
	}

	public BypassSettings Clone()
	{
		return new BypassSettings(this);
	}
}
