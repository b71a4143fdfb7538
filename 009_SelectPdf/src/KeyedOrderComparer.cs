/*
 * Orders element positions by a precomputed key, in descending order when asked, and passes ties
 * to a chained comparer. Prepare must run before Compare, because it fills the key array from the
 * first count elements and also prepares the rest of the chain.
 */
using System;
using System.Collections.Generic;

internal sealed class KeyedOrderComparer<T0, T1> : IndexSorter2<T0>
{
	internal KeyedOrderComparer(Func<T0, T1> selector, IComparer<T1> comparer, bool descending, IndexSorter2<T0> next)
	{
		this.keySelector = selector;
		this.comparer = comparer;
		this.descending = descending;
		this.next = next;
	}

	internal override int Compare(int index1, int index2)
	{
		int num = this.comparer.Compare(this.keys[index1], this.keys[index2]);
		if (num != 0)
		{
			if (this.descending)
			{
				return -num;
			}
			return num;
		}
		if (this.next != null)
		{
			return this.next.Compare(index1, index2);
		}
		// When every key in the chain ties, the lower original index comes first, which keeps the
		// sort stable; indices 2 and 5 give -3.
		return index1 - index2;
	}

	internal override void Prepare(T0[] elements, int count)
	{
		this.keys = new T1[count];
		for (int i = 0; i < count; i++)
		{
			this.keys[i] = this.keySelector(elements[i]);
		}
		if (this.next != null)
		{
			this.next.Prepare(elements, count);
		}
	}

	internal Func<T0, T1> keySelector;

	internal IComparer<T1> comparer;

	internal bool descending;

	internal IndexSorter2<T0> next;

	internal T1[] keys;
}
