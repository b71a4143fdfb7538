/*
 * Walks an ImageFrameCollection by index and caches the item at the current position. The
 * constructor calls Reset, which puts the index at -1. MoveNext advances the index while a next
 * item exists. UpdateCurrent stores null whenever the index is outside the collection.
 */
using System;
using System.Collections;

internal class CollectionEnumerator:IEnumerator {
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private ImageFrameCollection collection;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Object current;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Int32 index;

	public CollectionEnumerator(ImageFrameCollection on)
	{
		if (on == null)
			throw new Exception(StringResolver.Decode(-75901179));
		collection = on;
		Reset();
	}
	protected ImageFrameCollection GetCollection()
	{
		return collection;
	}
	protected int GetIndex()
	{
		return index;
	}
	/// <summary>
	/// Changes only the index; the cached item stays the same until MoveNext or Reset refreshes it.
	/// </summary>
	protected void SetIndex(Int32 on)
	{
		if (index != on)
		{ index = on; }
	}
	object IEnumerator.Current {
		get {
			return current;
		}
	}
	public bool MoveNext()
	{
		// Count is read on every call. With two frames, MoveNext returns true twice and then
		// false, leaving the last frame as the current item.
		Boolean hasNext = index + 1 < GetCollection().Count;
		if (hasNext) {
			index = index + 1;
			UpdateCurrent();
		}
		return hasNext;
	}
	public void Reset()
	{
		index = -1;
		UpdateCurrent();
	}
	public PdfObject GetCurrentItem()
	{
		return (PdfObject)current;
	}
	private void UpdateCurrent()
	{
		current = index < 0 || index >= GetCollection().Count ? null : GetCollection()[index];
	}
}
