/*
 * Picks a tag for the whole image and a value for each row of a SignalState from the
 * __nd0b24add73eafc358adbf8ea result of the ConvolutionFilter at [0][0] of each grid entry.
 * Without a spec option, rows and tag get Decode(-75606765) when the first three columns disagree,
 * Decode(-75606748) when they share 0, and Decode(-75606738) otherwise. With a spec, items are
 * read in order, a 't' item choosing rows for the item after it. A closing pass then checks each
 * row's value against its common component value, switching or rejecting rows that do not match.
 */
using System;

internal sealed class BlendDesignValidator : SignalState
{
    internal BlendDesignValidator(int rows, int columns, byte kind, TileGrid grid, ByteWriter options) : base(rows, columns, kind)
    {
        // A null spec selects the default choice; anything else is parsed item by item.
        string spec = options.__nd886fa87c462adf3b0405369(StringResolver.Decode(-75606079));
        if (spec == null)
        {
            // With fewer than three columns, no row value is set and the loops over columns 0 to 2
            // never run.
            if (columns < 3)
            {
                SetTag(StringResolver.Decode(-75606765));
                return;
            }

            // When this option test is true, no grid entry is read and rows stay unset.
            if (options.__na9424c48bcf9ff456bf618b8(StringResolver.Decode(-75509794)))
            {
                SetTag(StringResolver.Decode(-75606738));
                return;
            }

            int[] columnValues = new int[ColumnCount];
            for (int column = 0; column < 3; column++)
            {
                // Each grid value must be a ConvolutionFilter[][] with at least one element, or
                // the cast or index throws.
                ConvolutionFilter[][] filters = (ConvolutionFilter[][])grid.GetColumnValue(column);
                columnValues[column] = filters[0][0].__nd0b24add73eafc358adbf8ea();
            }

            bool columnsMixed = false;
            for (int column = 1; column < 3; column++)
            {
                if (columnValues[column] != columnValues[0])
                {
                    columnsMixed = true;
                }
            }

            // Values 1, 1, 1 give Decode(-75606738), 0, 0, 0 give Decode(-75606748), and 0, 1, 0
            // give Decode(-75606765).
            if (columnsMixed)
            {
                SetTag(StringResolver.Decode(-75606765));
            }
            else
            {
                ConvolutionFilter[][] filters = (ConvolutionFilter[][])grid.GetColumnValue(0);
                if (filters[0][0].__nd0b24add73eafc358adbf8ea() == 0)
                {
                    SetTag(StringResolver.Decode(-75606748));
                }
                else
                {
                    SetTag(StringResolver.Decode(-75606738));
                }
            }

            for (int row = 0; row < rows; row++)
            {
                int[] rowValues = new int[ColumnCount];
                for (int column = 0; column < 3; column++)
                {
                    ConvolutionFilter[][] cellFilters = (ConvolutionFilter[][])grid.GetCellValue(row, column);
                    rowValues[column] = cellFilters[0][0].__nd0b24add73eafc358adbf8ea();
                }

                bool rowMixed = false;
                for (int column = 1; column < 3; column++)
                {
                    if (rowValues[column] != rowValues[0])
                    {
                        rowMixed = true;
                    }
                }

                if (rowMixed)
                {
                    SetRowValue(row, StringResolver.Decode(-75606765));
                }
                else
                {
                    ConvolutionFilter[][] cellFilters = (ConvolutionFilter[][])grid.GetCellValue(row, 0);
                    if (cellFilters[0][0].__nd0b24add73eafc358adbf8ea() == 0)
                    {
                        SetRowValue(row, StringResolver.Decode(-75606748));
                    }
                    else
                    {
                        SetRowValue(row, StringResolver.Decode(-75606738));
                    }
                }
            }

            return;
        }

        // State 2 means a 't' item has set rowMask for the next keyword.
        ByteHelpers.CharCursor cursor = new ByteHelpers.CharCursor(spec);
        byte state = 0;
        bool[] rowMask = null;
        while (cursor.vhl())
        {
            string item = cursor.vhk();
            char prefix = item[0];
            if (prefix == 'c')
            {
                throw new System.ArgumentException(StringResolver.Decode(-75607316));
            }

            // A 't' item sets nothing itself; it marks rows, within RowCount, for the next
            // keyword.
            if (prefix == 't')
            {
                rowMask = CellGrid.ParseIndexMask(item, RowCount);
                state = 2;
                continue;
            }

            if (item.Equals(StringResolver.Decode(-75634077)))
            {
                if (state == 0)
                {
                    SetTag(StringResolver.Decode(-75606765));
                }
                else if (state == 2)
                {
                    for (int row = rowMask.Length - 1; row >= 0; row--)
                    {
                        if (rowMask[row])
                        {
                            SetRowValue(row, StringResolver.Decode(-75606765));
                        }
                    }
                }
            }
            else if (item.Equals(StringResolver.Decode(-75527226)))
            {
                // Per masked row this picks Decode(-75606738) for component value 1 and
                // Decode(-75606748) otherwise; GetComponentValue throws if that row's columns
                // disagree.
                if (columns < 3)
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75607392));
                }

                if (state == 0)
                {
                    SetTag(StringResolver.Decode(-75606738));
                }
                else if (state == 2)
                {
                    for (int row = rowMask.Length - 1; row >= 0; row--)
                    {
                        if (rowMask[row])
                        {
                            if (GetComponentValue(row, grid) == 1)
                            {
                                SetRowValue(row, StringResolver.Decode(-75606738));
                            }
                            else
                            {
                                SetRowValue(row, StringResolver.Decode(-75606748));
                            }
                        }
                    }
                }
            }
            else
            {
                // Any unknown item rejects the whole spec, with its text appended to the message.
                throw new System.ArgumentException(StringResolver.Decode(-75607435) + spec);
            }

            // The mask is dropped after each keyword, so a keyword with no 't' item just before it
            // applies to the tag.
            state = 0;
            rowMask = null;
        }

        // Rows a keyword did not set are then chosen from their first three cells as in the
        // default path.
        if (GetTag() == null)
        {
            SetTag(StringResolver.Decode(-75606765));
            for (int row = 0; row < rows; row++)
            {
                if (!HasRowValue(row))
                {
                    int[] values = new int[ColumnCount];
                    for (int column = 0; column < 3; column++)
                    {
                        ConvolutionFilter[][] filters = (ConvolutionFilter[][])grid.GetCellValue(row, column);
                        values[column] = filters[0][0].__nd0b24add73eafc358adbf8ea();
                    }

                    bool mixed = false;
                    for (int column = 1; column < 3; column++)
                    {
                        if (values[column] != values[0])
                        {
                            mixed = true;
                        }
                    }

                    if (mixed)
                    {
                        SetRowValue(row, StringResolver.Decode(-75606765));
                    }
                    else
                    {
                        ConvolutionFilter[][] filters = (ConvolutionFilter[][])grid.GetCellValue(row, 0);
                        if (filters[0][0].__nd0b24add73eafc358adbf8ea() == 0)
                        {
                            SetRowValue(row, StringResolver.Decode(-75606748));
                        }
                        else
                        {
                            SetRowValue(row, StringResolver.Decode(-75606738));
                        }
                    }
                }
            }
        }

        // Rows holding Decode(-75606765) pass; others must agree with the row's common component
        // value.
        for (int row = rows - 1; row >= 0; row--)
        {
            if (!((string)GetRowValue(row)).Equals(StringResolver.Decode(-75606765)))
            {
                // A Decode(-75606738) row needs value 1; with 0 it becomes Decode(-75606748),
                // unless HasRowValue is true, which throws.
                if (((string)GetRowValue(row)).Equals(StringResolver.Decode(-75606738)))
                {
                    switch (GetComponentValue(row, grid))
                    {
                        case 1:
                            continue;

                        case 0:
                            if (HasRowValue(row))
                            {
                                throw new System.ArgumentException(StringResolver.Decode(-75607492) + row.ToString());
                            }

                            SetRowValue(row, StringResolver.Decode(-75606748));
                            continue;

                        default:
                            throw new System.ArgumentException(StringResolver.Decode(-75607058));
                    }
                }

                // Other rows need value 0; value 1 switches them to Decode(-75606738) under the
                // same HasRowValue rule, and anything else throws.
                int componentValue = GetComponentValue(row, grid);
                if (componentValue != 0)
                {
                    if (componentValue == 1)
                    {
                        if (HasRowValue(row))
                        {
                            throw new System.ArgumentException(StringResolver.Decode(-75607151) + row.ToString());
                        }

                        SetRowValue(row, StringResolver.Decode(-75606738));
                    }
                    else
                    {
                        throw new System.ArgumentException(StringResolver.Decode(-75607058));
                    }
                }
            }
        }
    }

    /// <summary>
    /// Row -1 reads the column defaults. Unlike the other loops, all ColumnCount columns are
    /// compared: 1, 1, 0 throws, while 1, 1, 1 returns 1.
    /// </summary>
    private int GetComponentValue(int row, TileGrid grid)
    {
        int[] values = new int[ColumnCount];
        for (int column = 0; column < ColumnCount; column++)
        {
            ConvolutionFilter[][] filters;
            if (row == -1)
            {
                filters = (ConvolutionFilter[][])grid.GetColumnValue(column);
            }
            else
            {
                filters = (ConvolutionFilter[][])grid.GetCellValue(row, column);
            }

            values[column] = filters[0][0].__nd0b24add73eafc358adbf8ea();
        }

        bool mixed = false;
        for (int column = 1; column < ColumnCount; column++)
        {
            if (values[column] != values[0])
            {
                mixed = true;
            }
        }

        if (mixed)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75607229));
        }

        return values[0];
    }
}
