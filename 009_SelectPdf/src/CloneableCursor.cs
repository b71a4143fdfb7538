/*
 * Base for cursors over indexed int values; ICloneable.Clone forwards to the typed Duplicate.
 */
using System;
using System.Diagnostics;

internal abstract class CloneableCursor : ICloneable
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public abstract int this[int index] { get; }

	public abstract CloneableCursor Duplicate();

	object ICloneable.Clone()
	{
		return Duplicate();
	}

	internal abstract ObjectArray2 CreateCursor();
}
