/*
 * A list of PaintSettings whose named methods pass straight through to the List members. It also
 * exposes an indexer called "Setting".
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;

internal sealed class ElementList : List<PaintSettings>
{
	public int AddItem(PaintSettings item)
	{
		// IndexOf finds the first equal item. Adding a duplicate therefore returns the earlier
		// index, not the position just appended.
		Add(item);
		return IndexOf(item);
	}

	public bool ContainsItem(PaintSettings item)
	{
		return Contains(item);
	}

	public int IndexOfItem(PaintSettings item)
	{
		return IndexOf(item);
	}

	public void InsertItem(int index, PaintSettings item)
	{
		Insert(index, item);
	}

	public void RemoveItem(PaintSettings item)
	{
		Remove(item);
	}

	/// <summary>
	/// IndexerName changes the metadata name of this indexer, and the attribute below hides it in
	/// the debugger.
	/// </summary>
	[IndexerName("Setting")]
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public new PaintSettings this[int index]
	{
		get
		{
			return base[index];
		}
		set
		{
			base[index] = value;
		}
	}
}
