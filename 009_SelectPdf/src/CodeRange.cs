/*
 * Maps 16-bit codes in an inclusive range to output codes and serializes itself to and from a
 * binary stream. Codes are mapped either by adding a signed offset or by looking up a substitute
 * table and adding the offset to that entry. Equality and hashing use only the two range bounds,
 * so ranges with different offsets or tables compare equal.
 */
using System;

internal sealed class CodeRange
{
	private UInt16 firstCode;
	private UInt16 lastCode;
	private Int16 codeOffset;
	private UInt16[] substitutes;
	public CodeRange(UInt16 firstGlyph, UInt16 lastGlyph, Int16 offset)
	{
		firstCode = firstGlyph;
		lastCode = lastGlyph;
		codeOffset = offset;
	}

	public CodeRange(UInt16 firstGlyph, UInt16 lastGlyph, Int16 offset, UInt16[] substitute) : this(firstGlyph, lastGlyph, offset)
	{
		substitutes = substitute;
	}

	/// <summary>
	/// True when the last code is at or above glyph; firstCode is not checked.
	/// </summary>
	public bool EndsAtOrAfter(UInt16 glyph)
	{
		return lastCode >= glyph;
	}
	public UInt16 Map(UInt16 glyph)
	{
		// Codes outside the range map to 0, the same result as a missing or zero substitute.
		if (glyph < firstCode || glyph > lastCode)
		{
			return 0;
		}
		if (substitutes == null)
		{
			// The sum wraps modulo 65536: an offset of -5 casts to 65531, so code 10 maps to 5.
			return (UInt16)(glyph + (UInt16)codeOffset);
		}
		// The index is relative to firstCode: with firstCode 20, glyph 22 reads substitutes[2].
		int num = glyph - firstCode;
		if (num >= substitutes.Length || substitutes[num] == 0)
		{
			return 0;
		}
		return (UInt16)((UInt16)substitutes[num] + (UInt16)codeOffset);
	}
	public void WriteTo(BinarySerializer writer)
	{
		writer.WriteUInt16(firstCode);
		writer.WriteUInt16(lastCode);
		writer.WriteInt16(codeOffset);
		if (substitutes != null)
		{
			writer.WriteUInt16((UInt16)substitutes.Length);
			for (int i = 0; i < substitutes.Length; i++)
			{
				writer.WriteUInt16(substitutes[i]);
			}
			return;
		}
		// With no table a zero count is written, and ReadFrom allocates nothing when it reads a
		// zero count.
		writer.WriteUInt16((UInt16)0);
	}
	public void ReadFrom(BinaryPacketReader rdr)
	{
		// Fields are read in the order WriteTo writes them.
		firstCode = rdr.ReadUInt16();
		lastCode = rdr.ReadUInt16();
		codeOffset = rdr.ReadInt16();
		UInt16 num = rdr.ReadUInt16();
		if (num > 0)
		{
			substitutes = new UInt16[(int)num];
			for (int i = 0; i < num; i++)
			{
				substitutes[i] = rdr.ReadUInt16();
			}
		}
	}
	public override int GetHashCode()
	{
		return (391 + firstCode.GetHashCode()) * 23 + lastCode.GetHashCode();
	}
	public override bool Equals(object obj)
	{
		CodeRange other = obj as CodeRange;
		if (other == null)
		{
			return false;
		}
		return firstCode == other.firstCode && lastCode == other.lastCode;
	}
}
