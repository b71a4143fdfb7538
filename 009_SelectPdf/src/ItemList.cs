/*
 * A list of ShapeProperties with thin named wrappers over List<T> members.
 */
using System.Collections.Generic;

internal sealed class ItemList : List<ShapeProperties>
{
	/// <summary>
	/// IndexOf finds the first equal entry, so an item already present reports its earlier
	/// position, not the new last slot.
	/// </summary>
	public int AddAndGetIndex(ShapeProperties item)
	{
		Add(item);
		return IndexOf(item);
	}

	public bool ContainsItem(ShapeProperties item)
	{
		return Contains(item);
	}

	public int IndexOfItem(ShapeProperties item)
	{
		return IndexOf(item);
	}

	public void InsertItem(int index, ShapeProperties item)
	{
		Insert(index, item);
	}

	public void RemoveItem(ShapeProperties item)
	{
		Remove(item);
	}

	[System.Runtime.CompilerServices.IndexerName("Item")]
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	public new ShapeProperties this[int index]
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
