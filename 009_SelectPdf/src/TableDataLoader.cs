/*
 * Fills a grid of numeric settings, made of a default tag plus per-row, per-column and per-cell
 * values, from a text string looked up by key, and answers maximum and minimum queries over the
 * cells. The constructor tokenizes the string and collects row and column masks until a number
 * applies to them. It then settles the default: from a second lookup when some cells stay
 * unassigned, or from cell (0,0) when every cell is covered. The query methods read each cell
 * through ReadCell.
 */
using System;

internal sealed class TableDataLoader : CellGrid
{
    internal TableDataLoader(int rows, int columns, byte type, ByteWriter writer, string key
        ) : base(rows, columns, type)
    {
        var str = writer.__nd886fa87c462adf3b0405369(key);
        // When the key has no string, the writer.ndp() lookup is parsed as the whole default and
        // no mask parsing happens; a non-integer result becomes an ArgumentException.
        if (str == null)
        {
            str = writer.ndp().__nd886fa87c462adf3b0405369(key);
            try
            {
                SetTag(int.Parse(str));
                return;
            }
            catch (FormatException)
            {
                throw new ArgumentException(StringResolver.Decode(-75574117));
            }
        }

        bool[] columnBits = null, rowBits = null;
        // state records the pending masks: 0 for none, 1 for a column mask only, 2 for a row mask
        // only and 3 for both. A 'c' after a 't', or a 't' after a 'c', moves to 3.
        var state = 0;
        var tokenizer = new ByteHelpers.CharCursor(str);

        while (tokenizer.vhl())
        {
            var token = tokenizer.vhk();
            char ch = token[0];
            if (ch == 'c')
            {
                columnBits = ParseIndexMask(token, ColumnCount);
                if (state == 2)
                    state = 3;
                else
                    state = 1;
            }
            else if (ch == 't')
            {
                rowBits = ParseIndexMask(token, RowCount);
                if (state == 1)
                    state = 3;
                else
                    state = 2;
            }
            else
            {
                // A number consumes the pending masks. Example: tokens "4", a t-mask marking rows
                // 0 and 2, then "7" give tag 4, and rows 0 and 2 are set to 7.
                int pattern;
                try
                {
                    pattern = int.Parse(token);
                }
                catch (FormatException)
                {
                    throw new ArgumentException(StringResolver.Decode(-75574086) + key + StringResolver.Decode(-75687369) + token);
                }

                switch (state)
                {
                    case 0:
                        SetTag(pattern);
                        break;
                    case 2:
                    {
                        for (var row = rowBits.Length - 1; row >= 0; row--)
                        {
                            if (rowBits[row])
                                SetRowValue(row, pattern);
                        }

                        break;
                    }
                    case 1:
                    {
                        for (var column = columnBits.Length - 1; column >= 0; column--)
                        {
                            if (columnBits[column])
                                SetColumnValue(column, pattern);
                        }

                        break;
                    }
                    default:
                    {
                        for (var row = rowBits.Length - 1; row >= 0; row--)
                        {
                            for (var column = columnBits.Length - 1; column >= 0; column--)
                            {
                                if (rowBits[row] && columnBits[column])
                                    SetCellValue(row, column, pattern);
                            }
                        }

                        break;
                    }
                }

                // Masks are cleared after every number, so each mask applies to one value only; a
                // mask at the end with no number after it is ignored.
                state = 0;
                columnBits = null;
                rowBits = null;
            }
        }


        // This runs only when no standalone number set the default.
        if (GetTag() == null)
        {
            // Counts cells whose CellTypes entry is still 0.
            var unset = 0;
            for (var row = rows - 1; row >= 0; row--)
            {
                for (var column = columns - 1; column >= 0; column--)
                {
                    if (CellTypes[row][column] == 0)
                        unset++;
                }
            }

            // When any such cell exists, the default comes from the writer.ndp() lookup, and a
            // non-integer value becomes an ArgumentException.
            if (unset != 0)
            {
                str = writer.ndp().__nd886fa87c462adf3b0405369(key);
                try
                {
                    SetTag(int.Parse(str));
                }
                catch (FormatException)
                {
                    throw new ArgumentException(StringResolver.Decode(-75574086) + key + StringResolver.Decode(-75687369) + str);
                }
            }
            else
            {
                // Every cell is covered, so cell (0,0)'s value becomes the default and the entry
                // that supplied it is cleared. For type 2 that is the row-0 cells of type 2 and
                // RowValues[0]; for type 1, the column-0 cells of type 1 and ColumnValues[0]; for
                // type 3, that cell's type and its CellValues entry.
                SetTag(GetCellValue(0, 0));
                switch (CellTypes[0][0])
                {
                    default:
                        break;
                    case 2:
                    {
                        for (var column = columns - 1; column >= 0; column--)
                        {
                            if (CellTypes[0][column] == 2)
                                CellTypes[0][column] = 0;
                        }

                        RowValues[0] = null;
                        break;
                    }
                    case 1:
                    {
                        for (var row = rows - 1; row >= 0; row--)
                        {
                            if (CellTypes[row][0] == 1)
                                CellTypes[row][0] = 0;
                        }

                        ColumnValues[0] = null;
                        break;
                    }
                    case 3:
                        CellTypes[0][0] = 0;
                        CellValues[StringResolver.Decode(-75510016)] = null;
                        break;
                }
            }
        }
    }

    internal static int NoLimit = int.MaxValue;

    /// <summary>
    /// Starts from akve, so the result is never below akve even when every cell is.
    /// </summary>
    internal int Maximum()
    {
        var width = (int)akve;
        {
            int pattern;
            for (var row = 0; row < RowCount; row++)
            {
                for (var column = 0; column < ColumnCount; column++)
                {
                    pattern = (int)ReadCell(row, column);
                    if (width < pattern)
                        width = pattern;
                }
            }
        }
        return width;
    }

    /// <summary>
    /// Starts from akve, so the result is never above akve even when every cell is.
    /// </summary>
    internal int Minimum()
    {
        var width = (int)akve;
        {
            int pattern;
            for (var row = 0; row < RowCount; row++)
            {
                for (var column = 0; column < ColumnCount; column++)
                {
                    pattern = (int)ReadCell(row, column);
                    if (width > pattern)
                        width = pattern;
                }
            }
        }
        return width;
    }

    /// <summary>
    /// Starts at 0, so a column whose values are all negative reports 0.
    /// </summary>
    internal int MaxInColumn(int column)
    {
        var width = 0;
        {
            int pattern;
            for (var row = 0; row < RowCount; row++)
            {
                pattern = (int)ReadCell(row, column);
                if (width < pattern)
                    width = pattern;
            }
        }
        return width;
    }

    /// <summary>
    /// Starts at NoLimit, so a grid with no rows returns int.MaxValue.
    /// </summary>
    internal int MinInColumn(int column)
    {
        var width = NoLimit;
        {
            int pattern;
            for (var row = 0; row < RowCount; row++)
            {
                pattern = (int)ReadCell(row, column);
                if (width > pattern)
                    width = pattern;
            }
        }
        return width;
    }

    /// <summary>
    /// Starts at 0, so a row whose values are all negative reports 0.
    /// </summary>
    internal int MaxInRow(int row)
    {
        var width = 0;
        {
            int pattern;
            for (var column = 0; column < ColumnCount; column++)
            {
                pattern = (int)ReadCell(row, column);
                if (width < pattern)
                    width = pattern;
            }
        }
        return width;
    }

    /// <summary>
    /// Starts at NoLimit, so a grid with no columns returns int.MaxValue.
    /// </summary>
    internal int MinInRow(int row)
    {
        var width = NoLimit;
        {
            int pattern;
            for (var column = 0; column < ColumnCount; column++)
            {
                pattern = (int)ReadCell(row, column);
                if (width > pattern)
                    width = pattern;
            }
        }
        return width;
    }
}
