/*
 * Maps character codes to widths. A base value serves as the default, and range entries added with
 * AddEntry override it for the codes they cover. Duplicate gives a copy with its own cloned
 * entries, and CreateCursor writes only the entries, in insertion order.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

internal sealed class WidthTable : CloneableCursor
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private List<IRangeEntry> entries;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int baseValue;

	public WidthTable(int value)
	{
		entries = new List<IRangeEntry>();
		baseValue = value;
	}

	public int GetBaseValue()
	{
		return baseValue;
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public override int this[int code]
	{
		get
		{
			IRangeEntry entry = default(IRangeEntry);
			int value = GetBaseValue();
			foreach (IRangeEntry item in entries)
			{
				entry = item;
				if (code >= entry.GetStart() && code <= entry.GetEnd())
				{
					value = entry[code];
				}
			}
			return value;
		}
	}

	public void AddEntry(IRangeEntry entry)
	{
		if (entry == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75609293));
		}
		entries.Add(entry);
	}

	/// <summary>
	/// MemberwiseClone copies baseValue, and each entry is then cloned into a new list, so adding
	/// to or changing the copy's entries leaves the original untouched.
	/// </summary>
	public override CloneableCursor Duplicate()
	{
		WidthTable copy = default(WidthTable);
		WidthTable clone = MemberwiseClone() as WidthTable;
		copy = clone;
		copy.entries = new List<IRangeEntry>(entries.Count);
		foreach (IRangeEntry item in entries)
		{
			copy.entries.Add(item.Clone());
		}
		return copy;
	}

	/// <summary>
	/// The base value is not written; only the range entries reach the array.
	/// </summary>
	internal override ObjectArray2 CreateCursor()
	{
		ObjectArray2 array = new ObjectArray2();
		foreach (IRangeEntry item in entries)
		{
			item.WriteTo(array);
		}
		return array;
	}
}
