/*
 * Pairs an integer priority with a float weight and orders such pairs by priority first, then by
 * weight when priorities tie, so sorting puts lower values first. The setters write only when the
 * value changes, and ToString shows both values with their labels.
 */
using System;
using System.Diagnostics;
using System.Text;

internal sealed class RankedItem : IComparable
{
	public RankedItem(int alphaValue, float transparencyValue)
	{
		this.priority = alphaValue;
		this.weight = transparencyValue;
	}

	public int Priority()
	{
		return this.priority;
	}

	public void Priority(int value)
	{
		if (this.priority != value)
		{
			this.priority = value;
		}
	}

	public float Weight()
	{
		return this.weight;
	}

	public void Weight(float value)
	{
		if (this.weight != value)
		{
			this.weight = value;
		}
	}

	public override string ToString()
	{
		StringBuilder stringBuilder = new StringBuilder("Alpha = ");
		stringBuilder.Append(this.priority);
		stringBuilder.Append(StringResolver.Decode(-75751888));
		stringBuilder.Append("; Transparency = ");
		stringBuilder.Append(this.weight);
		stringBuilder.Append(StringResolver.Decode(-75751888));
		return stringBuilder.ToString();
	}

	/// <summary>
	/// Throws for null and for any object that is not a RankedItem instead of ordering it. Example:
	/// (2, 0.5) against (2, 0.8) ties on priority, so the weight decides and the result is -1; (3,
	/// 0.1) against (2, 0.9) gives 1 from priority alone.
	/// </summary>
	public int CompareTo(object obj)
	{
		if (obj == null)
		{
			throw new Exception("Cannot get CompareTo from null object.");
		}
		RankedItem other = obj as RankedItem;
		if (other == null)
		{
			throw new Exception("Cannot get CompareTo from null object.");
		}
		int result;
		if (this.Priority() > other.Priority())
		{
			result = 1;
		}
		else if (this.Priority() == other.Priority())
		{
			if (this.Weight() > other.Weight())
			{
				result = 1;
			}
			else if (this.Weight() == other.Weight())
			{
				result = 0;
			}
			else
			{
				result = -1;
			}
		}
		else
		{
			result = -1;
		}
		return result;
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int priority;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private float weight;
}
