/*
 * Keeps list-number formats in insertion order and pairs each one with a ValueReference built from
 * it. The count field tracks how many have been added. Its ISource view provides null.
 */
using System;
using System.Collections.Generic;

internal sealed class ItemCollection16 : ISource
{
	public ItemCollection16()
	{
	}

	public int GetCount()
	{
		return this.count;
	}

	public ListNumberFormat this[int a]
	{
		get
		{
			// An index outside the list throws ArgumentOutOfRangeException from List.
			return this.items[a];
		}
	}

	public void Add(ListNumberFormat a)
	{
		// Null is rejected before either list changes, which keeps both lists and count in step.
		if (a == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75557930));
		}
		ValueReference item = new ValueReference(a);
		this.items.Add(a);
		this.references.Add(item);
		this.count++;
	}

	PdfObject2 ISource.Provide()
	{
		return null;
	}

	private int count;

	private List<ListNumberFormat> items = new List<ListNumberFormat>();

	private List<ValueReference> references = new List<ValueReference>();
}
