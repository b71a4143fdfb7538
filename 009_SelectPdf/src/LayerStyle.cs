/*
 * Value record for a layer. The enabled flag and the label are fixed at construction, while
 * priority, opacity and rank can be changed later. Because it is a struct, setters called on a
 * copy leave the original unchanged.
 */
using System.Diagnostics;
internal struct LayerStyle
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private bool enabled;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int priority;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private float opacity;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int rank;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private string label;

	public LayerStyle(bool enabled, int priority, float opacity, int rank, string label)
	{
		this.enabled = enabled;
		this.priority = priority;
		this.opacity = opacity;
		this.rank = rank;
		this.label = label;
	}

	public bool IsEnabled()
	{
		return enabled;
	}

	public int Priority()
	{
		return priority;
	}

	/// <summary>
	/// The equality check does not change the outcome; the field ends up equal to value either way.
	/// </summary>
	public void SetPriority(int value)
	{
		if (priority != value)
		{
			priority = value;
		}
	}

	public float Opacity()
	{
		return opacity;
	}

	public void SetOpacity(float value)
	{
		if (value != opacity)
		{
			opacity = value;
		}
	}

	public int Rank()
	{
		return rank;
	}

	public void SetRank(int value)
	{
		if (rank != value)
		{
			rank = value;
		}
	}

	internal string Label()
	{
		return label;
	}
}
