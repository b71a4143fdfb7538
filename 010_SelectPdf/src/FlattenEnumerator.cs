/*
 * Enumerates a list of values and replaces each reference entry with the result of
 * OrderedEntry.Resolve(true) as it is reached. Dispose and Reset pass straight through to the
 * list's own enumerator.
 */
using System.Collections.Generic;

internal sealed class FlattenEnumerator : System.Collections.Generic.IEnumerator<Value>, System.IDisposable, System.Collections.IEnumerator {
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private System.Collections.Generic.IEnumerator<Value> inner;
	[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
	private Value current;
	/// <summary>
	/// The enumerator is taken from the list at construction, so it follows that list's rules if
	/// the list changes later.
	/// </summary>
	internal FlattenEnumerator(System.Collections.Generic.IList<Value> values) { inner = values.GetEnumerator(); }
	public void Dispose() { inner.Dispose(); }
	/// <summary>
	/// The resolved value is stored in current, so each reference is resolved once per step rather
	/// than on every read of Current.
	/// </summary>
	public bool MoveNext() {
		// Lazily dereference indirect objects here.
		if (inner.MoveNext()) { Value value = inner.Current; if (value.IsReference()) { value = ((OrderedEntry) value).Resolve(true); }  SetCurrent(value); return true; } return false;
	}

	public void Reset() { inner.Reset(); }
	public Value Current { get { return current; } }
	private void SetCurrent(Value value) { current = value; }
	object System.Collections.IEnumerator.Current { get { return Current; } }
}
