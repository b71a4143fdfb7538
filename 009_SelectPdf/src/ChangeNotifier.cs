/*
 * Holds an array of items and raises Changed only when the array is replaced by another instance.
 */
using System;
using System.Diagnostics;

/// <summary>
/// Holds a list of items and raises a notification when it is replaced.
/// </summary>
internal sealed class ChangeNotifier : IDisposable
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private object[] items = new object[0];

	private event EventHandler Changed;

	public ChangeNotifier()
	{
	}

	public void AddChangedHandler(EventHandler handler)
	{
		Changed += handler;
	}

	public void RemoveChangedHandler(EventHandler handler)
	{
		Changed -= handler;
	}

	public object[] Items()
	{
		return items;
	}

	public void SetItems(object[] value)
	{
		// The comparison is by reference, so changing elements of the current array raises
		// nothing.
		if (items != value)
		{
			items = value;
			OnChanged(EventArgs.Empty);
		}
	}

	public void Dispose()
	{
		// Drops the items and every handler. After Dispose, Items returns null and later changes
		// notify no one.
		if (items != null)
		{
			items = null;
		}
		if (Changed != null)
		{
			Changed = null;
		}
	}

	protected void OnChanged(EventArgs e)
	{
		if (Changed != null)
		{
			Changed(this, e);
		}
	}
}
