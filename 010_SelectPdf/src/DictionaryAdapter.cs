/*
 * Presents an existing non-generic dictionary through the DictionaryBase contract by forwarding
 * each overridden member straight to it. The adapter holds no state besides that reference.
 * Because nothing is copied, later changes to the wrapped dictionary show through the adapter.
 * Size, synchronisation and lookup behaviour are those of the wrapped instance. Only reading
 * members are overridden here, and GetValue is the one path that fetches a value by key.
 */
using System;
using System.Collections;

/// <summary>
/// An adapter around an IDictionary that exposes the wrapped dictionary through
/// the dictionary base class, forwarding all reads to the underlying dictionary.
/// </summary>
internal sealed class DictionaryAdapter : DictionaryBase
{
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private readonly IDictionary dictionary;

	/// <summary>
	/// Creates an adapter around the supplied dictionary.
	/// </summary>
	/// <param name="dictionary"></param>
	public DictionaryAdapter(IDictionary dictionary)
	{
		// No null check and no copy are made.
		this.dictionary = dictionary;
	}

	public override bool Contains(object item)
	{
		// IDictionary.Contains tests keys, not values, so this answers whether item is a key.
		return dictionary.Contains(item);
	}

	public override void CopyTo(Array array, int index)
	{
		// Writes elements in whatever form the wrapped dictionary's CopyTo produces, with its own
		// bounds and type checks.
		dictionary.CopyTo(array, index);
	}

	/// <summary>
	/// Gets the number of elements contained in the <see cref="T:System.Collections.IDictionary" />.
	/// </summary>
	/// <value>The number of elements contained in the <see cref="T:System.Collections.IDictionary" />.</value>
	public override int Count
	{
		get
		{
			return dictionary.Count;
		}
	}

	/// <summary>
	/// Returns an enumerator that iterates through the elements of the underlying dictionary.
	/// </summary>
	/// <returns>An enumerator for the <see cref="T:System.Collections.IDictionary" />.</returns>
	public override IDictionaryEnumerator GetEnumerator()
	{
		// Changing the wrapped dictionary during enumeration follows that dictionary's own rules.
		return dictionary.GetEnumerator();
	}

	/// <summary>
	/// Gets a value indicating whether the object has a fixed size. 
	/// </summary>
	/// <returns>true if object has a fixed size; otherwise, false.</returns>
	public override bool IsFixedSize
	{
		get
		{
			return dictionary.IsFixedSize;
		}
	}

	/// <summary>
	/// Gets a value indicating whether access to the object is synchronized (thread safe).
	/// </summary>
	/// <returns>true if access to the object is synchronized (thread safe); otherwise, false.</returns>
	public override bool IsSynchronized
	{
		get
		{
			return dictionary.IsSynchronized;
		}
	}

	/// <summary>
	/// Gets an object that can be used to synchronize access to the object.
	/// </summary>
	/// <returns>An object that can be used to synchronize access to the object.</returns>
	public override object SyncRoot
	{
		get
		{
			// Locking this locks the same object that users of the wrapped dictionary would lock.
			return dictionary.SyncRoot;
		}
	}

	/// <summary>
	/// Gets an <see cref="T:System.Collections.ICollection" /> containing the keys of the <see cref="T:System.Collections.IDictionary" />.
	/// </summary>
	/// <returns>An <see cref="T:System.Collections.ICollection" /> containing the keys of the object that implements
	/// <see cref="T:System.Collections.IDictionary" />.</returns>
	public override ICollection Keys
	{
		get
		{
			// Returned as the wrapped dictionary gives it, without copying.
			return dictionary.Keys;
		}
	}

	/// <summary>
	/// Gets an <see cref="T:System.Collections.ICollection" /> containing the values in the <see cref="T:System.Collections.IDictionary" />.
	/// </summary>
	/// <returns>An <see cref="T:System.Collections.ICollection" /> containing the values in the object that implements 
	/// <see cref="T:System.Collections.IDictionary" />.</returns>
	public override ICollection Values
	{
		get
		{
			return dictionary.Values;
		}
	}

	/// <summary>
	/// Gets an element in the underlying <see cref="T:System.Collections.IDictionary" /> with the specified key.
	/// </summary>
	/// <param name="key"></param>
	/// <returns>The element in the underlying <see cref="T:System.Collections.IDictionary" /> with the specified key.</returns>
	protected override object GetValue(object key)
	{
		// What a missing key yields is decided by the wrapped dictionary's indexer.
		return dictionary[key];
	}
}
