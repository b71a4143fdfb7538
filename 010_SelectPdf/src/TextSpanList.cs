/*
 * Keeps a list of code units, an active range [Start, End) and a Cursor, plus an optional Styles
 * list that runs parallel to Parts and holds a substitution per unit. Glyph substitution acts at
 * Cursor: ReplaceRange merges several units into one, ApplyTransform swaps one unit, and
 * ApplyTransforms expands one unit into several. Each of these keeps the replaced units'
 * characters on the new code and adjusts End, and Cursor where needed. Any change to Parts must
 * keep Styles the same length, which Add, Insert and InsertRange do by adding nulls. GetText
 * rebuilds text through SegmentEnumerator chunks and prefers a chunk's substitution over its
 * units.
 */
using System;
using System.Collections.Generic;
using System.Text;

/// <summary>
/// A sequence of code units with optional per-unit substitution strings.
/// </summary>
public sealed partial class TextSpanList
{
	/// <summary>
	/// Start and End bound the active range used by ToString, Filter, Equals and GetHashCode;
	/// Cursor is the position the replace methods act on.
	/// </summary>
	public int Start;
	public int End;
	public int Cursor;

	/// <summary>
	/// Parent code units
	/// </summary>

	protected internal IList<Bit> Parts;
	/// <summary>
	/// Per character substitutions
	/// </summary>

	protected internal IList<StyleTag> Styles;

	public TextSpanList()
	{
		this.Parts = new List<Bit>();
	}

	public TextSpanList(IList<Bit> codes)
	{
		this.Parts = codes;
		this.Start = 0;
		this.End = codes.Count;
	}

	public TextSpanList(IList<Bit> codes, int start, int end)
	{
		this.Parts = codes;
		this.Start = start;
		this.End = end;
	}

	protected internal TextSpanList(IList<Bit> codes, IList<StyleTag> substitutions, int start, int end) : this(codes, start, end)
	{
		this.Styles = substitutions;
	}

	/// <summary>
	/// Parts and Styles are shared with seq, not copied, so edits through either object affect
	/// both; CopyFrom copies the elements instead.
	/// </summary>
	public TextSpanList(TextSpanList seq)
	{
		this.Parts = seq.Parts;
		this.Styles = seq.Styles;
		this.Start = seq.Start;
		this.End = seq.End;
		this.Cursor = seq.Cursor;
	}

	public string GetText(int first, int last)
	{
		SegmentEnumerator itr = new SegmentEnumerator(this, first, last);
		StringBuilder output = new StringBuilder();
		while(itr.HasMore())
		{
			TextChunk run = itr.ReadSegment();
			// A chunk with a substitution string emits that string once in place of its units;
			// otherwise each unit in the chunk adds its own text.
			if(run.Text != null)
				output.Append(run.Text);
			else
			{
				for(int j = run.StartIndex; j < run.EndIndex; j++)
					output.Append(this.Parts[j].ToText());
			}
		}

		return output.ToString();
	}

	public override string ToString()
	{
		return this.GetText(this.Start, this.End);
	}

	public Bit GetPart(int index)
	{
		return this.Parts[index];
	}

	public Bit SetPart(int index, Bit code)
	{
		return this.Parts[index] = code;
	}

	public void Add(Bit code)
	{
		this.Parts.Add(code);
		if(this.Styles != null)
			this.Styles.Add(null);
	}

	public void Insert(int index, Bit code)
	{
		StreamHelper.InsertAt(Parts, index, code);
		if(Styles != null)
			StreamHelper.InsertAt(Styles, index, null);

	}

	public void Reset(IList<Bit> codes)
	{
		// The given codes are copied into a new list and the styles are dropped, so the sequence
		// restarts unstyled over all the codes.
		this.Parts = new List<Bit>(codes);
		this.Start = 0;
		this.End = codes.Count;
		this.Styles = null;
	}

	public void CopyFrom(TextSpanList seq)
	{
		// Parts is cleared in place, so any object sharing this list through the copy constructor
		// also sees the new contents.
		this.Parts.Clear();
		StreamHelper.AddAll(Parts, seq.Parts);

		if(seq.Styles != null)
		{
			if(this.Styles == null)
				this.Styles = new List<StyleTag>();
			else
				this.Styles.Clear();

			StreamHelper.AddAll(Styles, seq.Styles);
		}
		else
			this.Styles = null;

		this.Start = seq.Start;
		this.End = seq.End;
	}

	public int GetCount()
	{
		return this.Parts.Count;
	}

	/// <summary>
	/// Replaces the code unit at the cursor and <paramref name="count"/> following matched code units
	/// with the code unit at <paramref name="codeIndex"/> of <paramref name="nov"/>.
	/// </summary>
	/// <param name="nov"></param>
	/// <param name="src"></param>
	/// <param name="count">the number of code units to be replaced</param>
	/// <param name="codeIndex">an index of the new code unit</param>

	public void ReplaceRange(ISampleSource nov, int src, int count, int codeIndex)
	{
		CacheBase.MatchContext context = new CacheBase.MatchContext();
		context.Owner = this;
		context.Position = this.Cursor;

		StringBuilder workingBuffer = new StringBuilder();
		// Each merged unit's text comes from its stored chars if present, otherwise from its
		// Unicode value; a unit with neither adds nothing.
		Bit actualCode = this.Parts[this.Cursor];
		if(actualCode.GetChars() != null)
			workingBuffer.Append(actualCode.GetChars());
		else if(actualCode.HasUnicode())
			workingBuffer.Append(CharUtil.ToChars(actualCode.GetUnicode()));

		for(int i = 0; i < count; i++)
		{
			context.Advance(nov, src);
			actualCode = this.Parts[context.Position];
			if(actualCode.GetChars() != null)
				workingBuffer.Append(actualCode.GetChars());
			else if(actualCode.HasUnicode())
				workingBuffer.Append(CharUtil.ToChars(actualCode.GetUnicode()));

			// The matched unit is removed and Position is stepped back, so the next Advance starts
			// from the unit before the gap left by the removal.
			this.RemovePart(context.Position--);
		}

		//UTF-16
		char[] buff = new char[workingBuffer.Length];
		StreamHelper.CopyChars(workingBuffer, 0, workingBuffer.Length, buff, 0);
		Bit subApt = nov.GetCode(codeIndex);
		subApt.SetChars(buff);

		this.Parts[this.Cursor] = subApt;
		// Example: with Cursor 2 and count 2, the unit at 2 and the next two matched units are
		// merged; those two are removed, the new code at 2 carries all their characters, and End
		// drops by 2.
		End -= count;
	}

	/// <summary>
	/// Replaces the code unit at position <see cref="Cursor"/> with a code unit of <paramref name="nov"/>.
	/// </summary>
	/// <param name="nov"></param>
	/// <param name="codeIndex">an index of the new code unit</param>

	public void ApplyTransform(ISampleSource nov, int codeIndex)
	{
		Bit temp = this.Parts[this.Cursor];
		Bit replace = nov.GetCode(codeIndex);
		// Characters come from the old unit's stored chars first, then from the new code's own
		// Unicode value, then from the old unit's Unicode value.
		if(temp.GetChars() != null)
			replace.SetChars(temp.GetChars());
		else if(replace.HasUnicode())
			replace.SetChars(CharUtil.ToChars(replace.GetUnicode()));
		else if(temp.HasUnicode())
			replace.SetChars(CharUtil.ToChars(temp.GetUnicode()));

		this.Parts[this.Cursor] = replace;
	}

	/// <summary>
	/// Replaces the code unit at position <see cref="Cursor"/> with the code units of <paramref name="nov"/>
	/// at the given indices.
	/// </summary>
	/// <param name="nov"></param>
	/// <param name="codeIndices">an array of indices of the new code units</param>

	public void ApplyTransforms(ISampleSource nov, int[] codeIndices)
	{
		int i, j;

		int index = codeIndices[0];
		Bit beingReplaced = this.Parts[this.Cursor];

		Bit replex = nov.GetCode(index);
		this.Parts[this.Cursor] = replex;

		if(codeIndices.Length > 1)
		{
			IList<Bit> inserts = new List<Bit>(codeIndices.Length - 1);
			for(i = 1; i < codeIndices.Length; i++)
			{
				index = codeIndices[i];
				replex = nov.GetCode(index);

				inserts.Add(replex);
			}
			// The additional codes go right after Cursor, and InsertRange also inserts null styles
			// so Styles stays aligned.
			this.InsertRange(Cursor + 1, inserts);

			if(this.Styles != null)
			{
				// All units produced from one original share one StyleTag holding that unit's
				// string, unless the original unit already had a style.
				if(this.Styles[this.Cursor] == null)
					this.Styles[this.Cursor] = new StyleTag(beingReplaced.GetString());
				for(j = 0; j < inserts.Count; j++)
					this.Styles[this.Cursor + 1 + j] = this.Styles[this.Cursor];
			}

			// Example: three indices at Cursor 5 leave new units at 5, 6 and 7, move Cursor to 7
			// and raise End by 2.
			this.Cursor += codeIndices.Length - 1;
			this.End += codeIndices.Length - 1;
		}
	}

	public TextSpanList Filter(IElementFilter filter)
	{
		bool foundNonIncludable = false;
		IList<Bit> s = new List<Bit>(this.End - this.Start);
		IList<StyleTag> s2 = this.Styles != null ? new List<StyleTag>(this.End - this.Start) : null;
		for(int i = this.Start; i < this.End; i++)
		{
			if(filter.Matches(this.Parts[i]))
			{
				s.Add(this.Parts[i]);
				if(s2 != null)
					s2.Add(this.Styles[i]);
			}
			else
				foundNonIncludable = true;
		}

		// When every unit in the range matches, this same object is returned; otherwise a new list
		// holds only the matches, with Start 0 and End at its count.
		if(foundNonIncludable)
			return new TextSpanList(s, s2, 0, s.Count);
		else
			return this;
	}

	public void SetStyle(int first, int limit, string substitution)
	{
		// Styles is created on first use with one null per unit, so every index in Parts has a
		// slot.
		if(this.Styles == null)
		{
			this.Styles = new List<StyleTag>(this.Parts.Count);
			for(int i = 0; i < this.Parts.Count; i++)
				this.Styles.Add(null);
		}
		// One StyleTag instance is shared by every unit in [first, limit).
		StyleTag subIt = new StyleTag(substitution);
		for(int i = first; i < limit; i++)
			this.Styles[i] = subIt;
	}

	public IEnumerator<TextChunk> GetChunks()
	{
		return new SegmentEnumerator(this);
	}

	public override bool Equals(object obj)
	{
		if((object)this == obj)
			return true;
		if(obj == null || this.GetType() != obj.GetType())
			return false;

		TextSpanList rhs = (TextSpanList)obj;
		// Only the active ranges are compared, position by position from each Start, so lists with
		// different offsets but equal contents are equal; if one has Styles and the other does
		// not, they are unequal.
		if((this.End - this.Start) != (rhs.End - rhs.Start))
			return false;

		if(this.Styles == null && rhs.Styles != null || this.Styles != null && rhs.Styles == null)
			return false;

		for(int i1 = this.Start; i1 < this.End; i1++)
		{
			int i2 = (rhs.Start + i1) - Start;
			Bit code = this.GetPart(i1);
			Bit outCode = rhs.GetPart(i2);
			if(code == null && outCode != null || code != null && !code.Equals(outCode))
				return false;

			StyleTag overlay = this.Styles == null ? null : this.Styles[i1];
			StyleTag otherOverlay = rhs.Styles == null ? null : rhs.Styles[i2];
			if(overlay == null && otherOverlay != null || overlay != null && !overlay.Equals(otherOverlay))
				return false;
		}

		return true;
	}

	public override int GetHashCode()
	{
		int hashCode = 0;
		// The range length goes into the hash first, followed by each unit in range and, when Styles
		// exists, each style, with a null style adding nothing.
		hashCode = 31 * hashCode + (End - Start);

		for(int i = this.Start; i < this.End; i++)
		{
			hashCode = 31 * hashCode + this.Parts[i].GetHashCode();
		}

		if(this.Styles != null)
		{
			for(int i = this.Start; i < this.End; i++)
			{
				hashCode *= 31;
				if(this.Styles[i] != null)
					hashCode += this.Styles[i].GetHashCode();
			}
		}

		return hashCode;
	}

	private void InsertRange(int index, IList<Bit> inserts)
	{
		StreamHelper.InsertAll(this.Parts, index, inserts);

		if(this.Styles != null)
			for(int i = 0; i < inserts.Count; i++)
				StreamHelper.InsertAt(this.Styles, index, null);
	}

	/// <summary>
	/// Inner class that houses a <see cref="System.String"/> object.
	/// </summary>
	/// <remarks>
	/// <p>Stores substitution strings tied to the code units in <see cref="TextSpanList.Parts"/>.</p>
	/// </remarks>

	protected internal sealed class StyleTag
	{
		public string Key;

		public StyleTag(string chars)
		{
			this.Key = chars;
		}
		public override bool Equals(object obj)
		{
			if((object)this == obj)
				return true;
			if(obj == null || this.GetType() != obj.GetType())
				return false;

			StyleTag rhs = (StyleTag)obj;
			return (Key == null ? rhs.Key == null : Key.Equals(rhs.Key));
		}

		public override int GetHashCode()
		{
			int hashCode = 31;
			StyleTag me = this;
			// The hash is 31 times the key's hash, or 0 for a null key.
			hashCode = hashCode * (me.Key == null ? 0 : me.Key.GetHashCode());
			return hashCode;
		}
	}

	/// <summary>
	/// Inner class to store run data.
	/// </summary>

	public sealed class TextChunk
	{
		public int StartIndex;
		public int EndIndex;
		/// <summary>
		/// A null Text means the chunk's units supply their own text.
		/// </summary>
		public string Text;
		public bool IsBreak;

		public TextChunk(int startIndex, int limitIndex, string substitution)
		{
			this.StartIndex = startIndex;
			this.EndIndex = limitIndex;
			this.Text = substitution;
		}
	}

	/// <summary>
	/// Functional interface for use in filtering.
	/// </summary>

	public interface IElementFilter
	{
		bool Matches(Bit candidateObject);
	}
}
