/*
 * Wraps a single element as a read-only set. Every mutating member throws NotSupportedException,
 * and Count is always 1, even when the element is null. Each query compares the element with the
 * input through AreEqual, which treats two nulls as equal and otherwise calls Equals, except
 * IsSubsetOf and Overlaps, which use LINQ Contains. SetEquals carries the main equality rule, and
 * IsSupersetOf builds on it.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;

/// <summary>
/// Provides a simple read-only enumerable collection with one element.
/// </summary>
/// <typeparam name="T"></typeparam>
internal sealed class SingletonSet<T> : ISet<T>, ICollection<T>, IEnumerable<T>, IEnumerable
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private T element;

	/// <summary>Create a new instance of <see cref="T:SingletonSet`1" />. </summary>
	/// <param name="element">The element.</param>
	public SingletonSet(T element)
	{
		this.element = element;
	}

	public IEnumerator<T> GetEnumerator()
	{
		// Yields exactly one item, so enumeration agrees with Count.
		yield return element;
	}

	System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
	{
		return GetEnumerator();
	}

	public void Add(T item)
	{
		throw new System.NotSupportedException(StringTable.qdu(-1702957026));
	}

	public void UnionWith(IEnumerable<T> other)
	{
		throw new System.NotSupportedException(StringTable.qdu(-1702957026));
	}

	public void IntersectWith(IEnumerable<T> other)
	{
		throw new System.NotSupportedException(StringTable.qdu(-1702957026));
	}

	public void ExceptWith(IEnumerable<T> other)
	{
		throw new System.NotSupportedException(StringTable.qdu(-1702957026));
	}

	public void SymmetricExceptWith(IEnumerable<T> other)
	{
		throw new System.NotSupportedException(StringTable.qdu(-1702957026));
	}

	public bool IsSubsetOf(IEnumerable<T> other)
	{
		// Enumerable.Contains uses the sequence's own Contains when it is a collection, else the
		// default equality comparer, rather than AreEqual.
		return other.Contains(element);
	}

	public bool IsSupersetOf(IEnumerable<T> other)
	{
		// True when every item in other equals element, or when other is empty.
		if (SetEquals(other))
		{
			return true;
		}
		return !other.Any();
	}

	public bool IsProperSubsetOf(IEnumerable<T> other)
	{
		bool flag = false;
		bool flag2 = false;
		// Stops as soon as one equal and one unequal item have both been seen; for element 3 and
		// other {5, 3}, 5 sets flag2 and 3 then sets flag, so it returns true.
		foreach (T item in other)
		{
			bool flag3 = AreEqual(element, item);
			flag |= flag3;
			flag2 = flag2 || !flag3;
			if (flag & flag2)
			{
				return true;
			}
		}
		return false;
	}

	public bool IsProperSupersetOf(IEnumerable<T> other)
	{
		// A one-element set is a proper superset only of an empty sequence.
		return !other.Any();
	}

	public bool Overlaps(IEnumerable<T> other)
	{
		return other.Contains(element);
	}

	public bool SetEquals(IEnumerable<T> other)
	{
		bool result = false;
		// True only when other yields at least one item and every item equals element; duplicates
		// are ignored, so {e, e} gives true.
		foreach (T item in other)
		{
			result = AreEqual(element, item);
			if (!result)
			{
				break;
			}
		}
		return result;
	}

	bool ISet<T>.Add(T item)
	{
		throw new System.NotSupportedException(StringTable.qdu(-1702957026));
	}

	public void Clear()
	{
		throw new System.NotSupportedException(StringTable.qdu(-1702957026));
	}

	public bool Contains(T item)
	{
		return AreEqual(element, item);
	}

	public void CopyTo(T[] array, int arrayIndex)
	{
		// Writes one slot; an out-of-range index throws from the array itself.
		array[arrayIndex] = element;
	}

	public bool Remove(T item)
	{
		throw new System.NotSupportedException(StringTable.qdu(-1702957026));
	}

	public int Count
	{
		get
		{
			return 1;
		}
	}

	public bool IsReadOnly
	{
		get
		{
			return true;
		}
	}

	private bool AreEqual(T first, T second)
	{
		// Checks null first so Equals is never called on a null element.
		if (first == null)
		{
			return second == null;
		}
		return first.Equals(second);
	}
}
