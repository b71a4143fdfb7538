/*
 * Walks a TextSpanList from Start to End and yields chunks covering consecutive positions that
 * share one style tag. Without styles, the whole remaining range is one chunk. With styles, a run
 * whose text still matches its parts is joined with the following matching runs, and its Text is
 * cleared. The position is the only cursor, shared by MoveNext, ReadSegment and Reset.
 */
using System.Collections;
using System.Collections.Generic;

internal sealed class SegmentEnumerator
	: IEnumerator<TextSpanList.TextChunk>
{
	[System.Diagnostics.DebuggerBrowsable(
		System.Diagnostics.DebuggerBrowsableState.Never)]
	private TextSpanList list;

	[System.Diagnostics.DebuggerBrowsable(
		System.Diagnostics.DebuggerBrowsableState.Never)]
	private int position;

	[System.Diagnostics.DebuggerBrowsable(
		System.Diagnostics.DebuggerBrowsableState.Never)]
	private TextSpanList.TextChunk current;

	public SegmentEnumerator(TextSpanList spans)
	{
		list = spans;
		position = spans.Start;
	}

    public bool MoveNext()
	{
		if (!HasMore())
		{
			return false;
		}
		else
		{
			SetCurrent(ReadSegment());
			return true;
		}
	}

    /// <summary>
    /// Only rewinds the cursor; Current keeps the last chunk until the next MoveNext.
    /// </summary>
    public void Reset()
	{
		position = list.Start;
	}

	public TextSpanList.TextChunk ReadSegment()
	{
		if (list.Styles == null)
		{
			TextSpanList.TextChunk chunk = new TextSpanList.TextChunk(position, list.End, null);
			position = list.End;
			return chunk;
		}

		TextSpanList.TextChunk segment = ReadAt(position);

		if (segment == null)
		{
			return null;
		}

		position = segment.EndIndex;

		// An unchanged run absorbs the following runs that are also unchanged; the first changed
		// run stops the merge and is read again by the next call.
		if (!HasChanged(segment))
		{
			segment.Text = null;

			while (position < list.End)
			{
				TextSpanList.TextChunk next = ReadAt(position);

				if (next == null)
					break;

				if (HasChanged(next))
					break;

				segment.EndIndex = next.EndIndex;
				position = next.EndIndex;
			}
		}

		return segment;
	}

	public bool HasMore()
	{
		return position < list.End;
	}

    object IEnumerator.Current
	{
		get { return Current; }
	}

    public TextSpanList.TextChunk Current
	{
		get { return current; }
	}

	private void SetCurrent(TextSpanList.TextChunk chunk)
	{
		current = chunk;
	}

	private TextSpanList.TextChunk ReadAt(int index)
    {
		if (index >= list.End)
		{
			return null;
		}

		int start = index;

		// A run ends at the first index whose tag differs by !=, so for tags A, A, B from 0 to 3
		// this yields the chunk 0 to 2 with A's key.
		TextSpanList.StyleTag style = list.Styles[index];
		for (; index < list.End; ++index)
		{
			if (list.Styles[index] != style)
				break;
		}

		return new TextSpanList.TextChunk(start, index, style != null ? style.Key : null);
    }

	private bool HasChanged(
		TextSpanList.TextChunk chunk)
	{
		// A chunk without Text counts as unchanged; otherwise it has changed if any part lacks a
		// code or the rebuilt text differs.
		if (chunk.Text == null)
		{
			return false;
		}

		bool invalid = false;

		System.Text.StringBuilder builder = new System.Text.StringBuilder();

		for (int i = chunk.StartIndex; i < chunk.EndIndex; ++i)
		{
			Bit item = list.Parts[i];

			if (!item.HasCode())
			{
				invalid = true;
				break;
			}

			builder.Append(CharHelper.ToText(item.GetCode()));
		}

		return invalid || !builder.ToString().Equals(chunk.Text);
	}

    public void Dispose()
    {
    }
}
