/*
 * Holds a list of glyphs being shaped, a cursor index into it, and an optional list of strings
 * kept parallel to it, one per glyph. The substitution methods work on the glyph at the index:
 * they replace it, expand it into several glyphs or merge following glyphs into it, and they
 * adjust length and the text list to match. When skippingMarks is set, a code point with no glyph
 * becomes a placeholder glyph. ReplaceWithSequence also moves a new glyph in front of the Thai
 * above-marks that come before it.
 */
using System;
using System.Collections.Generic;
using System.Text;

internal class GlyphRun
{
	private List<Glyph> glyphs;

	private int offset;

	private int length;

	private int index;

	/// <summary>
	/// Either empty or one entry per glyph; the insert, remove and SetTextRange methods keep the
	/// two lists the same size.
	/// </summary>
	private List<string> texts = new List<string>();

	private bool skippingMarks;

	/// <summary>
	/// The list passed in is used directly, so later changes made here show in the caller's list.
	/// </summary>
	internal GlyphRun(List<Glyph> sg, int st, int en)
	{
		SetGlyphs(sg);
		SetOffset(st);
		SetLength(en);
	}

	internal GlyphRun(Glyph[] sg, int st, int en)
	{
		SetGlyphs(new List<Glyph>());
		Glyph[] array = sg;
		foreach (Glyph item in array)
		{
			GetGlyphs().Add(item);
		}
		SetOffset(st);
		SetLength(en);
	}

	internal GlyphRun()
	{
	}

	internal GlyphRun(List<Glyph> sg)
	{
		SetGlyphs(sg);
		SetOffset(0);
		SetLength(sg.Count);
	}

	/// <summary>
	/// GetRange copies the slice into a new list. The index is moved to match the slice's start and
	/// is negative if the parent's index was before from.
	/// </summary>
	internal GlyphRun(GlyphRun st, int from, int to)
	{
		SetGlyphs(st.GetGlyphs().GetRange(from, to - from));
		if (st.GetTexts().Count > 0)
		{
			SetTexts(st.GetTexts().GetRange(from, to - from));
		}
		SetOffset(0);
		SetLength(to - from);
		SetIndex(st.GetIndex() - from);
	}

	internal List<string> GetTexts()
	{
		if (texts == null)
		{
			texts = new List<string>();
		}
		return texts;
	}

	internal void SetTexts(List<string> fo)
	{
		texts = fo;
	}

	/// <summary>
	/// Creates the list on first use, since the parameterless constructor leaves it unset.
	/// </summary>
	internal List<Glyph> GetGlyphs()
	{
		if (glyphs == null)
		{
			glyphs = new List<Glyph>();
		}
		return glyphs;
	}

	internal void SetGlyphs(List<Glyph> sg)
	{
		glyphs = sg;
	}

	internal int GetOffset()
	{
		return offset;
	}

	internal void SetOffset(int st)
	{
		offset = st;
	}

	internal int GetLength()
	{
		return length;
	}

	internal void SetLength(int en)
	{
		length = en;
	}

	internal int GetIndex()
	{
		return index;
	}

	internal void SetIndex(int wo)
	{
		index = wo;
	}

	internal bool IsSkippingMarks()
	{
		return skippingMarks;
	}

	internal void SetSkippingMarks(bool eo)
	{
		skippingMarks = eo;
	}

	/// <summary>
	/// A glyph counts as marked when its offsetY is not zero. An empty run returns false.
	/// </summary>
	internal bool HasMarkedGlyph()
	{
		bool result = false;
		if (GetGlyphs() != null && GetGlyphs().Count > 0)
		{
			foreach (Glyph item in GetGlyphs())
			{
				if (item.offsetY != 0)
				{
					result = true;
					break;
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Unlike the other setters, this clears texts to null rather than to an empty list.
	/// </summary>
	internal void ResetGlyphs(List<Glyph> sg)
	{
		SetGlyphs(sg);
		SetOffset(0);
		SetLength(sg.Count);
		SetTexts(null);
	}

	/// <summary>
	/// cps must hold at least one code point. Example: index 4 and three code points put the new
	/// glyphs at 4, 5 and 6, set the index to 6 and add 2 to the length.
	/// </summary>
	internal virtual void ReplaceWithSequence(BinaryTableReader icu, int[] cps)
	{
		int code = cps[0];
		Glyph value = icu.GetGlyph(code);
		GetGlyphs()[GetIndex()] = value;
		if (cps.Length <= 1)
		{
			return;
		}
		IList<Glyph> list = new List<Glyph>(cps.Length - 1);
		for (int i = 1; i < cps.Length; i++)
		{
			code = cps[i];
			value = icu.GetGlyph(code);
			list.Add(value);
		}
		InsertGlyphs(GetIndex() + 1, list);
		SetIndex(GetIndex() + (cps.Length - 1));
		SetLength(GetLength() + (cps.Length - 1));
		if (!IsSkippingMarks() || cps.Length <= 1)
		{
			return;
		}
		// end is one past the last new glyph and start is the glyph before it. start then moves
		// back over any Thai above-marks that come directly before it.
		int end = GetIndex() - 1 + 2;
		int start = end - 2;
		while (start > 0 && IsThaiAboveMark(GetGlyphs()[start - 1].GetCodePoint()))
		{
			start--;
		}
		// Only when above-marks were found: the glyph at end - 2 moves to start, and those marks
		// shift one place right. Example: [M1, M2, G0, G1] becomes [G0, M1, M2, G1]. The marks'
		// text plus a fixed Thai character is then stored for every position from start to end -
		// 1.
		if (start + 2 < end)
		{
			Glyph moved = GetGlyphs()[end - 2];
			MoveGlyphs(start + 1, start, end - start - 2);
			ReplaceGlyph(start, moved);
			StringBuilder stringBuilder = new StringBuilder();
			int position = start + 1;
			while (position <= end - 2)
			{
				if (position <= GetGlyphs().Count - 1)
				{
					stringBuilder.Append(char.ConvertFromUtf32(GetGlyphs()[position].GetCodePoint()));
				}
				position++;
			}
			stringBuilder.Append('ำ');
			SetTextRange(start, end, stringBuilder.ToString());
		}
	}

	/// <summary>
	/// Merges the current glyph and uCharsLength glyphs found ahead by the cursor into the glyph
	/// for cp. That glyph keeps the joined characters of all of them, and the length shrinks by
	/// uCharsLength. Example: "f" followed by "i" with a count of 1 gives one glyph whose
	/// characters are "fi".
	/// </summary>
	internal virtual void ComposeGlyphs(BinaryTableReader icu, int uCharsOffset, int uCharsLength, int cp)
	{
		Cursor cursor = new Cursor();
		cursor.SetSection(this);
		cursor.SetIndex(GetIndex());
		StringBuilder stringBuilder = new StringBuilder();
		int index = -1;
		Glyph glyph = GetGlyphs()[GetIndex()];
		if (glyph.GetChars() != null)
		{
			stringBuilder.Append(glyph.GetChars());
		}
		else if (glyph.GetCodePoint() > -1)
		{
			stringBuilder.Append(char.ConvertFromUtf32(glyph.GetCodePoint()));
		}
		for (int i = 0; i < uCharsLength; i++)
		{
			cursor.SeekForward(icu, uCharsOffset);
			index = cursor.GetIndex();
			glyph = GetGlyphs()[index];
			if (glyph.GetChars() != null)
			{
				stringBuilder.Append(glyph.GetChars());
			}
			else if (glyph.GetCodePoint() > -1)
			{
				stringBuilder.Append(char.ConvertFromUtf32(glyph.GetCodePoint()));
			}
			// After the removal the later glyphs shift left, so the cursor steps back one place
			// and the next forward seek starts from the right spot.
			index = cursor.GetIndex();
			cursor.SetIndex(index - 1);
			RemoveGlyphAt(index);
		}
		char[] array = new char[stringBuilder.Length];
		Array.Copy(stringBuilder.ToString().ToCharArray(), 0, array, 0, stringBuilder.Length);
		Glyph composed = icu.GetGlyph(cp);
		// With skippingMarks set, a code point that maps to a glyph with code point 0 becomes a
		// placeholder glyph with id -1 and width 0.
		if (IsSkippingMarks() && composed.GetCodePoint() == 0)
		{
			composed = new Glyph(-1, cp, 0f);
		}
		composed.SetChars(array);
		GetGlyphs()[GetIndex()] = composed;
		SetLength(GetLength() - uCharsLength);
	}

	private void RemoveGlyphAt(int index)
	{
		GetGlyphs().RemoveAt(index);
		if (GetTexts().Count > 0)
		{
			GetTexts().RemoveAt(index);
		}
	}

	/// <summary>
	/// The characters are taken from the first source available: the old glyph's own characters,
	/// then the replacement's code point, then the old glyph's code point. The placeholder swap
	/// happens only in the first case.
	/// </summary>
	internal virtual void SubstituteGlyph(BinaryTableReader icu, int cp)
	{
		Glyph glyph = GetGlyphs()[GetIndex()];
		Glyph replacement = icu.GetGlyph(cp);
		if (glyph.GetChars() != null)
		{
			if (IsSkippingMarks() && replacement.GetCodePoint() == 0)
			{
				replacement = new Glyph(-1, cp, 0f);
			}
			replacement.SetChars(glyph.GetChars());
		}
		else if (replacement.GetCodePoint() > -1)
		{
			replacement.SetChars(char.ConvertFromUtf32(replacement.GetCodePoint()).ToCharArray());
		}
		else if (glyph.GetCodePoint() > -1)
		{
			replacement.SetChars(char.ConvertFromUtf32(glyph.GetCodePoint()).ToCharArray());
		}
		GetGlyphs()[GetIndex()] = replacement;
	}

	internal virtual Glyph ReplaceGlyph(int index, Glyph sg)
	{
		Glyph result = default(Glyph);
		GetGlyphs()[index] = sg;
		result = sg;
		return result;
	}

	internal virtual GlyphRun Slice(int from, int to)
	{
		GlyphRun slice = new GlyphRun();
		slice.SetOffset(0);
		slice.SetLength(to - from);
		slice.SetGlyphs(GetGlyphs().GetRange(from, to - from));
		// The texts are copied only if the source has them; otherwise the slice gets an empty
		// list, so its length stays consistent.
		slice.SetTexts((GetTexts().Count > 0) ? new List<string>(GetTexts().GetRange(from, to - from)) : new List<string>());
		return slice;
	}

	/// <summary>
	/// Copies the glyph references, offset and length, but not the index or skippingMarks.
	/// </summary>
	internal virtual void CopyFrom(GlyphRun st)
	{
		GetGlyphs().Clear();
		for (int i = 0; i < st.GetGlyphs().Count; i++)
		{
			GetGlyphs().Add(st.GetGlyphs()[i]);
		}
		if (GetTexts().Count > 0)
		{
			GetTexts().Clear();
		}
		if (st.GetTexts() != null)
		{
			if (GetTexts() == null)
			{
				SetTexts(new List<string>());
			}
			for (int j = 0; j < st.GetTexts().Count; j++)
			{
				GetTexts().Add(st.GetTexts()[j]);
			}
		}
		SetOffset(st.GetOffset());
		SetLength(st.GetLength());
	}

	/// <summary>
	/// On first use the texts list is filled with one null per glyph, so the indexes from..to-1
	/// exist before they are set.
	/// </summary>
	internal virtual void SetTextRange(int from, int to, string font)
	{
		if (GetTexts().Count == 0)
		{
			SetTexts(new List<string>(GetGlyphs().Count));
			for (int i = 0; i < GetGlyphs().Count; i++)
			{
				GetTexts().Add(null);
			}
		}
		for (int j = from; j < to; j++)
		{
			GetTexts()[j] = font;
		}
	}

	private void InsertGlyphs(int index, IList<Glyph> sg)
	{
		// Inserting in reverse at the same index keeps sg in its original order.
		for (int i = sg.Count - 1; i >= 0; i--)
		{
			GetGlyphs().Insert(index, sg[i]);
		}
		if (GetTexts().Count != 0)
		{
			for (int i = 0; i < sg.Count; i++)
			{
				GetTexts().Insert(index, null);
			}
		}
	}

	private void MoveGlyphs(int to, int from, int length)
	{
		// The run is copied out before writing, so the source and target ranges may overlap.
		IList<Glyph> list = new List<Glyph>(length);
		for (int i = 0; i < length; i++)
		{
			list.Add(GetGlyphs()[from + i]);
		}
		for (int j = 0; j < length; j++)
		{
			GetGlyphs()[to + j] = list[j];
		}
	}

	private bool IsThaiAboveMark(int cp)
	{
		// The & -129 clears the bit worth 128, so a code point 128 above one of the inclusive
		// ranges also matches.
		return IsInRanges(cp & -129, 3636, 3639, 3655, 3662, 3633, 3633);
	}

	private bool IsInRanges(int cp, int from, int to, int from2, int to2, int from3, int to3)
	{
		if (!IsInRange(cp, from, to))
		{
			if (!IsInRange(cp, from2, to2))
			{
				return IsInRange(cp, from3, to3);
			}
		}
		return true;
	}

	private bool IsInRange(int cp, int from, int to)
	{
		if (cp < from)
		{
			return false;
		}
		return cp <= to;
	}
}
