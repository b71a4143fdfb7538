/*
 * Prepares a Unicode label using string-preparation steps. It drops code points mapped to nothing,
 * turns space characters into an ASCII space and normalizes to NFKC. It then rejects prohibited or
 * unassigned code points and enforces the bidirectional rule. Each character class is a sorted
 * table of inclusive ranges found by binary search. TryPrepareLabel reports failure by returning
 * false, and PrepareLabel ignores that result.
 */
using System;
using System.Text;

internal static class UnicodeLabelPreparer
{
	private static readonly int[] MappedToNothingRanges;
	private static readonly int[] SpaceRanges;
	private static readonly int[] ProhibitedRanges;
	private static readonly int[] UnassignedRanges;
	private static readonly int[] RightToLeftRanges;
	private static readonly int[] LeftToRightRanges;
	internal static bool TryPrepareLabel(string input, out string output)
	{
		// Output starts as the input and is replaced only on success, so on failure PrepareLabel
		// returns the string unchanged.
		output = input;
		if (input == null || input.Length == 0)
		{
			return true;
		}
		try
		{
			StringBuilder builder = new StringBuilder(input.Length);
			for (int index = 0; index < input.Length; index++)
			{
				// ReadCodePoint steps index past a surrogate pair, so the loop increment lands on
				// the next character; a result of -1 means a lone surrogate.
				int codePoint = ReadCodePoint(input, ref index);
				if (codePoint < 0)
				{
					return false;
				}
				if (!InRanges(MappedToNothingRanges, codePoint))
				{
					if (InRanges(SpaceRanges, codePoint))
					{
						builder.Append(' ');
					}
					else
					{
						AppendCodePoint(builder, codePoint);
					}
				}
			}
			// The later checks run on the normalized text, because NFKC can yield code points that
			// were not in the input.
			string normalized = builder.ToString().Normalize(NormalizationForm.FormKC);
			if (normalized.Length == 0)
			{
				output = normalized;
				return true;
			}
			bool hasRightToLeft = false;
			bool hasLeftToRight = false;
			int first = -1;
			int last = -1;
			for (int index = 0; index < normalized.Length; index++)
			{
				int codePoint = ReadCodePoint(normalized, ref index);
				if (codePoint < 0 || InRanges(ProhibitedRanges, codePoint) || InRanges(UnassignedRanges, codePoint))
				{
					return false;
				}
				bool isRightToLeft = InRanges(RightToLeftRanges, codePoint);
				if (isRightToLeft)
				{
					hasRightToLeft = true;
				}
				if (InRanges(LeftToRightRanges, codePoint))
				{
					hasLeftToRight = true;
				}
				if (first < 0)
				{
					first = isRightToLeft ? 1 : 0;
				}
				last = isRightToLeft ? 1 : 0;
			}
			// Any right-to-left code point forbids left-to-right ones and requires both the first
			// and the last code point to be right-to-left.
			if (hasRightToLeft)
			{
				if (hasLeftToRight || first != 1 || last != 1)
				{
					return false;
				}
			}
			output = normalized;
			return true;
		}
		catch (ArgumentException)
		{
			return false;
		}
	}
	internal static string PrepareLabel(string input)
	{
		string prepared;
		TryPrepareLabel(input, out prepared);
		return prepared;
	}
	private static int ReadCodePoint(string text, ref int index)
	{
		char current = text[index];
		if (char.IsHighSurrogate(current))
		{
			if (index + 1 < text.Length && char.IsLowSurrogate(text[index + 1]))
			{
				int codePoint = char.ConvertToUtf32(current, text[index + 1]);
				index = index + 1;
				return codePoint;
			}
			return -1;
		}
		if (char.IsLowSurrogate(current))
		{
			return -1;
		}
		return current;
	}
	private static void AppendCodePoint(StringBuilder builder, int codePoint)
	{
		if (codePoint <= 65535)
		{
			builder.Append((char)codePoint);
			return;
		}
		builder.Append(char.ConvertFromUtf32(codePoint));
	}
	/// <summary>
	/// ranges holds ascending [start, end] pairs. For {32,32,160,160}, the value 160 misses pair 0,
	/// low moves to 1, and pair 1 matches.
	/// </summary>
	private static bool InRanges(int[] ranges, int codePoint)
	{
		int low = 0;
		int high = ranges.Length / 2 - 1;
		while (low <= high)
		{
			int middle = (low + high) / 2;
			if (codePoint < ranges[2 * middle])
			{
				high = middle - 1;
			}
			else
			{
				if (codePoint <= ranges[2 * middle + 1])
				{
					return true;
				}
				low = middle + 1;
			}
		}
		return false;
	}
}
