/*
 * Parses a rule expression that gives each table row, column or cell two parallel lists of
 * integers, with the default set first. A token starting with 'c' or 't' picks a column or row
 * mask, and both together pick their intersection. The numeric pairs that follow are stored for
 * that scope, with first numbers in list 0 and second numbers in list 1. Lookups choose the most
 * specific scope their arguments name, read a level from the loader, and index that scope's list
 * by level minus offset, clamping to the last entry.
 */
using System;
using System.Collections.Generic;

internal sealed class RangeExpressionParser : CellGrid
{
    private TableDataLoader loader;

    public RangeExpressionParser(int rowCount, int columnCount, byte kind, TableDataLoader loader)
        : base(rowCount, columnCount, kind)
    {
        this.loader = loader;
    }

    internal RangeExpressionParser(int rowCount, int columnCount, byte kind, ITransform transform, TableDataLoader loader, ByteWriter writer)
        : base(rowCount, columnCount, kind)
    {
        this.loader = loader;
        string expression = writer.__nd886fa87c462adf3b0405369(StringResolver.Decode(-75580487));
        // Without an expression, both default lists hold only 65535, so every lookup returns that
        // value.
        List<object>[] defaults = new List<object>[2];
        defaults[0] = new List<object>(10);
        defaults[0].Add(65535);
        defaults[1] = new List<object>(10);
        defaults[1].Add(65535);
        SetTag(defaults);
        if (expression == null)
        {
            return;
        }

        ByteHelpers.CharCursor cursor = new ByteHelpers.CharCursor(expression);
        byte scope = 0;
        bool[] rowMask = null;
        bool[] columnMask = null;
        bool finished = false;
        bool pending = false;
        string token = null;
        // The numeric loop reads one token ahead, and `pending` carries that token into the next
        // pass so it is not read twice.
        while ((cursor.vhl() | pending) && !finished)
        {
            List<object>[] values = new List<object>[2];
            if (!pending)
            {
                token = cursor.vhk();
            }
            pending = false;
            char prefix = token[0];
            // A 'c' after a 't' makes the scope the intersection (3). A second 'c' only replaces
            // the column mask.
            if (prefix == 'c')
            {
                columnMask = ParseIndexMask(token, ColumnCount);
                if (scope == 2)
                {
                    scope = 3;
                    continue;
                }
                scope = 1;
                continue;
            }
            if (prefix == 't')
            {
                rowMask = ParseIndexMask(token, RowCount);
                if (scope == 1)
                {
                    scope = 3;
                    continue;
                }
                scope = 2;
                continue;
            }
            // After its scope prefixes, each group must start with a number; any other token is
            // rejected.
            if (!char.IsDigit(token[0]))
            {
                throw new ArgumentException(StringResolver.Decode(-75509911) + token);
            }
            values[0] = new List<object>(10);
            values[1] = new List<object>(10);
            bool exhausted = false;
            // Numbers are taken in pairs. For the input "4 8 16 32", list 0 becomes [4, 16] and
            // list 1 becomes [8, 32]. An odd count fails when the second number of a pair is read.
            do
            {
                int first;
                int second;
                try
                {
                    first = int.Parse(token);
                    try
                    {
                        token = cursor.vhk();
                    }
                    catch (ArgumentOutOfRangeException)
                    {
                        throw new ArgumentException(StringResolver.Decode(-75580489));
                    }
                    second = int.Parse(token);
                    // Each number must equal 1 shifted left by IntegerMath.yqc of itself.
                    if (first != 1 << IntegerMath.yqc(first) || second != 1 << IntegerMath.yqc(second))
                    {
                        throw new ArgumentException(StringResolver.Decode(-75580547));
                    }
                }
                catch (FormatException)
                {
                    throw new ArgumentException(StringResolver.Decode(-75580625) + token + StringResolver.Decode(-75581245));
                }
                values[0].Add(first);
                values[1].Add(second);
                // When the input runs out straight after a pair, this is the last group and the
                // outer loop ends.
                if (!cursor.vhl())
                {
                    exhausted = true;
                    break;
                }
                token = cursor.vhk();
            } while (char.IsDigit(token[0]));

            // Scope 0 (no prefix) replaces the default lists for the whole table.
            if (scope == 0)
            {
                SetTag(values);
            }
            else if (scope == 2)
            {
                for (int row = rowMask.Length - 1; row >= 0; row--)
                {
                    if (rowMask[row])
                    {
                        SetRowValue(row, values);
                    }
                }
            }
            else if (scope == 1)
            {
                for (int column = columnMask.Length - 1; column >= 0; column--)
                {
                    if (columnMask[column])
                    {
                        SetColumnValue(column, values);
                    }
                }
            }
            else
            {
                for (int row = rowMask.Length - 1; row >= 0; row--)
                {
                    for (int column = columnMask.Length - 1; column >= 0; column--)
                    {
                        if (rowMask[row] && columnMask[column])
                        {
                            SetCellValue(row, column, values);
                        }
                    }
                }
            }

            // After each group, the scope and masks are reset, so a later group with no prefix
            // replaces the default again.
            finished = exhausted;
            pending = !exhausted;
            scope = 0;
            rowMask = null;
            columnMask = null;
        }
    }

    /// <summary>
    /// Example: with level 3, offset 1 and list [4, 16], the position is 2, which is past the end,
    /// so 16 is returned. The offset must not exceed the level, or the list indexer throws.
    /// </summary>
    public int GetFirstLevelValue(int row, int column, int offset)
    {
        int level;
        List<object>[] values = GetLevels(row, column, out level);
        int position = level - offset;
        if (values[0].Count > position)
        {
            return (int)values[0][position];
        }
        return (int)values[0][values[0].Count - 1];
    }

    public int GetSecondLevelValue(int row, int column, int offset)
    {
        int level;
        List<object>[] values = GetLevels(row, column, out level);
        int position = level - offset;
        if (values[1].Count > position)
        {
            return (int)values[1][position];
        }
        return (int)values[1][values[1].Count - 1];
    }

    /// <summary>
    /// A row or column of -1 means that coordinate is not given. The cell, row, column or default
    /// entry is chosen from which of the two are present, and the loader supplies the level from
    /// the same scope.
    /// </summary>
    private List<object>[] GetLevels(int row, int column, out int level)
    {
        List<object>[] values;
        bool hasRow = row != -1;
        bool hasColumn = column != -1;
        if (hasRow & hasColumn)
        {
            level = (int)loader.GetCellValue(row, column);
            values = (List<object>[])GetCellValue(row, column);
        }
        else if (hasRow && !hasColumn)
        {
            level = (int)loader.GetRowValue(row);
            values = (List<object>[])GetRowValue(row);
        }
        else if (!hasRow & hasColumn)
        {
            level = (int)loader.GetColumnValue(column);
            values = (List<object>[])GetColumnValue(column);
        }
        else
        {
            level = (int)loader.GetTag();
            values = (List<object>[])GetTag();
        }
        return values;
    }
}
