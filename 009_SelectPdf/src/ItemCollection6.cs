/*
 * Ordered list of checkable items that belong to one radio group, kept in step with a parallel
 * array of references. ISource.Provide returns that array. Adding and inserting update both lists
 * at the same index and attach the item to the group. Remove and Clear detach items with
 * Attach(null). Public methods check for null and pass the work to private helpers.
 */
using System;

internal sealed class ItemCollection6 : ObjectCollection2, ISource
{
	[global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private RadioGroup group;

	[global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	private ObjectArray2 entries = new ObjectArray2();

	public ItemCollection6(RadioGroup a)
	{
		group = a;
	}

	public int Add4(CheckableItem a)
	{
		if (a == null)
		{
			throw new global::System.ArgumentNullException(StringResolver.Decode(-75564285));
		}
		return AddItem(a);
	}

	public void Insert2(int a, CheckableItem c)
	{
		if (c == null)
		{
			throw new global::System.ArgumentNullException(StringResolver.Decode(-75564258));
		}
		InsertItem(a, c);
	}

	public void Remove(CheckableItem a)
	{
		if (a == null)
		{
			throw new global::System.ArgumentNullException(StringResolver.Decode(-75564267));
		}
		RemoveItem(a);
	}

	public void RemoveAt5(int a)
	{
		// Valid indexes run from 0 to Count - 1; anything else throws before either list changes.
		if (a < 0 || a >= GetItems().Count)
		{
			throw new global::System.ArgumentOutOfRangeException(StringResolver.Decode(-75564256));
		}
		((CheckableItem)GetItems()[a]).Attach(null);
		entries.RemoveAt(a);
		GetItems().RemoveAt(a);
	}

	public int IndexOf3(CheckableItem a)
	{
		return GetItems().IndexOf(a);
	}

	public bool Contains2(CheckableItem a)
	{
		return GetItems().Contains(a);
	}

	public void Clear4()
	{
		ClearItems();
	}

	[global::System.Runtime.CompilerServices.IndexerName("Item")]
	[global::System.Diagnostics.DebuggerBrowsableAttribute(global::System.Diagnostics.DebuggerBrowsableState.Never)]
	public CheckableItem this[int a]
	{
		get
		{
			return (CheckableItem)GetItems()[a];
		}
	}

	private int AddItem(CheckableItem a)
	{
		// Each item gets a reference in entries at the same position. The returned index is the
		// new last slot, so adding a third item returns 2.
		entries.Add(new ValueReference(a));
		a.Attach(group);
		GetItems().Add(a);
		return GetItems().Count - 1;
	}

	private void InsertItem(int a, CheckableItem c)
	{
		// Inserts at the same index in both lists, so reference i keeps matching item i.
		entries.Insert(a, new ValueReference(c));
		c.Attach(group);
		GetItems().Insert(a, c);
	}

	private void RemoveItem(CheckableItem a)
	{
		// Removing an item that isn't in the collection does nothing. The index is looked up once
		// so both lists drop the same position.
		if (GetItems().Contains(a))
		{
			int num = GetItems().IndexOf(a);
			entries.RemoveAt(num);
			a.Attach(null);
			GetItems().RemoveAt(num);
		}
	}

	private void ClearItems()
	{
		// Every item is detached from the group before both lists are emptied.
		foreach (object item in GetItems())
		{
			((CheckableItem)item).Attach(null);
		}
		entries.Clear();
		GetItems().Clear();
	}

	PdfObject2 ISource.Provide()
	{
		return entries;
	}
}
