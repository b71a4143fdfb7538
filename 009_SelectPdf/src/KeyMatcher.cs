/*
 * Tests whether a CellGrid cell holds one of two fixed strings using case-sensitive Equals; a null
 * cell throws NullReferenceException and a non-string cell throws InvalidCastException.
 */
using System;

internal sealed class KeyMatcher : CellGrid
{
    public bool MatchesPrimaryKey(int row, int column)
    {
        if (((string)this.GetCellValue(row, column)).Equals(StringResolver.Decode(-75612815)))
        {
            return true;
        }
        return false;
    }
    public bool MatchesSecondaryKey(int row, int column)
    {
        if (((string)this.GetCellValue(row, column)).Equals(StringResolver.Decode(-75509783)))
        {
            return true;
        }
        return false;
    }
}
