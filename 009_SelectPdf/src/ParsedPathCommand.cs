/*
 * Reads the layout setting stored under key from the writer and records it either as one overall
 * tag or as values for chosen rows, columns or single cells of the grid set up by the base class.
 * Each value is checked, ignoring case, against allowedValues, and a value not in that list throws
 * ArgumentException. When the writer has no entry, the writer's defaults supply the tag. Otherwise
 * the text is tokenized: row and column selector tokens build masks, and the next plain value
 * token is applied to whatever those masks select. When no overall tag results, a tag is then
 * chosen from the defaults or from cell (0,0).
 */
using System;
internal sealed class ParsedPathCommand : CellGrid
{
    internal ParsedPathCommand(int rowCount, int columnCount, byte kind, string key, string[] allowedValues, ByteWriter writer) : base(rowCount, columnCount, kind)
    {
        byte state;
        string value = writer.GetValue(key);
        string token;
        bool found = false;
        bool[] rowMask, columnMask;
        int index;
        // A missing setting means no per-row, per-column or per-cell values exist, so only the
        // default becomes the tag.
        if (value == null)
        {
            value = writer.GetDefaults().GetValue(key);
            // Case-insensitive membership test: "left" matches an allowed "Left". Duplicates in
            // allowedValues do no harm, because the flag is only ever set.
            for (index = allowedValues.Length - 1; index >= 0; index--)
            {
                if (value.ToUpper().Equals(allowedValues[index].ToUpper()))
                {
                    found = true;
                }
            }
            if (!found)
            {
                throw new System.ArgumentException(StringResolver.Decode(-75930682));
            }
            SetTag(value);
        }
        else
        {
            int allowedIndex, row, column, emptyCount;
            ByteHelpers.CharCursor cursor = new ByteHelpers.CharCursor(value);
            // state records which masks are pending: 0 none, 1 columns only, 2 rows only, 3 both.
            // It is reset to 0 after every value token.
            state = 0;
            rowMask = null;
            columnMask = null;
            while (cursor.HasMoreTokens())
            {
                token = cursor.NextToken();
                switch (token[0])
                {
                // A column selector; if a row mask is already pending, the two combine into state
                // 3.
                case 'c':
                {
                    columnMask = ParseIndexMask(token, ColumnCount);
                    if (state == 2)
                    {
                        state = 3;
                    }
                    else
                    {
                        state = 1;
                    }
                    break;
                }

                // A row selector, mirroring the column case. A later selector of the same kind
                // replaces the earlier mask.
                case 't':
                {
                    rowMask = ParseIndexMask(token, RowCount);
                    if (state == 1)
                    {
                        state = 3;
                    }
                    else
                    {
                        state = 2;
                    }
                    break;
                }

                // Any other token is a value; it is validated before it is applied, so one bad
                // token throws even after earlier tokens were stored.
                default:
                {
                    found = false;
                    for (allowedIndex = allowedValues.Length - 1; allowedIndex >= 0; allowedIndex--)
                    {
                        if (token.ToUpper().Equals(allowedValues[allowedIndex].ToUpper()))
                        {
                            found = true;
                        }
                    }
                    if (!found)
                    {
                        throw new System.ArgumentException(StringResolver.Decode(-75930682));
                    }
                    // Dispatches on the pending selection, for example "c… t… X" reaches state 3
                    // and X goes only to cells whose row and column are both marked.
                    switch (state)
                    {
                    // With no selector before it, the value becomes the overall tag, and a later
                    // bare value replaces it.
                    case 0:
                    {
                        SetTag(token);
                        break;
                    }

                    case 2:
                    {
                        for (row = rowMask.Length - 1; row >= 0; row--)
                        {
                            if (rowMask[row])
                            {
                                SetRowValue(row, token);
                            }
                        }
                        break;
                    }

                    case 1:
                    {
                        for (column = columnMask.Length - 1; column >= 0; column--)
                        {
                            if (columnMask[column])
                            {
                                SetColumnValue(column, token);
                            }
                        }
                        break;
                    }

                    default:
                    {
                        for (row = rowMask.Length - 1; row >= 0; row--)
                        {
                            for (column = columnMask.Length - 1; column >= 0; column--)
                            {
                                if (rowMask[row] && columnMask[column])
                                {
                                    SetCellValue(row, column, token);
                                }
                            }
                        }
                        break;
                    }

                    }
                    // Clearing the masks means a selector applies only to the first value that
                    // follows it.
                    state = 0;
                    rowMask = null;
                    columnMask = null;
                    break;
                }

                }
            }
            // Runs only when no bare value token was given, so the tag must come from defaults or
            // from cell (0,0).
            if (GetTag() == null)
            {
                // Counts cells whose CellTypes entry is 0, meaning no row, column or cell value
                // reached them.
                emptyCount = 0;
                for (row = rowCount - 1; row >= 0; row--)
                {
                    for (column = columnCount - 1; column >= 0; column--)
                    {
                        if (CellTypes[row][column] == 0)
                        {
                            emptyCount++;
                        }
                    }
                }
                // If any cell is left uncovered, the default becomes the tag and the per-cell data
                // stays as parsed.
                if (emptyCount != 0)
                {
                    value = writer.GetDefaults().GetValue(key);
                    found = false;
                    for (allowedIndex = allowedValues.Length - 1; allowedIndex >= 0; allowedIndex--)
                    {
                        if (value.ToUpper().Equals(allowedValues[allowedIndex].ToUpper()))
                        {
                            found = true;
                        }
                    }
                    if (!found)
                    {
                        throw new System.ArgumentException(StringResolver.Decode(-75930631) + key + StringResolver.Decode(-75930723) + value);
                    }
                    SetTag(value);
                    return;
                }
                // Every cell is covered, so the value at (0,0) is promoted to the tag and the
                // entries behind that value are cleared below.
                SetTag(ReadCell(0, 0));
                switch (CellTypes[0][0])
                {
                // Resets the type-1 entries in column 0 to 0 and clears ColumnValues[0].
                case 1:
                {
                    for (row = rowCount - 1; row >= 0; row--)
                    {
                        if (CellTypes[row][0] == 1)
                        {
                            CellTypes[row][0] = 0;
                        }
                    }
                    ColumnValues[0] = null;
                    break;
                }

                // Resets the type-2 entries in row 0 to 0 and clears RowValues[0].
                case 2:
                {
                    for (column = columnCount - 1; column >= 0; column--)
                    {
                        if (CellTypes[0][column] == 2)
                        {
                            CellTypes[0][column] = 0;
                        }
                    }
                    RowValues[0] = null;
                    break;
                }

                // Resets only cell (0,0) and clears its entry in CellValues.
                case 3:
                {
                    CellTypes[0][0] = 0;
                    CellValues[StringResolver.Decode(-75510016)] = null;
                    break;
                }

                }
            }
        }
    }
}
