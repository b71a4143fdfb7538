/*
 * Wraps a non-null array of glyph IDs with a range-checked indexer, a length, a deep copy and a
 * cursor factory.
 */
using System;
using System.Diagnostics;

internal sealed class IntSequence : CloneableCursor
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private int[] glyphIds;

	internal IntSequence(int[] glyphIds)
	{
		if (glyphIds == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75599764));
		}
		this.glyphIds = glyphIds;
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	public override int this[int index]
	{
		get
		{
			// Valid indexes run from 0 to Length minus 1; index 3 on a length-3 sequence throws.
			if (index < 0 || index >= glyphIds.Length)
			{
				throw new ArgumentOutOfRangeException(StringResolver.Decode(-75599749), StringResolver.Decode(-75599754));
			}
			return glyphIds[index];
		}
	}

	public int Length()
	{
		var result = glyphIds.Length;
		return result;
	}

	public override CloneableCursor Duplicate()
	{
		var tmp = MemberwiseClone() as IntSequence;
		// The array is cloned so the copy and the original never share element storage.
		tmp.glyphIds = (int[])glyphIds.Clone();
		var result = tmp;
		return result;
	}

	internal override ObjectArray2 CreateCursor()
	{
		var result = new ObjectArray2(glyphIds);
		return result;
	}
}
