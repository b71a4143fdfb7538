/*
 * Compares items by index using keys computed once per item, and passes ties to a next comparer;
 * Initialize must run on the items before any Compare call, and it initializes the whole chain.
 */
using System;
using System.Runtime.CompilerServices;
using System.Collections.Generic;

internal sealed class KeySortComparer<T0, T1> : IndexSorter<T0>
{

	internal Func<T0, T1> keySelector;

	internal IComparer<T1> keyComparer;

	internal bool descending;

	internal IndexSorter<T0> next;

	internal T1[] keys;

	internal KeySortComparer(Func<T0, T1> keySelector, IComparer<T1> keyComparer, bool descending, IndexSorter<T0> next)
	{
		this.keySelector = keySelector;
		this.keyComparer = keyComparer;
		this.descending = descending;
		this.next = next;
	}

	/// <summary>
	/// Descending flips only this level's result. When every level ties, the index difference keeps
	/// the original order: items 2 and 5 give -3, so item 2 stays first.
	/// </summary>
	internal override int Compare(int index1, int index2)
	{
		int num = this.keyComparer.Compare(this.keys[index1], this.keys[index2]);
		int result;
		if (num != 0)
		{
			if (this.descending)
			{
				result = -num;
			}
			else
			{
				result = num;
			}
		}
		else if (this.next != null)
		{
			result = this.next.Compare(index1, index2);
		}
		else
		{
			result = index1 - index2;
		}
		return result;
	}

	internal override void Initialize(T0[] items, int count)
	{
		this.keys = new T1[count];
		checked
		{
			for (int i = 0; i < count; i++)
			{
				this.keys[i] = this.keySelector(items[i]);
			}
			if (this.next != null)
			{
				this.next.Initialize(items, count);
			}
		}
	}
}
