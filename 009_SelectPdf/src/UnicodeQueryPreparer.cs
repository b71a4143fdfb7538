/*
 * Prepares a query string under string-preparation rules, using its own tables. Code points in the
 * mapped-to-nothing ranges vanish and those in the space ranges become an ASCII space, after which
 * the result is NFKC-normalized. Prohibited code points, unassigned code points or badly mixed
 * directions cause failure. The tables are flat arrays of sorted inclusive range pairs, searched
 * by halving.
 */
using System;
using System.Text;

internal static class UnicodeQueryPreparer
{
	private static readonly int[] MappedToNothingRanges;
	private static readonly int[] SpaceRanges;
	private static readonly int[] ProhibitedRanges;
	private static readonly int[] UnassignedRanges;
	private static readonly int[] RightToLeftRanges;
	private static readonly int[] LeftToRightRanges;
	internal static bool TryPrepareQuery(string input, out string output)
	{
		// This is set before any check, so every false return leaves output holding the original
		// input, which PrepareQuery then returns.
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
			string normalized = builder.ToString().Normalize(NormalizationForm.FormKC);
			// An empty result after mapping and normalization, as when every code point maps to
			// nothing, counts as success.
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
					// first is fixed by the first code point and last by the final one, with 1 for
					// right-to-left and 0 otherwise.
					first = isRightToLeft ? 1 : 0;
				}
				last = isRightToLeft ? 1 : 0;
			}
			if (hasRightToLeft)
			{
				// For example, right-to-left, digit, right-to-left passes if the digit is in
				// neither direction table, but a string ending on a left-to-right letter fails.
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
			// Normalize throws ArgumentException on invalid input, and that is reported here as
			// failure.
			return false;
		}
	}
	internal static string PrepareQuery(string input)
	{
		string prepared;
		TryPrepareQuery(input, out prepared);
		return prepared;
	}
	/// <summary>
	/// A high surrogate followed by a low one gives the combined code point and advances index by
	/// one; a lone surrogate gives -1.
	/// </summary>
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
