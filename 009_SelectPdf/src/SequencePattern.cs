/*
 * A coded pattern of glyph ids, stored on disk as a code, a count that is one more than the number
 * of ids, and then the ids themselves. MatchAt tests whether the ids appear consecutively in an
 * ObjectArray from a given offset.
 */
#pragma warning disable 1591

internal sealed class SequencePattern : DocumentElement
{
	private ushort[] components;

	private ushort code;

	public ushort Code()
	{
		return code;
	}

	private void SetCode(ushort a)
	{
		code = a;
	}

	public int PatternLength()
	{
		return components.Length;
	}

	public bool MatchAt(ObjectArray a, int c)
	{
		for (int e = 0; e < components.Length; e++)
		{
			// A pattern running past the end of the array fails; an empty pattern matches at any
			// offset.
			if (e + c >= a.GetCount() || components[e] != a[e + c].GetId())
			{
				return false;
			}
		}
		return true;
	}

	public override void ReadFrom(BinaryPacketReader a)
	{
		SetCode(a.ReadUInt16());
		// A stored count of 3 gives two components; a stored 0 wraps to 65535 in the ushort cast.
		ushort c = (ushort)(a.ReadUInt16() - 1);
		components = new ushort[c];
		for (int e = 0; e < c; e++)
		{
			components[e] = a.ReadUInt16();
		}
	}

	internal override void WriteTo(BinarySerializer a)
	{
		a.WriteUInt16(Code());
		// Writes length plus one, so ReadFrom reads back the same components.
		a.WriteUInt16((ushort)(components.Length + 1));
		for (int c = 0; c < components.Length; c++)
		{
			a.WriteUInt16(components[c]);
		}
	}

	internal override void ReadElements(BinaryPacketReader a)
	{
		ReadFrom(a);
	}
}
