/*
 * Rewrites and inspects PDF page content streams as raw bytes, without building an object model.
 * Every operation runs its own forward tokenizer with the same skipping rules for whitespace,
 * comments, literal and hex strings, dictionary and array brackets, and names, then reacts to the
 * operator tokens it cares about. The rewriting passes first record edits as offsets into the
 * original bytes. They then splice them in ascending order into a MemoryStream, copying untouched
 * bytes between them. Each public Try* entry point catches every exception and returns null; the
 * passes also return null when they find nothing to change, so callers keep the original content
 * in both cases.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

/// <summary>
/// Stateless helper: every method works on a byte array plus offsets into it, and text conversion
/// maps each byte to one char and back.
/// </summary>
internal static class PdfContentFilter
{
	public static byte[] StripOptionalContent(byte[] content)
	{
		// A null name list means names seen at top level are not recorded.
		return StripOptionalContent(content, (List<string>)null);
	}

	public static byte[] StripOptionalContent(byte[] content, List<string> seenNames)
	{
		return StripOptionalContentMode(content, seenNames, false);
	}

	/// <summary>
	/// With forceAll set, every occurrence of the name-consuming operator outside marked sections
	/// is treated as content to wrap, whatever selectedNames holds.
	/// </summary>
	public static byte[] StripOptionalContentMode(byte[] content, List<string> seenNames, bool forceAll)
	{
		return TryStripOptionalContent(content, seenNames, forceAll, null);
	}

	/// <summary>
	/// Returns null for null or empty input and for unbalanced or malformed content. It also
	/// returns null when no segment needed wrapping, so null never means "empty result".
	/// </summary>
	public static byte[] TryStripOptionalContent(byte[] content, List<string> seenNames, bool forceAll, ICollection<string> selectedNames)
	{
		if (content == null || content.Length == 0)
		{
			return null;
		}
		try
		{
			return StripOptionalContentCore(content, seenNames, forceAll, selectedNames);
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// Wraps painting content that lies outside any marked section in the fixed opening and closing
	/// texts. A segment runs between boundaries: an opening or closing marker, a state push or pop,
	/// or an unselected name-consuming operator. It is wrapped only if it drew something
	/// ("pending"). For example, if top-level drawing ends at offset 20 and an opening marker
	/// follows, the opening text goes in at segmentStart 0 and the closing text at 20.
	/// </summary>
	private static byte[] StripOptionalContentCore(byte[] content, List<string> seenNames, bool forceAll, ICollection<string> selectedNames)
	{
		int length = content.Length;
		int position = 0;
		// markedDepth counts open marked sections, and stateDepth counts open state blocks.
		// stateCount only ever grows, so two blocks at the same depth can still be told apart.
		int markedDepth = 0;
		int stateDepth = 0;
		int segmentStart = 0;
		int segmentStateDepth = 0;
		bool pending = false;
		int lastTokenEnd = 0;
		int segmentEnd = 0;
		int stateCount = 0;
		int segmentStateCount = 0;
		string lastName = null;
		// editOrder breaks ties between edits at one offset, so a closing text added for one
		// segment lands before the opening text added for the next segment at that same offset.
		List<TextEdit> edits = new List<TextEdit>();
		int editOrder = 0;
		int skipped = 0;
		while (position < length)
		{
			byte current = content[position];
			if (IsWhiteSpace(current))
			{
				position++;
				continue;
			}
			// A comment runs to the next CR or LF and produces no token.
			if (current == 37)
			{
				while (position < length && content[position] != 10 && content[position] != 13)
				{
					position++;
				}
				continue;
			}
			if (current == 40)
			{
				position = SkipLiteralString(content, position, length);
				continue;
			}
			// A doubled byte opens a dictionary and is only stepped over; a single one starts a
			// hex string, which is skipped whole.
			if (current == 60)
			{
				position = ((position + 1 < length && content[position + 1] == 60) ? (position + 2) : SkipHexString(content, position, length));
				continue;
			}
			if (current == 62)
			{
				position = ((position + 1 < length && content[position + 1] == 62) ? (position + 2) : (position + 1));
				continue;
			}
			switch (current)
			{
			case 91:
			case 93:
			case 123:
			case 125:
				position++;
				continue;
			}
			// The last name seen is kept so the name-consuming operator can test it against
			// seenNames and selectedNames.
			if (current == 47)
			{
				int nameStart = position + 1;
				position = SkipName(content, position, length);
				lastName = GetString(content, nameStart, position);
				continue;
			}
			int tokenStart = position;
			// A regular token is the run of bytes up to the next whitespace or delimiter.
			while (position < length && !IsWhiteSpace(content[position]) && !IsDelimiter(content[position]))
			{
				position++;
			}
			string token = GetString(content, tokenStart, position);
			// Numbers, empty tokens and keyword operands are not operators and do not move any
			// segment boundary.
			if (IsOperand(token))
			{
				continue;
			}
			int tokenEnd = position;
			// The inline image's data is skipped as a whole, so its binary bytes are never
			// tokenized. At top level the image counts as drawing.
			if (token == StringResolver.Decode(-75525908))
			{
				int imageEnd = SkipInlineImage(content, tokenEnd, length);
				if (markedDepth == 0)
				{
					pending = true;
				}
				lastTokenEnd = imageEnd;
				// segmentEnd advances only while the state level matches the one at segment start.
				// A wrap therefore never ends inside a state block that was opened or closed
				// within a marked section.
				if (IsSameLevel(stateDepth, stateCount, segmentStateDepth, segmentStateCount))
				{
					segmentEnd = lastTokenEnd;
				}
				position = imageEnd;
			}
			else if (token == StringResolver.Decode(-75525930) || token == StringResolver.Decode(-75525915))
			{
				if (markedDepth == 0)
				{
					// Content drawn before a section opens is closed off here; everything inside
					// the section is left untouched.
					AddFrameEdits(edits, ref editOrder, pending, segmentStart, segmentEnd, ref skipped);
					pending = false;
				}
				markedDepth++;
				lastTokenEnd = tokenEnd;
				if (IsSameLevel(stateDepth, stateCount, segmentStateDepth, segmentStateCount))
				{
					segmentEnd = lastTokenEnd;
				}
			}
			else if (token == StringResolver.Decode(-75526080))
			{
				markedDepth--;
				if (markedDepth < 0)
				{
					// More closers than openers makes the stream unusable, and the wrapper turns
					// the exception into null.
					throw new Exception(StringResolver.Decode(-75903842));
				}
				if (markedDepth == 0)
				{
					// Returning to top level starts a fresh, empty segment right after the closer.
					segmentStart = tokenEnd;
					segmentStateDepth = stateDepth;
					segmentStateCount = stateCount;
					segmentEnd = 0;
					pending = false;
				}
				lastTokenEnd = tokenEnd;
				if (IsSameLevel(stateDepth, stateCount, segmentStateDepth, segmentStateCount))
				{
					segmentEnd = lastTokenEnd;
				}
			}
			else if (token == StringResolver.Decode(-75525901))
			{
				// A state push ends the current segment, because a wrap must not span the push;
				// the new segment starts inside the block.
				if (markedDepth == 0)
				{
					AddFrameEdits(edits, ref editOrder, pending, segmentStart, segmentEnd, ref skipped);
				}
				stateDepth++;
				stateCount++;
				lastTokenEnd = tokenEnd;
				if (markedDepth == 0)
				{
					segmentStart = tokenEnd;
					segmentStateDepth = stateDepth;
					segmentStateCount = stateCount;
					segmentEnd = 0;
					pending = false;
				}
			}
			else if (token == StringResolver.Decode(-75526050))
			{
				if (markedDepth == 0)
				{
					AddFrameEdits(edits, ref editOrder, pending, segmentStart, segmentEnd, ref skipped);
				}
				// A pop likewise ends the segment, and a negative depth throws so the wrapper
				// returns null.
				stateDepth--;
				if (stateDepth < 0)
				{
					throw new Exception(StringResolver.Decode(-75903838));
				}
				lastTokenEnd = tokenEnd;
				if (markedDepth == 0)
				{
					segmentStart = tokenEnd;
					segmentStateDepth = stateDepth;
					segmentStateCount = stateCount;
					segmentEnd = 0;
					pending = false;
				}
			}
			else if (token == StringResolver.Decode(-75525979))
			{
				if (markedDepth == 0)
				{
					if (seenNames != null && lastName != null)
					{
						seenNames.Add(lastName);
					}
					// A selected name makes the operator ordinary content. An unselected one
					// closes the current segment and restarts after the operator, which keeps the
					// operator itself outside any wrap.
					if (forceAll || (selectedNames != null && lastName != null && selectedNames.Contains(lastName)))
					{
						pending = true;
						lastTokenEnd = tokenEnd;
						if (IsSameLevel(stateDepth, stateCount, segmentStateDepth, segmentStateCount))
						{
							segmentEnd = lastTokenEnd;
						}
					}
					else
					{
						AddFrameEdits(edits, ref editOrder, pending, segmentStart, segmentEnd, ref skipped);
						pending = false;
						segmentStart = tokenEnd;
						segmentStateDepth = stateDepth;
						segmentStateCount = stateCount;
						segmentEnd = 0;
					}
				}
			}
			else
			{
				// Only painting operators mark a segment as pending. Other operators still extend
				// segmentEnd, so setup operators that come after the last painting operator can
				// fall inside the wrap.
				if (markedDepth == 0 && IsPaintingOperator(token))
				{
					pending = true;
				}
				lastTokenEnd = tokenEnd;
				if (IsSameLevel(stateDepth, stateCount, segmentStateDepth, segmentStateCount))
				{
					segmentEnd = lastTokenEnd;
				}
			}
		}
		// Any section or state block left open at the end makes the whole result unusable.
		if (markedDepth != 0 || stateDepth != 0)
		{
			throw new Exception(StringResolver.Decode(-75903823));
		}
		if (pending)
		{
			// A trailing pending segment at depth 0 is wrapped up to the very end of the stream,
			// which includes trailing whitespace and comments.
			if (segmentStateDepth == 0)
			{
				AddEdit(edits, segmentStart, ref editOrder, StringResolver.Decode(-75903906));
				AddEdit(edits, length, ref editOrder, StringResolver.Decode(-75903904));
			}
			else
			{
				skipped++;
			}
		}
		if (edits.Count == 0)
		{
			return null;
		}
		// Edits are sorted by offset and then by insertion order, which keeps a close-then-open
		// pair at one offset in that sequence.
		edits.Sort((TextEdit left, TextEdit right) => (left.Offset != right.Offset) ? left.Offset.CompareTo(right.Offset) : left.Order.CompareTo(right.Order));
		MemoryStream output = new MemoryStream(length + edits.Count * 16);
		int written = 0;
		// Edits only insert text; written never skips original bytes, so the output is the input
		// plus the inserted texts.
		foreach (TextEdit edit in edits)
		{
			if (edit.Offset > written)
			{
				output.Write(content, written, edit.Offset - written);
				written = edit.Offset;
			}
			byte[] bytes = ToBytes(edit.Text);
			output.Write(bytes, 0, bytes.Length);
		}
		if (written < length)
		{
			output.Write(content, written, length - written);
		}
		return output.ToArray();
	}

	/// <summary>
	/// Returns null for null or empty input or malformed nesting.
	/// </summary>
	public static Dictionary<int, bool> TryReadOptionalContentStates(byte[] content)
	{
		if (content == null || content.Length == 0)
		{
			return null;
		}
		try
		{
			return ReadOptionalContentStates(content);
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// Maps each marked-section id to whether anything visible happens while that section is open,
	/// including inside nested sections, since MarkAll flags every open id. For example, a section
	/// with id 5 that shows text yields {5: true}, and an empty section with id 7 yields {7:
	/// false}. Sections without an id are pushed as -1 and never stored.
	/// </summary>
	private static Dictionary<int, bool> ReadOptionalContentStates(byte[] content)
	{
		Dictionary<int, bool> states = new Dictionary<int, bool>();
		List<int> openIds = new List<int>();
		int length = content.Length;
		int position = 0;
		// pendingId keeps the last integer that followed the id key name, and only an opening
		// marker consumes it.
		int pendingId = -1;
		bool expectId = false;
		while (position < length)
		{
			byte current = content[position];
			if (IsWhiteSpace(current))
			{
				position++;
				continue;
			}
			if (current == 37)
			{
				while (position < length && content[position] != 10 && content[position] != 13)
				{
					position++;
				}
				continue;
			}
			if (current == 40)
			{
				position = SkipLiteralString(content, position, length);
				continue;
			}
			if (current == 60)
			{
				position = ((position + 1 < length && content[position + 1] == 60) ? (position + 2) : SkipHexString(content, position, length));
				continue;
			}
			if (current == 62)
			{
				position = ((position + 1 < length && content[position + 1] == 62) ? (position + 2) : (position + 1));
				continue;
			}
			switch (current)
			{
			case 91:
			case 93:
			case 123:
			case 125:
				position++;
				continue;
			}
			if (current == 47)
			{
				int nameStart = position + 1;
				position = SkipName(content, position, length);
				// Any name other than the id key clears the expectation, so the integer must
				// directly follow that key.
				expectId = GetString(content, nameStart, position) == StringResolver.Decode(-75903876);
				continue;
			}
			int tokenStart = position;
			while (position < length && !IsWhiteSpace(content[position]) && !IsDelimiter(content[position]))
			{
				position++;
			}
			string token = GetString(content, tokenStart, position);
			if (IsOperand(token))
			{
				if (expectId && int.TryParse(token, out int id))
				{
					pendingId = id;
					expectId = false;
				}
			}
			else if (token == StringResolver.Decode(-75525908))
			{
				position = SkipInlineImage(content, position, length);
				MarkAll(states, openIds, value: true);
			}
			else if (token == StringResolver.Decode(-75525930) || token == StringResolver.Decode(-75525915))
			{
				// Opening a nested section counts as content for every section already open, then
				// the new id is pushed. It is recorded as false only if it was not seen before, so
				// an earlier true is never lost.
				MarkAll(states, openIds, value: true);
				openIds.Add(pendingId);
				if (pendingId >= 0 && !states.ContainsKey(pendingId))
				{
					states[pendingId] = false;
				}
				pendingId = -1;
			}
			else if (token == StringResolver.Decode(-75526080))
			{
				if (openIds.Count == 0)
				{
					throw new Exception(StringResolver.Decode(-75903842));
				}
				// Closers are matched in stack order; the id itself is not re-checked.
				openIds.RemoveAt(openIds.Count - 1);
			}
			else if (token == StringResolver.Decode(-75525342) || token == StringResolver.Decode(-75525317) || token == StringResolver.Decode(-75668445) || token == StringResolver.Decode(-75673161) || token == StringResolver.Decode(-75525979))
			{
				MarkAll(states, openIds, value: true);
			}
		}
		if (openIds.Count != 0)
		{
			throw new Exception(StringResolver.Decode(-75903823));
		}
		return states;
	}

	/// <summary>
	/// Sets value for every open section that has an id; the -1 entries for sections without an id
	/// are skipped.
	/// </summary>
	private static void MarkAll(Dictionary<int, bool> states, List<int> ids, bool value)
	{
		foreach (int id in ids)
		{
			if (id >= 0)
			{
				states[id] = value;
			}
		}
	}

	/// <summary>
	/// Returns null when no ids are given or nothing matched. Otherwise the property operands of
	/// the matching sections are replaced.
	/// </summary>
	public static byte[] TryBlankMarkedContent(byte[] content, ICollection<int> ids)
	{
		if (content == null || content.Length == 0 || ids == null || ids.Count == 0)
		{
			return null;
		}
		try
		{
			return BlankMarkedContent(content, ids);
		}
		catch
		{
			return null;
		}
	}

	public static byte[] TryBlankAllMarkedContent(byte[] content)
	{
		if (content == null || content.Length == 0)
		{
			return null;
		}
		try
		{
			// A null id set makes BlankMarkedContent match every opening marker that carries an
			// id.
			return BlankMarkedContent(content, (ICollection<int>)null);
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// Lists each name that directly precedes the name-consuming operator, with Start at the name's
	/// leading slash and End just after its last byte. For example, a name "X0" at offset 0 gives
	/// Start 0, End 3, Value "X0". Returns an empty list for null input and null if scanning
	/// throws.
	/// </summary>
	internal static List<TextSpan> CollectNamedSpans(byte[] content)
	{
		if (content == null)
		{
			return new List<TextSpan>();
		}
		try
		{
			List<TextSpan> spans = new List<TextSpan>();
			int length = content.Length;
			int position = 0;
			int nameStart = -1;
			int nameEnd = -1;
			string lastName = null;
			while (position < length)
			{
				byte current = content[position];
				if (IsWhiteSpace(current))
				{
					position++;
					continue;
				}
				if (current == 37)
				{
					while (position < length && content[position] != 10 && content[position] != 13)
					{
						position++;
					}
					continue;
				}
				if (current == 40)
				{
					position = SkipLiteralString(content, position, length);
					// Any string, bracket or other token between the name and the operator clears
					// lastName, so only a name immediately before the operator is reported.
					lastName = null;
					continue;
				}
				if (current == 60)
				{
					position = ((position + 1 < length && content[position + 1] == 60) ? (position + 2) : SkipHexString(content, position, length));
					lastName = null;
					continue;
				}
				if (current == 62)
				{
					position += ((position + 1 < length && content[position + 1] == 62) ? 2 : 1);
					lastName = null;
					continue;
				}
				switch (current)
				{
				case 91:
				case 93:
				case 123:
				case 125:
					position++;
					lastName = null;
					continue;
				}
				if (current == 47)
				{
					nameStart = position;
					position = SkipName(content, position, length);
					nameEnd = position;
					lastName = GetString(content, nameStart + 1, position);
					continue;
				}
				int tokenStart = position;
				while (position < length && !IsWhiteSpace(content[position]) && !IsDelimiter(content[position]))
				{
					position++;
				}
				// A delimiter that no branch above handles yields an empty token; stepping one
				// byte keeps the scan moving.
				if (position == tokenStart)
				{
					position++;
					lastName = null;
					continue;
				}
				string token = GetString(content, tokenStart, position);
				if (token == StringResolver.Decode(-75525908))
				{
					position = SkipInlineImage(content, position, length);
					lastName = null;
				}
				else
				{
					if (token == StringResolver.Decode(-75525979) && lastName != null)
					{
						spans.Add(new TextSpan
						{
							Start = nameStart,
							End = nameEnd,
							Value = lastName
						});
					}
					lastName = null;
				}
			}
			return spans;
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// Sorts the caller's list in place. It then writes each replacement as the fixed prefix plus
	/// the new value in place of the span's bytes. For example, a span from 10 to 14 copies bytes
	/// 0–9, writes the prefix and value, and resumes copying at 14. Overlapping spans throw
	/// InvalidOperationException, which is not caught here.
	/// </summary>
	internal static byte[] ReplaceSpans(byte[] content, List<KeyValuePair<TextSpan, string>> replacements)
	{
		replacements.Sort((KeyValuePair<TextSpan, string> left, KeyValuePair<TextSpan, string> right) => left.Key.Start.CompareTo(right.Key.Start));
		MemoryStream output = new MemoryStream(content.Length + replacements.Count * 8);
		int written = 0;
		foreach (KeyValuePair<TextSpan, string> replacement in replacements)
		{
			if (replacement.Key.Start < written)
			{
				throw new InvalidOperationException(StringResolver.Decode(-75903989));
			}
			output.Write(content, written, replacement.Key.Start - written);
			byte[] bytes = ToBytes(StringResolver.Decode(-75671065) + replacement.Value);
			output.Write(bytes, 0, bytes.Length);
			written = replacement.Key.End;
		}
		if (written < content.Length)
		{
			output.Write(content, written, content.Length - written);
		}
		return output.ToArray();
	}

	/// <summary>
	/// For each first-form opening marker whose id is selected, the bytes from the start of its
	/// operands up to the marker token are replaced with a fixed text. The marker token and the
	/// section body stay as they are.
	/// </summary>
	private static byte[] BlankMarkedContent(byte[] content, ICollection<int> ids)
	{
		int length = content.Length;
		int position = 0;
		int markerId = -1;
		// operandStart is the first non-whitespace byte after the previous operator and is reset
		// after each operator. The recorded range therefore covers exactly the operands of the
		// current operator, comments included.
		int operandStart = -1;
		bool expectId = false;
		List<KeyValuePair<int, int>> ranges = new List<KeyValuePair<int, int>>();
		while (position < length)
		{
			byte current = content[position];
			if (IsWhiteSpace(current))
			{
				position++;
				continue;
			}
			if (operandStart < 0)
			{
				operandStart = position;
			}
			if (current == 37)
			{
				while (position < length && content[position] != 10 && content[position] != 13)
				{
					position++;
				}
				continue;
			}
			if (current == 40)
			{
				position = SkipLiteralString(content, position, length);
				continue;
			}
			if (current == 60)
			{
				position = ((position + 1 < length && content[position + 1] == 60) ? (position + 2) : SkipHexString(content, position, length));
				continue;
			}
			if (current == 62)
			{
				position = ((position + 1 < length && content[position + 1] == 62) ? (position + 2) : (position + 1));
				continue;
			}
			switch (current)
			{
			case 91:
			case 93:
			case 123:
			case 125:
				position++;
				continue;
			}
			if (current == 47)
			{
				int nameStart = position + 1;
				position = SkipName(content, position, length);
				expectId = GetString(content, nameStart, position) == StringResolver.Decode(-75903876);
				continue;
			}
			int tokenStart = position;
			while (position < length && !IsWhiteSpace(content[position]) && !IsDelimiter(content[position]))
			{
				position++;
			}
			string token = GetString(content, tokenStart, position);
			if (IsOperand(token))
			{
				if (expectId && int.TryParse(token, out int id))
				{
					markerId = id;
					expectId = false;
				}
			}
			else if (token == StringResolver.Decode(-75525908))
			{
				position = SkipInlineImage(content, position, length);
				operandStart = -1;
			}
			else
			{
				// Only the first opener form can match; either form consumes markerId, so an id
				// never carries over to a later section.
				if (token == StringResolver.Decode(-75525930) && markerId >= 0 && (ids == null || ids.Contains(markerId)) && operandStart >= 0)
				{
					ranges.Add(new KeyValuePair<int, int>(operandStart, tokenStart));
				}
				if (token == StringResolver.Decode(-75525930) || token == StringResolver.Decode(-75525915))
				{
					markerId = -1;
				}
				operandStart = -1;
			}
		}
		if (ranges.Count == 0)
		{
			return null;
		}
		byte[] replacement = ToBytes(StringResolver.Decode(-75903979));
		MemoryStream output = new MemoryStream(length + ranges.Count * replacement.Length);
		int written = 0;
		foreach (KeyValuePair<int, int> range in ranges)
		{
			// Ranges come out in scan order and do not overlap, so this check throws only on
			// inconsistent offsets.
			if (range.Key < written)
			{
				throw new Exception(StringResolver.Decode(-75903540));
			}
			output.Write(content, written, range.Key - written);
			output.Write(replacement, 0, replacement.Length);
			written = range.Value;
		}
		if (written < length)
		{
			output.Write(content, written, length - written);
		}
		return output.ToArray();
	}

	/// <summary>
	/// Returns null for null or empty input, malformed content, or when no blank section was found.
	/// </summary>
	public static byte[] TryRemoveHiddenMarkedContent(byte[] content)
	{
		if (content == null || content.Length == 0)
		{
			return null;
		}
		try
		{
			return RemoveHiddenMarkedContent(content);
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// Replaces the operands of marked sections whose text value is blank, meaning it is non-empty
	/// but consists only of whitespace and zero-width characters. The section must not already be
	/// marked hidden. hiddenStack holds one flag per open section, so a section inside a hidden,
	/// id-bearing, excluded or already blanked section is never rewritten. For example, a text
	/// value of hex 0020 decodes to a single space and the section's operands are replaced.
	/// </summary>
	private static byte[] RemoveHiddenMarkedContent(byte[] content)
	{
		int length = content.Length;
		int position = 0;
		int operandStart = -1;
		bool tagged = false;
		bool expectText = false;
		// The first name among an operator's operands is taken as the section tag. Later names are
		// checked for the id key and the text key.
		string firstName = null;
		string markedText = null;
		List<bool> hiddenStack = new List<bool>();
		List<KeyValuePair<int, int>> ranges = new List<KeyValuePair<int, int>>();
		while (position < length)
		{
			byte current = content[position];
			if (IsWhiteSpace(current))
			{
				position++;
				continue;
			}
			if (operandStart < 0)
			{
				operandStart = position;
			}
			if (current == 37)
			{
				while (position < length && content[position] != 10 && content[position] != 13)
				{
					position++;
				}
				continue;
			}
			if (current == 40)
			{
				position = SkipLiteralString(content, position, length);
				continue;
			}
			if (current == 60)
			{
				if (position + 1 < length && content[position + 1] == 60)
				{
					position += 2;
					continue;
				}
				int hexStart = position + 1;
				position = SkipHexString(content, position, length);
				if (expectText)
				{
					// position - 1 is the closing byte, so decoding stops just before it. An
					// unterminated string falls back to the scan end.
					int hexEnd = ((position > hexStart) ? (position - 1) : hexStart);
					markedText = DecodeHexText(content, hexStart, hexEnd);
					expectText = false;
				}
				continue;
			}
			if (current == 62)
			{
				position = ((position + 1 < length && content[position + 1] == 62) ? (position + 2) : (position + 1));
				continue;
			}
			switch (current)
			{
			case 91:
			case 93:
			case 123:
			case 125:
				position++;
				continue;
			}
			if (current == 47)
			{
				int nameStart = position + 1;
				position = SkipName(content, position, length);
				string name = GetString(content, nameStart, position);
				if (firstName == null)
				{
					firstName = name;
				}
				else if (name == StringResolver.Decode(-75903876))
				{
					tagged = true;
				}
				else if (name == StringResolver.Decode(-75573045))
				{
					expectText = true;
				}
				continue;
			}
			int tokenStart = position;
			while (position < length && !IsWhiteSpace(content[position]) && !IsDelimiter(content[position]))
			{
				position++;
			}
			string token = GetString(content, tokenStart, position);
			if (IsOperand(token))
			{
				continue;
			}
			if (token == StringResolver.Decode(-75525908))
			{
				position = SkipInlineImage(content, position, length);
				operandStart = -1;
				firstName = null;
				markedText = null;
				tagged = false;
				expectText = false;
			}
			else
			{
				if (token == StringResolver.Decode(-75525930) || token == StringResolver.Decode(-75525915))
				{
					// A section is hidden if its parent is hidden or it carries an id key or the
					// excluded tag. A blanked section also counts as hidden for its descendants.
					bool parentHidden = hiddenStack.Count > 0 && hiddenStack[hiddenStack.Count - 1];
					bool excluded = firstName == StringResolver.Decode(-75903532);
					bool blank = !parentHidden && !tagged && !excluded && markedText != null && IsBlankText(markedText) && operandStart >= 0;
					if (blank)
					{
						ranges.Add(new KeyValuePair<int, int>(operandStart, tokenStart));
					}
					hiddenStack.Add(parentHidden || tagged || excluded || blank);
				}
				else if (token == StringResolver.Decode(-75526080) && hiddenStack.Count > 0)
				{
					hiddenStack.RemoveAt(hiddenStack.Count - 1);
				}
				// All per-operator state is cleared after every operator, so names and text only
				// ever belong to the operator that follows them.
				operandStart = -1;
				firstName = null;
				markedText = null;
				tagged = false;
				expectText = false;
			}
		}
		if (ranges.Count == 0)
		{
			return null;
		}
		byte[] replacement = ToBytes(StringResolver.Decode(-75903513));
		MemoryStream output = new MemoryStream(length + ranges.Count * replacement.Length);
		int written = 0;
		foreach (KeyValuePair<int, int> range in ranges)
		{
			if (range.Key < written)
			{
				throw new Exception(StringResolver.Decode(-75903540));
			}
			output.Write(content, written, range.Key - written);
			output.Write(replacement, 0, replacement.Length);
			written = range.Value;
		}
		if (written < length)
		{
			output.Write(content, written, length - written);
		}
		return output.ToArray();
	}

	/// <summary>
	/// Groups every four hex digits into one UTF-16 character and ignores any non-hex byte. A
	/// trailing group of one to three digits is dropped. For example, "00410042" gives "AB".
	/// </summary>
	private static string DecodeHexText(byte[] content, int start, int end)
	{
		StringBuilder stringBuilder = new StringBuilder();
		int digitCount = 0;
		int value = 0;
		for (int index = start; index < end; index++)
		{
			int digit = HexValue(content[index]);
			if (digit >= 0)
			{
				value = (value << 4) | digit;
				if (++digitCount == 4)
				{
					stringBuilder.Append((char)value);
					digitCount = 0;
					value = 0;
				}
			}
		}
		return stringBuilder.ToString();
	}

	/// <summary>
	/// Returns the digit value, or -1 for a byte that is not a hex digit, which callers skip.
	/// </summary>
	private static int HexValue(byte value)
	{
		if (value >= 48 && value <= 57)
		{
			return value - 48;
		}
		if (value >= 97 && value <= 102)
		{
			return value - 97 + 10;
		}
		if (value >= 65 && value <= 70)
		{
			return value - 65 + 10;
		}
		return -1;
	}

	private static bool IsBlankText(string text)
	{
		// An empty text is not blank, so a section with an empty text value is never removed.
		if (text.Length == 0)
		{
			return false;
		}
		foreach (char character in text)
		{
			if (char.IsWhiteSpace(character))
			{
				continue;
			}
			switch (character)
			{
			case '\u00a0':
			case '\u200b':
			case '\u200c':
			case '\u200d':
			case '\u202f':
			case '\ufeff':
			case '\u2007':
			case '\u2009':
			case '\u3000':
				continue;
			}
			return false;
		}
		return true;
	}

	/// <summary>
	/// A pending segment is wrapped only when it has bytes; an empty one just increments skipped.
	/// </summary>
	private static void AddFrameEdits(List<TextEdit> edits, ref int order, bool pending, int start, int end, ref int skipped)
	{
		if (pending)
		{
			if (end > start)
			{
				AddEdit(edits, start, ref order, StringResolver.Decode(-75903906));
				AddEdit(edits, end, ref order, StringResolver.Decode(-75903904));
			}
			else
			{
				skipped++;
			}
		}
	}

	/// <summary>
	/// Depth 0 always matches. At deeper levels the push count must also match, because a pop
	/// followed by a push returns to the same depth in a different block. For example, depth 1 with
	/// count 1 does not match depth 1 with count 2.
	/// </summary>
	private static bool IsSameLevel(int depth, int count, int segmentDepth, int segmentCount)
	{
		if (depth != segmentDepth)
		{
			return false;
		}
		if (depth == 0)
		{
			return true;
		}
		return count == segmentCount;
	}

	public static byte[] RenameResourcesFrom(byte[] content, int firstIndex, out List<ResourceOccurrence> occurrences)
	{
		return TryRenameResources(content, firstIndex, null, null, out occurrences);
	}

	/// <summary>
	/// occurrences is always a fresh list and is cleared if scanning fails, so callers never see
	/// partial results with a null return.
	/// </summary>
	public static byte[] TryRenameResources(byte[] content, int firstIndex, Predicate<int> idFilter, Predicate<ResourceOccurrence> occurrenceFilter, out List<ResourceOccurrence> occurrences)
	{
		occurrences = new List<ResourceOccurrence>();
		if (content == null || content.Length == 0)
		{
			return null;
		}
		try
		{
			return RenameResources(content, firstIndex, idFilter, occurrenceFilter, occurrences);
		}
		catch
		{
			occurrences.Clear();
			return null;
		}
	}

	/// <summary>
	/// Gives each visible, non-blank marked section that has drawing a numbered name. Simple
	/// markers have their marker token replaced; first-form markers get text inserted just before
	/// their inline dictionary closes. nextIndex is the first number handed out and grows by one
	/// per accepted occurrence.
	/// </summary>
	private static byte[] RenameResources(byte[] content, int nextIndex, Predicate<int> idFilter, Predicate<ResourceOccurrence> occurrenceFilter, List<ResourceOccurrence> occurrences)
	{
		int length = content.Length;
		int position = 0;
		int markerId = -1;
		int dictionaryEnd = -1;
		bool expectId = false;
		bool tagged = false;
		bool expectText = false;
		string firstName = null;
		string markedText = null;
		// frames is the stack of open sections. candidates collects closed sections that qualify.
		// idPositions lists every accepted id with the offset of its number, in stream order.
		List<MarkedFrame> frames = new List<MarkedFrame>();
		List<KeyValuePair<int, string>> edits = new List<KeyValuePair<int, string>>();
		List<MarkedFrame> replacedFrames = new List<MarkedFrame>();
		List<MarkedFrame> candidates = new List<MarkedFrame>();
		List<KeyValuePair<int, int>> idPositions = new List<KeyValuePair<int, int>>();
		while (position < length)
		{
			byte current = content[position];
			if (IsWhiteSpace(current))
			{
				position++;
				continue;
			}
			if (current == 37)
			{
				while (position < length && content[position] != 10 && content[position] != 13)
				{
					position++;
				}
				continue;
			}
			if (current == 40)
			{
				position = SkipLiteralString(content, position, length);
				continue;
			}
			if (current == 60)
			{
				if (position + 1 < length && content[position + 1] == 60)
				{
					position += 2;
					continue;
				}
				int hexStart = position + 1;
				position = SkipHexString(content, position, length);
				if (expectText)
				{
					markedText = DecodeHexText(content, hexStart, (position > hexStart) ? (position - 1) : hexStart);
					expectText = false;
				}
				continue;
			}
			if (current == 62)
			{
				if (position + 1 < length && content[position + 1] == 62)
				{
					// Records where a dictionary closes so that a first-form marker can receive an
					// insertion there. It is cleared after every operator, so only a dictionary
					// among the marker's own operands counts.
					dictionaryEnd = position;
					position += 2;
				}
				else
				{
					position++;
				}
				continue;
			}
			switch (current)
			{
			case 91:
			case 93:
			case 123:
			case 125:
				position++;
				continue;
			}
			if (current == 47)
			{
				int nameStart = position + 1;
				position = SkipName(content, position, length);
				string name = GetString(content, nameStart, position);
				if (firstName == null)
				{
					firstName = name;
				}
				else if (name == StringResolver.Decode(-75903876))
				{
					expectId = true;
					tagged = true;
				}
				else if (name == StringResolver.Decode(-75573045))
				{
					expectText = true;
				}
				continue;
			}
			int tokenStart = position;
			while (position < length && !IsWhiteSpace(content[position]) && !IsDelimiter(content[position]))
			{
				position++;
			}
			string token = GetString(content, tokenStart, position);
			if (IsOperand(token))
			{
				if (expectId && int.TryParse(token, out int id))
				{
					expectId = false;
					// idFilter decides which ids are kept. A rejected id clears markerId and is
					// left out of idPositions.
					if (idFilter == null || idFilter(id))
					{
						markerId = id;
						idPositions.Add(new KeyValuePair<int, int>(tokenStart, id));
					}
					else
					{
						markerId = -1;
					}
				}
				continue;
			}
			if (token == StringResolver.Decode(-75525908))
			{
				position = SkipInlineImage(content, position, length);
				ResetMarkerState(ref firstName, ref tagged, ref dictionaryEnd, ref expectId);
				markedText = null;
				expectText = false;
				continue;
			}
			if (token == StringResolver.Decode(-75525930) || token == StringResolver.Decode(-75525915))
			{
				// A frame is hidden when its parent is hidden, when an id key appeared among its
				// operands, or when its tag is the excluded name.
				bool parentHidden = frames.Count > 0 && frames[frames.Count - 1].IsHidden;
				MarkedFrame frame = new MarkedFrame
				{
					IsHidden = (parentHidden | tagged || firstName == StringResolver.Decode(-75903532)),
					Id = markerId,
					IdPosition = ((token == StringResolver.Decode(-75525930)) ? dictionaryEnd : (-1)),
					IsSimpleMarker = (token == StringResolver.Decode(-75525915)),
					Start = tokenStart,
					End = position,
					ContentName = markedText
				};
				frames.Add(frame);
			}
			else if (token == StringResolver.Decode(-75526080))
			{
				if (frames.Count > 0)
				{
					MarkedFrame frame = frames[frames.Count - 1];
					frames.RemoveAt(frames.Count - 1);
					bool replace = false;
					// Candidates must be visible, must have drawn something directly, and must not
					// have a blank text value. A first-form marker also needs an inline dictionary
					// to receive the insertion.
					if (!frame.IsHidden && frame.HasContent && (frame.ContentName == null || !IsBlankText(frame.ContentName)))
					{
						replace = (!frame.IsSimpleMarker) ? (frame.IdPosition >= 0) : (frame.Start >= 0);
					}
					if (replace)
					{
						frame.ContentEnd = position;
						candidates.Add(frame);
					}
				}
			}
			else if (IsPaintingOperator(token) && frames.Count > 0)
			{
				// Only the innermost open frame is flagged, so drawing inside a nested section
				// does not count for its parents.
				frames[frames.Count - 1].HasContent = true;
			}
			ResetMarkerState(ref firstName, ref tagged, ref dictionaryEnd, ref expectId);
			markedText = null;
			expectText = false;
		}
		candidates.Sort((MarkedFrame left, MarkedFrame right) => left.Start.CompareTo(right.Start));
		int idIndex = 0;
		foreach (MarkedFrame frame in candidates)
		{
			ResourceOccurrence occurrence = new ResourceOccurrence();
			occurrence.Id = frame.Id;
			// NextId is the first id whose number appears at or after the point where the frame
			// closed. For example, a frame closing at offset 120 with ids at 50 (id 3) and 130 (id
			// 9) gets NextId 9.
			while (idIndex < idPositions.Count && idPositions[idIndex].Key < frame.ContentEnd)
			{
				idIndex++;
			}
			occurrence.NextId = ((idIndex < idPositions.Count) ? idPositions[idIndex].Value : (-1));
			if (occurrence.Id >= 0 || occurrence.NextId >= 0)
			{
				occurrence.Index = nextIndex;
				// By default only occurrences with their own id are accepted. A supplied filter
				// sees Index before acceptance, and only accepted occurrences consume a number.
				if ((occurrenceFilter != null) ? occurrenceFilter(occurrence) : (occurrence.Id >= 0))
				{
					nextIndex++;
					occurrences.Add(occurrence);
					if (frame.IsSimpleMarker)
					{
						edits.Add(new KeyValuePair<int, string>(frame.Start, StringResolver.Decode(-75903590) + occurrence.Index.ToString() + StringResolver.Decode(-75903595)));
						replacedFrames.Add(frame);
					}
					else
					{
						edits.Add(new KeyValuePair<int, string>(frame.IdPosition, StringResolver.Decode(-75903578) + occurrence.Index.ToString() + StringResolver.Decode(-75665965)));
					}
				}
			}
		}
		if (edits.Count == 0)
		{
			return null;
		}
		edits.Sort((KeyValuePair<int, string> left, KeyValuePair<int, string> right) => left.Key.CompareTo(right.Key));
		Dictionary<int, int> replacedEnds = new Dictionary<int, int>();
		// Simple markers are replaced rather than inserted into, so the copy resumes at the marker
		// token's end instead of at the edit offset.
		foreach (MarkedFrame frame in replacedFrames)
		{
			replacedEnds[frame.Start] = frame.End;
		}
		MemoryStream output = new MemoryStream(length + edits.Count * 24);
		int written = 0;
		foreach (KeyValuePair<int, string> edit in edits)
		{
			if (edit.Key < written)
			{
				throw new Exception(StringResolver.Decode(-75903568));
			}
			output.Write(content, written, edit.Key - written);
			byte[] bytes = ToBytes(edit.Value);
			output.Write(bytes, 0, bytes.Length);
			written = (replacedEnds.TryGetValue(edit.Key, out int end) ? end : edit.Key);
		}
		if (written < length)
		{
			output.Write(content, written, length - written);
		}
		return output.ToArray();
	}

	/// <summary>
	/// Clears everything tied to the operands of one operator. Per-operator state is reset this way
	/// after every operator and inline image.
	/// </summary>
	private static void ResetMarkerState(ref string firstName, ref bool tagged, ref int dictionaryEnd, ref bool expectId)
	{
		firstName = null;
		tagged = false;
		dictionaryEnd = -1;
		expectId = false;
	}

	/// <summary>
	/// Order post-increments, so edits at the same offset keep the sequence in which they were
	/// added.
	/// </summary>
	private static void AddEdit(List<TextEdit> edits, int offset, ref int order, string text)
	{
		edits.Add(new TextEdit
		{
			Offset = offset,
			Order = order++,
			Text = text
		});
	}

	/// <summary>
	/// Starts after the image-begin token and skips the image's parameter tokens until the
	/// data-start token, throwing if none is found. It then skips one byte and searches the raw
	/// data for the two-byte end marker (bytes 69 then 73). The marker must be preceded by
	/// whitespace and followed by whitespace, a delimiter or the end. Returns the offset just after
	/// it and throws if none is found.
	/// </summary>
	private static int SkipInlineImage(byte[] content, int position, int end)
	{
		while (position < end)
		{
			byte current = content[position];
			if (IsWhiteSpace(current))
			{
				position++;
				continue;
			}
			if (current == 37)
			{
				while (position < end && content[position] != 10 && content[position] != 13)
				{
					position++;
				}
				continue;
			}
			if (current == 40)
			{
				position = SkipLiteralString(content, position, end);
				continue;
			}
			if (current == 60)
			{
				position = ((position + 1 < end && content[position + 1] == 60) ? (position + 2) : SkipHexString(content, position, end));
				continue;
			}
			if (current == 62)
			{
				position = ((position + 1 < end && content[position + 1] == 62) ? (position + 2) : (position + 1));
				continue;
			}
			if (current == 91 || current == 93)
			{
				position++;
				continue;
			}
			if (current == 47)
			{
				position = SkipName(content, position, end);
				continue;
			}
			int tokenStart = position;
			while (position < end && !IsWhiteSpace(content[position]) && !IsDelimiter(content[position]))
			{
				position++;
			}
			if (GetString(content, tokenStart, position) == StringResolver.Decode(-75526030))
			{
				break;
			}
		}
		if (position >= end)
		{
			throw new Exception(StringResolver.Decode(-75903656));
		}
		position++;
		for (; position < end; position++)
		{
			if (content[position] == 69 && position + 1 < end && content[position + 1] == 73 && (position == 0 || IsWhiteSpace(content[position - 1])) && (position + 2 >= end || IsWhiteSpace(content[position + 2]) || IsDelimiter(content[position + 2])))
			{
				return position + 2;
			}
		}
		throw new Exception(StringResolver.Decode(-75903622));
	}

	/// <summary>
	/// Returns null for null content or no requested ids; empty content gives an empty dictionary.
	/// </summary>
	internal static Dictionary<int, List<KeyValuePair<string, byte[]>>> TryCollectMarkedContentProperties(byte[] content, ICollection<int> ids)
	{
		if (content == null || ids == null || ids.Count == 0)
		{
			return null;
		}
		try
		{
			return CollectMarkedContentProperties(content, ids);
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// For each requested section id, collects the decoded string operands of the recorded
	/// operators drawn inside it, paired with the selected name in force. openIds holds, per open
	/// section, the nearest enclosing requested id or -1. A nested section without its own
	/// requested id therefore reports into its ancestor. For example, with id 4 requested and two
	/// strings shown by the all-operands operator, result[4] gains two pairs.
	/// </summary>
	private static Dictionary<int, List<KeyValuePair<string, byte[]>>> CollectMarkedContentProperties(byte[] content, ICollection<int> ids)
	{
		Dictionary<int, List<KeyValuePair<string, byte[]>>> result = new Dictionary<int, List<KeyValuePair<string, byte[]>>>();
		int length = content.Length;
		int position = 0;
		int markerId = -1;
		bool expectId = false;
		string selectedName = null;
		string lastName = null;
		List<int> openIds = new List<int>();
		List<byte[]> operands = new List<byte[]>();
		while (position < length)
		{
			byte current = content[position];
			if (IsWhiteSpace(current))
			{
				position++;
				continue;
			}
			if (current == 37)
			{
				while (position < length && content[position] != 10 && content[position] != 13)
				{
					position++;
				}
				continue;
			}
			if (current == 40)
			{
				int stringEnd = SkipLiteralString(content, position, length);
				// Literal strings are stored unescaped and hex strings decoded, so values are raw
				// bytes rather than stream text.
				operands.Add(UnescapeLiteral(content, position + 1, stringEnd - 1));
				position = stringEnd;
				continue;
			}
			if (current == 60)
			{
				if (position + 1 < length && content[position + 1] == 60)
				{
					position += 2;
					continue;
				}
				int hexEnd = SkipHexString(content, position, length);
				operands.Add(DecodeHex(content, position + 1, hexEnd - 1));
				position = hexEnd;
				continue;
			}
			if (current == 62)
			{
				position += ((position + 1 < length && content[position + 1] == 62) ? 2 : 1);
				continue;
			}
			switch (current)
			{
			case 91:
			case 93:
			case 123:
			case 125:
				position++;
				continue;
			}
			if (current == 47)
			{
				int nameStart = position + 1;
				position = SkipName(content, position, length);
				lastName = GetString(content, nameStart, position);
				if (lastName == StringResolver.Decode(-75903876))
				{
					expectId = true;
				}
				continue;
			}
			int tokenStart = position;
			while (position < length && !IsWhiteSpace(content[position]) && !IsDelimiter(content[position]))
			{
				position++;
			}
			string token = GetString(content, tokenStart, position);
			if (IsOperand(token))
			{
				if (expectId && int.TryParse(token, out int id))
				{
					markerId = id;
					expectId = false;
				}
				continue;
			}
			if (token == StringResolver.Decode(-75525908))
			{
				position = SkipInlineImage(content, position, length);
				operands.Clear();
				continue;
			}
			if (token == StringResolver.Decode(-75525930) || token == StringResolver.Decode(-75525915))
			{
				int parentId = ((openIds.Count > 0) ? openIds[openIds.Count - 1] : (-1));
				openIds.Add((token == StringResolver.Decode(-75525930) && markerId >= 0 && ids.Contains(markerId)) ? markerId : parentId);
			}
			else if (token == StringResolver.Decode(-75526080))
			{
				if (openIds.Count > 0)
				{
					openIds.RemoveAt(openIds.Count - 1);
				}
			}
			else if (token == StringResolver.Decode(-75525749))
			{
				// The selection operator takes the last name seen before it, which is normally its
				// own name operand.
				selectedName = lastName;
			}
			else if (token == StringResolver.Decode(-75525342) || token == StringResolver.Decode(-75525317) || token == StringResolver.Decode(-75668445) || token == StringResolver.Decode(-75673161))
			{
				if (openIds.Count > 0 && openIds[openIds.Count - 1] >= 0)
				{
					int key = openIds[openIds.Count - 1];
					if (!result.TryGetValue(key, out List<KeyValuePair<string, byte[]>> values))
					{
						result[key] = values = new List<KeyValuePair<string, byte[]>>();
					}
					// This operator contributes every string collected since the last operator;
					// the others contribute only the last one.
					if (token == StringResolver.Decode(-75525317))
					{
						foreach (byte[] operand in operands)
						{
							values.Add(new KeyValuePair<string, byte[]>(selectedName, operand));
						}
					}
					else if (operands.Count > 0)
					{
						values.Add(new KeyValuePair<string, byte[]>(selectedName, operands[operands.Count - 1]));
					}
				}
			}
			// Operands and the pending id are cleared after each operator, so nothing leaks into
			// the next one.
			operands.Clear();
			markerId = -1;
			expectId = false;
		}
		return result;
	}

	/// <summary>
	/// Resolves backslash escapes between start and end. A backslash before a line break (LF, CR or
	/// CRLF) is dropped, letter escapes become control bytes, and up to three octal digits form one
	/// byte. Any other escaped byte is kept as is. For example, "\101" gives 65, while "\777" is
	/// 511 and the byte cast keeps 255. A lone trailing backslash is kept.
	/// </summary>
	private static byte[] UnescapeLiteral(byte[] content, int start, int end)
	{
		List<byte> result = new List<byte>(end - start);
		for (int index = start; index < end; index++)
		{
			byte current = content[index];
			if (current != 92 || index + 1 >= end)
			{
				result.Add(current);
				continue;
			}
			index++;
			byte escaped = content[index];
			switch (escaped)
			{
			case 10:
				break;
			case 13:
				if (index + 1 < end && content[index + 1] == 10)
				{
					index++;
				}
				break;
			case 98:
				result.Add(8);
				break;
			case 102:
				result.Add(12);
				break;
			case 110:
				result.Add(10);
				break;
			case 114:
				result.Add(13);
				break;
			case 116:
				result.Add(9);
				break;
			default:
				if (escaped >= 48 && escaped <= 55)
				{
					int value = escaped - 48;
					for (int digits = 1; digits < 3 && index + 1 < end && content[index + 1] >= 48 && content[index + 1] <= 55; digits++)
					{
						value = value * 8 + (content[++index] - 48);
					}
					result.Add((byte)value);
				}
				else
				{
					result.Add(escaped);
				}
				break;
			}
		}
		return result.ToArray();
	}

	/// <summary>
	/// Pairs hex digits into bytes, ignoring non-hex bytes. An odd final digit becomes the high
	/// nibble with a zero low nibble, so "414" gives 0x41, 0x40.
	/// </summary>
	private static byte[] DecodeHex(byte[] content, int start, int end)
	{
		List<byte> result = new List<byte>();
		int high = -1;
		for (int index = start; index < end; index++)
		{
			int digit = HexValue(content[index]);
			if (digit >= 0)
			{
				if (high < 0)
				{
					high = digit;
				}
				else
				{
					result.Add((byte)(high * 16 + digit));
					high = -1;
				}
			}
		}
		if (high >= 0)
		{
			result.Add((byte)(16 * high));
		}
		return result.ToArray();
	}

	/// <summary>
	/// Expects position at the opening parenthesis and tracks nesting depth, skipping the byte
	/// after each backslash. Returns the offset after the matching close and throws if the string
	/// never closes.
	/// </summary>
	private static int SkipLiteralString(byte[] content, int position, int end)
	{
		int depth = 0;
		while (position < end)
		{
			byte current = content[position];
			if (current == 92)
			{
				position += 2;
				continue;
			}
			if (current == 40)
			{
				depth++;
			}
			else if (current == 41)
			{
				depth--;
				if (depth == 0)
				{
					return position + 1;
				}
			}
			position++;
		}
		throw new Exception(StringResolver.Decode(-75903740));
	}

	/// <summary>
	/// Returns the offset after the closing byte, or the scan end if there is none; unlike literal
	/// strings this does not throw.
	/// </summary>
	private static int SkipHexString(byte[] content, int position, int end)
	{
		position++;
		while (position < end && content[position] != 62)
		{
			position++;
		}
		if (position >= end)
		{
			return position;
		}
		return position + 1;
	}

	/// <summary>
	/// Skips the leading slash and then every regular byte, returning the offset just past the
	/// name.
	/// </summary>
	private static int SkipName(byte[] content, int position, int end)
	{
		position++;
		while (position < end && !IsWhiteSpace(content[position]) && !IsDelimiter(content[position]))
		{
			position++;
		}
		return position;
	}

	/// <summary>
	/// Recognizes operators that draw something: eight single-character ones and five two-character
	/// ones checked by their first letter.
	/// </summary>
	private static bool IsPaintingOperator(string token)
	{
		if (token != null)
		{
			switch (token.Length)
			{
			case 1:
				switch (token[0])
				{
				case '"':
				case '\'':
				case 'B':
				case 'F':
				case 'S':
				case 'b':
				case 'f':
				case 's':
					return true;
				}
				break;
			case 2:
				switch (token[0])
				{
				case 'B':
					if (token == StringResolver.Decode(-75525778))
					{
						return true;
					}
					break;
				case 'T':
					if (token == StringResolver.Decode(-75525342) || token == StringResolver.Decode(-75525317))
					{
						return true;
					}
					break;
				case 'b':
					if (token == StringResolver.Decode(-75525807))
					{
						return true;
					}
					break;
				case 'f':
					if (token == StringResolver.Decode(-75525673))
					{
						return true;
					}
					break;
				case 's':
					if (token == StringResolver.Decode(-75525666))
					{
						return true;
					}
					break;
				}
				break;
			}
		}
		return false;
	}

	/// <summary>
	/// Empty tokens, four keyword operands and tokens starting with a digit, sign or dot count as
	/// operands. Anything else is taken as an operator.
	/// </summary>
	private static bool IsOperand(string token)
	{
		if (token.Length == 0)
		{
			return true;
		}
		if (token == StringResolver.Decode(-75673253) || token == StringResolver.Decode(-75673265) || token == StringResolver.Decode(-75673258) || token == StringResolver.Decode(-75685821))
		{
			return true;
		}
		char first = token[0];
		if (first <= '9')
		{
			switch (first)
			{
			case '+':
			case '-':
			case '.':
				return true;
			}
			return first >= '0';
		}
		return false;
	}

	/// <summary>
	/// Accepts NUL, tab, LF, form feed, CR and space.
	/// </summary>
	private static bool IsWhiteSpace(byte value)
	{
		if (value != 0 && value != 9 && value != 10 && value != 12 && value != 13)
		{
			return value == 32;
		}
		return true;
	}

	/// <summary>
	/// Accepts the parentheses, angle brackets, square and curly brackets, slash and percent.
	/// </summary>
	private static bool IsDelimiter(byte value)
	{
		if (value != 40 && value != 41 && value != 60 && value != 62 && value != 91 && value != 93 && value != 123 && value != 125 && value != 47)
		{
			return value == 37;
		}
		return true;
	}

	/// <summary>
	/// Maps each byte to the char of the same value, so the result has one char per byte.
	/// </summary>
	private static string GetString(byte[] content, int start, int end)
	{
		int count = end - start;
		char[] characters = new char[count];
		for (int index = 0; index < count; index++)
		{
			characters[index] = (char)content[start + index];
		}
		return new string(characters);
	}

	/// <summary>
	/// Inverse of GetString; chars above 255 keep only their low byte.
	/// </summary>
	private static byte[] ToBytes(string text)
	{
		byte[] bytes = new byte[text.Length];
		for (int index = 0; index < text.Length; index++)
		{
			bytes[index] = (byte)text[index];
		}
		return bytes;
	}

	/// <summary>
	/// Returns null for null or empty input, malformed nesting, or when no section is nested or
	/// left open.
	/// </summary>
	public static byte[] TryRewriteMarkedRanges(byte[] content, int firstId, List<KeyValuePair<int, int>> idMap, List<int> unchangedIds)
	{
		if (content == null || content.Length == 0)
		{
			return null;
		}
		try
		{
			return RewriteMarkedRanges(content, firstId, idMap, unchangedIds);
		}
		catch
		{
			return null;
		}
	}

	/// <summary>
	/// Builds a tree of marked sections under a root covering the whole stream and rewrites it only
	/// if some section is nested or unterminated. root's children are written by WriteNode, and the
	/// bytes between them are copied verbatim. firstId is the first new id given to the extra
	/// copies of a split section.
	/// </summary>
	private static byte[] RewriteMarkedRanges(byte[] content, int firstId, List<KeyValuePair<int, int>> idMap, List<int> unchangedIds)
	{
		int length = content.Length;
		int position = 0;
		int markerId = -1;
		int operandStart = -1;
		bool expectId = false;
		bool nested = false;
		ScopeNode root = new ScopeNode
		{
			Start = 0,
			BodyStart = 0,
			ContentEnd = length,
			TokenEnd = length
		};
		List<ScopeNode> stack = new List<ScopeNode> { root };
		while (position < length)
		{
			byte current = content[position];
			if (IsWhiteSpace(current))
			{
				position++;
				continue;
			}
			if (operandStart < 0)
			{
				operandStart = position;
			}
			if (current == 37)
			{
				while (position < length && content[position] != 10 && content[position] != 13)
				{
					position++;
				}
				continue;
			}
			if (current == 40)
			{
				position = SkipLiteralString(content, position, length);
				continue;
			}
			if (current == 60)
			{
				position = ((position + 1 < length && content[position + 1] == 60) ? (position + 2) : SkipHexString(content, position, length));
				continue;
			}
			if (current == 62)
			{
				position = ((position + 1 < length && content[position + 1] == 62) ? (position + 2) : (position + 1));
				continue;
			}
			switch (current)
			{
			case 91:
			case 93:
			case 123:
			case 125:
				position++;
				continue;
			}
			if (current == 47)
			{
				int nameStart = position + 1;
				position = SkipName(content, position, length);
				expectId = GetString(content, nameStart, position) == StringResolver.Decode(-75903876);
				continue;
			}
			int tokenStart = position;
			while (position < length && !IsWhiteSpace(content[position]) && !IsDelimiter(content[position]))
			{
				position++;
			}
			string token = GetString(content, tokenStart, position);
			if (IsOperand(token))
			{
				if (expectId && int.TryParse(token, out int id))
				{
					markerId = id;
					expectId = false;
				}
				continue;
			}
			if (token == StringResolver.Decode(-75525908))
			{
				position = SkipInlineImage(content, position, length);
				operandStart = -1;
				markerId = -1;
				continue;
			}
			if (token == StringResolver.Decode(-75525930) || token == StringResolver.Decode(-75525915))
			{
				ScopeNode node = new ScopeNode
				{
					Start = ((operandStart >= 0) ? operandStart : tokenStart),
					BodyStart = position,
					ObjectId = ((token == StringResolver.Decode(-75525930)) ? markerId : (-1))
				};
				node.HasObjectId = node.ObjectId >= 0;
				ScopeNode parent = stack[stack.Count - 1];
				// A nested first-form opener with no id whose operands contain the checked
				// substring is pushed but not attached. Its bytes then stay inside the parent's
				// segments.
				if (parent != root && !node.HasObjectId && token == StringResolver.Decode(-75525930) && GetString(content, node.Start, tokenStart).Contains(StringResolver.Decode(-75903710)))
				{
					node.IsInvalid = true;
				}
				else
				{
					parent.Children.Add(node);
					if (parent != root)
					{
						nested = true;
					}
				}
				stack.Add(node);
			}
			else if (token == StringResolver.Decode(-75526080))
			{
				// The root never closes, so a closer with only the root on the stack is
				// unbalanced.
				if (stack.Count <= 1)
				{
					throw new Exception(StringResolver.Decode(-75903842));
				}
				ScopeNode closing = stack[stack.Count - 1];
				// ContentEnd is where the closer token starts and TokenEnd where it ends, so a
				// node's body excludes its closer.
				closing.ContentEnd = tokenStart;
				closing.TokenEnd = position;
				stack.RemoveAt(stack.Count - 1);
			}
			markerId = -1;
			operandStart = -1;
		}
		bool unterminated = false;
		// Sections still open at the end are treated as running to the end of the stream. An
		// unattached one throws instead, and the wrapper returns null.
		while (stack.Count > 1)
		{
			ScopeNode open = stack[stack.Count - 1];
			if (open.IsInvalid)
			{
				throw new Exception(StringResolver.Decode(-75903696));
			}
			open.ContentEnd = length;
			open.TokenEnd = length;
			open.IsUnterminated = true;
			stack.RemoveAt(stack.Count - 1);
			unterminated = true;
		}
		if (!nested && !unterminated)
		{
			return null;
		}
		MemoryStream output = new MemoryStream(length + 256);
		// A one-element array lets the recursive writers share and advance one id counter.
		int[] nextId = new int[1] { firstId };
		int written = 0;
		foreach (ScopeNode child in root.Children)
		{
			output.Write(content, written, child.Start - written);
			WriteNode(content, child, output, nextId, idMap, unchangedIds);
			written = child.TokenEnd;
		}
		output.Write(content, written, length - written);
		return output.ToArray();
	}

	/// <summary>
	/// A node without children is copied whole, with a closing text appended if it never closed. A
	/// node with children is split: each stretch of its body between children that draws something
	/// becomes its own section with a copy of the node's header. The children are written in
	/// between, and the node's original closer is dropped. For example, A(id 7)[p1 B[p2] p3] with
	/// firstId 100 becomes A[p1], B[p2], A(id 100)[p3], and idMap gets (7, 100).
	/// </summary>
	private static void WriteNode(byte[] content, ScopeNode node, MemoryStream output, int[] nextId, List<KeyValuePair<int, int>> idMap, List<int> unchangedIds)
	{
		if (node.Children.Count == 0)
		{
			output.Write(content, node.Start, node.TokenEnd - node.Start);
			if (node.IsUnterminated)
			{
				byte[] bytes = ToBytes(StringResolver.Decode(-75903904));
				output.Write(bytes, 0, bytes.Length);
			}
		}
		else
		{
			bool opened = false;
			int segmentStart = node.BodyStart;
			for (int index = 0; index <= node.Children.Count; index++)
			{
				int segmentEnd = ((index < node.Children.Count) ? node.Children[index].Start : node.ContentEnd);
				WriteSegment(content, node, segmentStart, segmentEnd, output, ref opened, nextId, idMap);
				if (index < node.Children.Count)
				{
					WriteNode(content, node.Children[index], output, nextId, idMap, unchangedIds);
					segmentStart = node.Children[index].TokenEnd;
				}
			}
			// An id-bearing node whose own bytes never drew anything keeps no header at all; its
			// id is reported as unchanged.
			if (!opened && node.HasObjectId && unchangedIds != null)
			{
				unchangedIds.Add(node.ObjectId);
			}
		}
	}

	/// <summary>
	/// Copies a segment without painting content as is. Otherwise it writes the header, a newline,
	/// the segment and the closing text. The first wrapped segment keeps the original header. Later
	/// ones of an id-bearing node get the next new id, and the old-to-new pair is added to idMap.
	/// </summary>
	private static void WriteSegment(byte[] content, ScopeNode node, int start, int end, MemoryStream output, ref bool opened, int[] nextId, List<KeyValuePair<int, int>> idMap)
	{
		if (end > start)
		{
			if (!ContainsPaintingContent(content, start, end))
			{
				output.Write(content, start, end - start);
				return;
			}
			byte[] header = ((!opened || !node.HasObjectId) ? CopyRange(content, node.Start, node.BodyStart) : ReplaceMarkerId(CopyRange(content, node.Start, node.BodyStart), nextId[0]++));
			if (opened && node.HasObjectId && idMap != null)
			{
				idMap.Add(new KeyValuePair<int, int>(node.ObjectId, nextId[0] - 1));
			}
			opened = true;
			output.Write(header, 0, header.Length);
			output.WriteByte(10);
			output.Write(content, start, end - start);
			byte[] bytes = ToBytes(StringResolver.Decode(-75903904));
			output.Write(bytes, 0, bytes.Length);
		}
	}

	/// <summary>
	/// Returns true at the first inline image, name-consuming operator or painting operator in the
	/// range.
	/// </summary>
	private static bool ContainsPaintingContent(byte[] content, int start, int end)
	{
		int position = start;
		while (position < end)
		{
			byte current = content[position];
			if (IsWhiteSpace(current))
			{
				position++;
				continue;
			}
			if (current == 37)
			{
				while (position < end && content[position] != 10 && content[position] != 13)
				{
					position++;
				}
				continue;
			}
			if (current == 40)
			{
				position = SkipLiteralString(content, position, end);
				continue;
			}
			if (current == 60)
			{
				position = ((position + 1 < end && content[position + 1] == 60) ? (position + 2) : SkipHexString(content, position, end));
				continue;
			}
			if (current == 62)
			{
				position = ((position + 1 < end && content[position + 1] == 62) ? (position + 2) : (position + 1));
				continue;
			}
			switch (current)
			{
			case 91:
			case 93:
			case 123:
			case 125:
				position++;
				continue;
			}
			if (current == 47)
			{
				position = SkipName(content, position, end);
				continue;
			}
			int tokenStart = position;
			while (position < end && !IsWhiteSpace(content[position]) && !IsDelimiter(content[position]))
			{
				position++;
			}
			string token = GetString(content, tokenStart, position);
			if (IsOperand(token))
			{
				continue;
			}
			if (token == StringResolver.Decode(-75525908))
			{
				return true;
			}
			if (token == StringResolver.Decode(-75525979) || IsPaintingOperator(token))
			{
				return true;
			}
		}
		return false;
	}

	private static byte[] CopyRange(byte[] content, int start, int end)
	{
		byte[] copy = new byte[end - start];
		Array.Copy(content, start, copy, 0, copy.Length);
		return copy;
	}

	/// <summary>
	/// Finds the searched text in the header, skips five characters and any whitespace, and
	/// replaces the following digit run with the id in invariant form. Throws if the text or the
	/// digits are missing.
	/// </summary>
	private static byte[] ReplaceMarkerId(byte[] header, int id)
	{
		string text = GetString(header, 0, header.Length);
		int index = text.IndexOf(StringResolver.Decode(-75904301), StringComparison.Ordinal);
		if (index < 0)
		{
			throw new Exception(StringResolver.Decode(-75904273));
		}
		int digitsStart = index + 5;
		for (; digitsStart < text.Length && IsWhiteSpace((byte)text[digitsStart]); digitsStart++)
		{
		}
		int digitsEnd;
		for (digitsEnd = digitsStart; digitsEnd < text.Length && char.IsDigit(text[digitsEnd]); digitsEnd++)
		{
		}
		if (digitsEnd == digitsStart)
		{
			throw new Exception(StringResolver.Decode(-75904268));
		}
		return ToBytes(text.Substring(0, digitsStart) + id.ToString(CultureInfo.InvariantCulture) + text.Substring(digitsEnd));
	}

	/// <summary>
	/// One marked section in the rewrite tree. Start is where its operands begin, BodyStart is just
	/// after its opener, and ContentEnd and TokenEnd bound its closer.
	/// </summary>
	private sealed class ScopeNode
	{
		public int Start;

		public int BodyStart;

		public bool HasObjectId;

		public bool IsUnterminated;

		public bool IsInvalid;

		public int ContentEnd = -1;

		public int TokenEnd = -1;

		public int ObjectId = -1;

		public readonly List<ScopeNode> Children = new List<ScopeNode>();
	}

	/// <summary>
	/// One numbered name handed out by RenameResources: Index is the number, Id the section's id,
	/// and NextId the first id after the section closes, or -1.
	/// </summary>
	internal sealed class ResourceOccurrence
	{
		public int Index;

		public int Id;

		public int NextId = -1;
	}

	/// <summary>
	/// An open or closed section in RenameResources. Start and End bound its opener token,
	/// IdPosition is where its inline dictionary closes, and ContentEnd is set when it closes.
	/// </summary>
	private sealed class MarkedFrame
	{
		public bool IsHidden;

		public bool HasContent;

		public bool IsSimpleMarker;

		public string ContentName;

		public int Id = -1;

		public int IdPosition = -1;

		public int Start = -1;

		public int End = -1;

		public int ContentEnd = -1;
	}

	/// <summary>
	/// Start is at the name's slash and End just past the name; Value holds the name without the
	/// slash.
	/// </summary>
	internal sealed class TextSpan
	{
		public int Start;

		public int End;

		public string Value;
	}

	/// <summary>
	/// An insertion at Offset into the original bytes; Order keeps the sequence of edits at one
	/// offset.
	/// </summary>
	private sealed class TextEdit
	{
		public int Offset;

		public int Order;

		public string Text;
	}
}
