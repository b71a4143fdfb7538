/*
 * Compares two strings by ordinal character codes; a null or non-string argument makes the pair
 * compare equal.
 */
using System.Collections;

#nullable enable

internal sealed class OrdinalStringComparer : IComparer
{
    public int Compare(object? x, object? y)
    {
        string? xs = x as string;
        string? ys = y as string;
        if (xs != null && ys != null)
        {
            return (int)string.CompareOrdinal(xs, ys);
        }

        return 0;
    }
}
