/*
 * Fills a width-by-height grid from a specification string read from menu under a decoded key.
 * Tokens starting with 't' select rows through a mask, tokens starting with 'c' select columns,
 * and a number then assigns a positive value to the current selection. A number with no selection
 * sets the default tag. When no default is given, it is taken from another lookup or from cell
 * (0,0).
 */
using System;

internal sealed class GridConstraintSolver : CellGrid
{
    internal GridConstraintSolver(int tWidth, int tHeight, byte tBitsPerComponent,
        ByteWriter menu)
        : base(tWidth, tHeight, tBitsPerComponent)
    {
        string values = menu.__nd886fa87c462adf3b0405369(StringResolver.Decode(-75612591));
        if (values == null)
        {
            // A missing specification string is an error rather than an empty grid.
            throw new ArgumentException(StringResolver.Decode(-75612569));
        }

        ByteHelpers.CharCursor st_Values = new ByteHelpers.CharCursor(values);

        // Status 0 means nothing is selected, 2 means rows only, 1 means columns only, and 3 means
        // both, whichever came first.
        byte status = 0;
        bool[] t = null, c = null;
        string notes;
        while (st_Values.vhl())
        {
            // Lowercasing lets 'T' and 'C' select as well; any token starting with another
            // character is parsed as a number.
            notes = st_Values.vhk().ToLower();
            switch (notes[0])
            {
                case 't':
                    t = ParseIndexMask(notes, RowCount);
                    if (status == 1)
                    {
                        status = 3;
                    }
                    else
                    {
                        status = 2;
                    }

                    break;
                case 'c':
                    c = ParseIndexMask(notes, ColumnCount);

                    if (status == 2)
                    {
                        status = 3;
                    }
                    else
                    {
                        status = 1;
                    }

                    break;

                default:
                    int par;
                    try
                    {
                        // A token that is not an integer becomes an ArgumentException with the
                        // token appended.
                        par = int.Parse(notes);
                    }
                    catch (FormatException)
                    {
                        throw new ArgumentException(
                            StringResolver.Decode(-75612642) +
                            notes);
                    }

                    // Zero and negative values are rejected.
                    if (par <= (float) 0)
                    {
                        throw new ArgumentException(
                            StringResolver.Decode(-75612215) +
                            par.ToString());
                    }

                    if (status == 0)
                    {
                        SetTag(par);
                    }
                    else if (status == 2)
                    {
                        for (int i = t.Length - 1; i >= 0; i--)
                        {
                            if (t[i])
                            {
                                SetRowValue(i, par);
                            }
                        }
                    }
                    else if (status == 1)
                    {
                        for (int i = c.Length - 1; i >= 0; i--)
                        {
                            if (c[i])
                            {
                                SetColumnValue(i, par);
                            }
                        }
                    }
                    else
                    {
                        // With both masks set, only their intersection is assigned; rows {1} and
                        // columns {0, 2} give cells (1,0) and (1,2).
                        for (int i = t.Length - 1; i >= 0; i--)
                        {
                            for (int j = c.Length - 1; j >= 0; j--)
                            {
                                if (t[i] && c[j])
                                {
                                    SetCellValue(i, j, par);
                                }
                            }
                        }
                    }


                    // The selection is cleared after each number, so every value needs its own
                    // selectors; selectors left at the end of the string assign nothing.
                    status = 0;
                    t = null;
                    c = null;

                    break;
            }// end switch
        }

        int ntmp;

        if (GetTag() == null)
        {
            // Counts cells whose type is still 0.
            ntmp = 0;
            for (int i = tWidth - 1; i >= 0; i--)
            {
                for (int j = tHeight - 1; j >= 0; j--)
                {
                    if (CellTypes[i][j] == 0)
                    {
                        ntmp++;
                    }
                }
            }

            // If any cell has type 0, the default is parsed as an int from the ndp() lookup under
            // the same key.
            if (ntmp != 0)
            {
                SetTag(int.Parse(menu.ndp().__nd886fa87c462adf3b0405369(StringResolver.Decode(-75612591))));

                return;
            }
            else
            {
                // When every cell has a non-zero type, the value at (0,0) becomes the default, and
                // entries of the type found at (0,0) are reset.
                SetTag(GetCellValue(0, 0));

                switch (CellTypes[0][0])
                {
                    case 2:
                        // Resets entries of type 2 in CellTypes[0] and clears RowValues[0].
                        for (int i = tHeight - 1; i >= 0; i--)
                        {
                            if (CellTypes[0][i] == 2)
                            {
                                CellTypes[0][i] = 0;
                            }
                        }
                        RowValues[0] = null;

                        break;
                    case 1:
                        // Resets type 1 at index 0 of every CellTypes entry and clears
                        // ColumnValues[0].
                        for (int i = tWidth - 1; i >= 0; i--)
                        {
                            if (CellTypes[i][0] == 1)
                            {
                                CellTypes[i][0] = 0;
                            }
                        }
                        ColumnValues[0] = null;
                        break;
                    case 3:
                        // Resets only cell (0,0) and clears the CellValues entry under the decoded
                        // key.
                        CellTypes[0][0] = 0;
                        CellValues[(object)StringResolver.Decode(-75510016)] = null;
                        break;
                }
            }
        }
    }
}
