/*
 * Holds four colours (primary, accent, secondary and tertiary) and raises a change event after
 * every setter, including setters that store the same value. When all four are equal the scheme
 * counts as uniform and reports that single colour; otherwise it reports Color.Empty.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Threading;

internal sealed class ColorScheme : ICloneable
{
	public ColorScheme(Color color)
	{
		this.primary = color;
		this.accent = color;
		this.secondary = color;
		this.tertiary = color;
	}

	/// <summary>
	/// Parameters come in the order primary, accent, secondary, tertiary, which differs from the
	/// field order below.
	/// </summary>
	public ColorScheme(Color primary, Color accent, Color secondary, Color tertiary)
	{
		this.primary = primary;
		this.accent = accent;
		this.secondary = secondary;
		this.tertiary = tertiary;
	}

	internal void AddChanged(EventHandler handler)
	{
		EventHandler eventHandler = this.changed;
		EventHandler eventHandler2;
		// The combined delegate is written only if the field still holds the value that was read;
		// otherwise the loop retries with the newer value.
		do
		{
			eventHandler2 = eventHandler;
			EventHandler value = (EventHandler)Delegate.Combine(eventHandler2, handler);
			eventHandler = Interlocked.CompareExchange<EventHandler>(ref this.changed, value, eventHandler2);
		}
		while (eventHandler != eventHandler2);
	}

	internal void RemoveChanged(EventHandler handler)
	{
		EventHandler eventHandler = this.changed;
		EventHandler eventHandler2;
		do
		{
			eventHandler2 = eventHandler;
			EventHandler value = (EventHandler)Delegate.Remove(eventHandler2, handler);
			eventHandler = Interlocked.CompareExchange<EventHandler>(ref this.changed, value, eventHandler2);
		}
		while (eventHandler != eventHandler2);
	}

	public Color Primary()
	{
		return this.primary;
	}

	public void Primary(Color value)
	{
		this.primary = value;
		this.OnChanged(EventArgs.Empty);
	}

	public Color Secondary()
	{
		return this.secondary;
	}

	public void Secondary(Color value)
	{
		this.secondary = value;
		this.OnChanged(EventArgs.Empty);
	}

	public Color Tertiary()
	{
		return this.tertiary;
	}

	public void Tertiary(Color value)
	{
		this.tertiary = value;
		this.OnChanged(EventArgs.Empty);
	}

	public Color Accent()
	{
		return this.accent;
	}

	public void Accent(Color value)
	{
		this.accent = value;
		this.OnChanged(EventArgs.Empty);
	}

	public Color UniformColor()
	{
		if (this.IsUniform())
		{
			return this.accent;
		}
		return Color.Empty;
	}

	public void UniformColor(Color value)
	{
		this.primary = value;
		this.accent = value;
		this.secondary = value;
		this.tertiary = value;
		// All four colours change before a single event is raised.
		this.OnChanged(EventArgs.Empty);
	}

	public bool IsUniform()
	{
		// Color equality also compares names, so Color.Red and an equal ARGB colour from FromArgb
		// do not count as the same.
		return this.primary == this.accent && this.primary == this.secondary && this.primary == this.tertiary;
	}

	public static ColorScheme CreateEmpty()
	{
		return new ColorScheme(Color.Empty);
	}

	public static ColorScheme CreateBlank()
	{
		// Returns the same result as CreateEmpty.
		return new ColorScheme(Color.Empty);
	}

	private void OnChanged(EventArgs e)
	{
		this.RaiseChanged(e);
	}

	private void RaiseChanged(EventArgs e)
	{
		if (this.changed != null)
		{
			this.changed(this, e);
		}
	}

	public object Clone()
	{
		// The clone shares the current handler list; delegates are immutable, so later
		// subscriptions to either object do not reach the other.
		return base.MemberwiseClone();
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Color primary;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Color secondary;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Color tertiary;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private Color accent;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private EventHandler changed;
}
