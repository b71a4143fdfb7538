/*
 * Keeps an in-memory list of named items in step with an array stored in the owner's property bag,
 * where each item is saved as a small array of its display name and name. Add7, Insert5, RemoveAt8
 * and Clear9 change the stored array first, write it back under the same key, and then apply the
 * same change to the in-memory list, so positions match. AppendItem touches only the in-memory
 * list.
 */
using System.Runtime.CompilerServices;
using System.Diagnostics;

internal sealed class ChildList : ObjectCollection2
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ListSelectionBase owner;

	[IndexerName("Item")]
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public NamedItem this[int index]
	{
		get
		{
			// Valid indices run from 0 to Count - 1; any other index throws
			// IndexOutOfRangeException rather than ArgumentOutOfRangeException.
			if (index >= 0 && index < GetItems().Count)
			{
				return GetItems()[index] as NamedItem;
			}
			throw new System.IndexOutOfRangeException(StringResolver.Decode(-75618360));
		}
	}

	internal ChildList(ListSelectionBase owner)
	{
		this.owner = owner;
	}

	public int Add7(NamedItem item)
	{
		if (item == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75570259));
		}
		ObjectArray2 array = this.LoadArray();
		ObjectArray2 entry = this.BuildEntry(item);
		array.Add(entry);
		owner.GetProperties().SetEntry(StringResolver.Decode(-75578241), array);
		GetItems().Add(item);
		// The return value is the new item's position, which is always the last index.
		return GetItems().Count - 1;
	}

	internal int AppendItem(NamedItem item)
	{
		if (item == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75570248));
		}
		GetItems().Add(item);
		return GetItems().Count - 1;
	}

	public void Insert5(int index, NamedItem item)
	{
		// The index may equal Count, which appends at the end; for example, with three items, 3 is
		// allowed and 4 throws.
		if (index < 0 || index > GetItems().Count)
		{
			throw new System.IndexOutOfRangeException(StringResolver.Decode(-75564224));
		}
		if (item == null)
		{
			throw new System.ArgumentNullException(StringResolver.Decode(-75570249));
		}
		ObjectArray2 array = LoadArray();
		ObjectArray2 entry = BuildEntry(item);
		array.Insert(index, entry);
		owner.GetProperties().SetEntry(StringResolver.Decode(-75578241), array);
		GetItems().Insert(index, item);
	}

	public void RemoveAt8(int index)
	{
		if (index < 0 || index >= GetItems().Count)
		{
			throw new System.IndexOutOfRangeException(StringResolver.Decode(-75564224));
		}
		ObjectArray2 array = LoadArray();
		array.RemoveAt(index);
		this.owner.GetProperties().SetEntry(StringResolver.Decode(-75578241), array);
		GetItems().RemoveAt(index);
	}

	public void Clear9()
	{
		ObjectArray2 array = LoadArray();
		array.Clear();
		this.owner.GetProperties().SetEntry(StringResolver.Decode(-75578241), array);
		GetItems().Clear();
	}

	private ObjectArray2 LoadArray()
	{
		ObjectArray2 array = new ObjectArray2();
		// The stored array is returned when the entry exists and resolves to an array; otherwise a
		// new empty array is returned, and callers then store it under the key.
		if (owner.GetProperties().ContainsKey2(StringResolver.Decode(-75578241)))
		{
			ObjectArray2 stored = owner.Resolver().WriteObject(owner.GetProperties().GetValue(StringResolver.Decode(-75578241))) as ObjectArray2;
			if (stored != null)
			{
				array = stored;
			}
		}
		return array;
	}

	private ObjectArray2 BuildEntry(NamedItem item)
	{
		ObjectArray2 entry = new ObjectArray2();
		// Empty names are skipped, so an entry can hold zero, one or two text values, and a single
		// value does not show which name it came from.
		if (item.GetDisplayName() != string.Empty)
		{
			entry.Add(new TextValue(item.GetDisplayName()));
		}
		if (item.GetName() != string.Empty)
		{
			entry.Add(new TextValue(item.GetName()));
		}
		return entry;
	}
}
