/*
 * Produces labels as a bijective numeral with no zero digit, where every name of one length comes
 * before every longer name.
 */
using System;

/// <remarks>
/// Converts a number to its corresponding name, using a given collation. For example,
/// using collation {a, b, c} the numbers 1, 2, 3, 4, are converted to a, b, c, aa
/// </remarks>
sealed class BijectiveBaseConverter
{
    /// <summary>
    /// Converts a number to its corresponding name based on positive 1-based index.
    /// e.g. if <code>collation</code> is &quot;abcd&quot;, then the number 1 is converted
    /// to &quot;a&quot;, 2 to &quot;b&quot;, 4 to &quot;d&quot; and 5 to &quot;aa&quot;
    /// </summary>
    /// <param name="number">A <c>Int32</c> that must be &gt;= 1</param>
    /// <param name="collation">The collation to use</param>
    /// <returns>The name the number was converted to</returns>
    public static string ToBijectiveString(int number, char[] collation)
    {
        if (number < 1)
        {
            throw new ArgumentException(StringTable.GetString(-1702971055));
        }

        int radix = collation.Length;
        // Shifting to zero-based lets the loops treat the shortest names as indices 0 to radix−1.
        number--;
        int length = 1;
        long offset = 0;
        long span = radix;

        // Each pass adds all names of the current length to offset; with radix 4 and input 5,
        // number is 4, so the loop runs once, giving length 2 and offset 4.
        while (number >= span + offset)
        {
            length++;
            offset += span;
            span *= radix;
        }

        // In that example remainder is 0, written as two base-4 digits, so both characters are
        // collation[0] and the result is "aa".
        long remainder = number - offset;
        char[] chars = new char[length];

        while (length > 0)
        {
            chars[--length] = collation[(int)(remainder % radix)];
            remainder /= radix;
        }

        return new string(chars);
    }
}
