/*
 * Resolves string ids: ids in the standard range come from StandardStrings, and the rest are
 * shifted down by the standard count and read from the data on first use. Each read string is then
 * cached by index.
 */
using System.IO;
using System.Runtime.CompilerServices;

#pragma warning disable 1591

internal sealed class StringTable3 : SequenceDecoder
{
	private string[] cache;

	[IndexerName("Text")]
	public string this[ushort a]
	{
		get
		{
			if (StandardStrings.IsStandard(a))
			{
				return StandardStrings.GetStandardString(a);
			}
			// An id equal to the standard count maps to index 0.
			a = (ushort)(a - StandardStrings.GetStandardCount());
			return GetString(a);
		}
	}

	private string ReadStringAt(BinaryDataReader2 a, uint c, int e)
	{
		a.PushPosition();
		// The offset is relative to GetLimit; PushPosition and PopPosition restore the reader so
		// the caller's read position is unchanged.
		long i = GetLimit() + c;
		a.Seek(i, SeekOrigin.Begin);
		string p = a.ReadString(e);
		a.PopPosition();
		return p;
	}

	private string GetString(int a)
	{
		if (cache[a] == null)
		{
			cache[a] = ReadStringAt(Fetch(), GetValues()[a], ComputeDelta(a));
		}
		return cache[a];
	}

	public override void Apply(BinaryDataReader2 a)
	{
		base.Apply(a);
		if (GetTagNumber() == 0)
		{
			return;
		}
		// One cache slot per entry; no cache is allocated when the count is zero.
		cache = new string[GetTagNumber()];
	}
}
