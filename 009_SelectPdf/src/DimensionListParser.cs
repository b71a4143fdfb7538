/*
 * Parses a text property into width and height pattern sizes and stores them on a row and column
 * grid as a default, per row, per column or per cell. The constructor reads tokens in order: a
 * token starting with 'c' or 't' chooses columns or rows, and a number pair then sets values on
 * whatever that choice covers. Each pair is checked for range, for being a power of two, and for a
 * product within a capacity. Every store goes through the overridden setters, which keep the
 * largest width and height seen, and GetWidth and GetHeight read values back with the same kind
 * codes.
 */
using System;

internal sealed class DimensionListParser : CellGrid
{
    /// <summary>
    /// Largest width and height stored so far; both start at zero and only grow.
    /// </summary>
    private int maxWidth;
    private int maxHeight;

    internal DimensionListParser(int cmdCode, int sizeInBytes, byte compileTimeStackSize, ByteWriter disasmContext) : base(cmdCode, sizeInBytes, compileTimeStackSize)
    {
        // Selection state: 0 means nothing chosen, 1 means columns, 2 means rows, 3 means both; it
        // is not reset after a pair, so later pairs reuse the same selection.
        var num = 0;
        bool[] rows = null;
        bool[] columns = null;
        // The first pair always becomes the default tag as well, so the grid has a fallback even
        // when a selector was given first.
        var isFirst = true;
        string text;
        var tokens = new ByteHelpers.CharCursor(disasmContext.GetProperty(@"*xξ:k3ZϵXW<]4Ÿ7϶5g8ξ:고W_>\5[3ZѸ[W36[<V3осJӵ]<\ϼZYo"));
        while (tokens.HasMoreTokens())
        {
            text = tokens.NextToken();
            var c = text[0];
            if (c == 'c')
            {
                // A column token after a row token gives state 3, so "t..." followed by "c..."
                // makes the next pair apply only where the row and column masks are both set; any
                // other earlier state gives 1.
                columns = CellGrid.ParseIndexMask(text, ColumnCount);
                if (num == 2)
                {
                    num = 3;
                    continue;
                }

                num = 1;
                continue;
            }
            else
            {
                if (c == 't')
                {
                    // Mirrors the column case: a row token after a column token gives 3, otherwise
                    // 2.
                    rows = CellGrid.ParseIndexMask(text, RowCount);
                    if (num == 1)
                    {
                        num = 3;
                        continue;
                    }

                    num = 2;
                    continue;
                }

                // Any token that is not a selector must be a number; a leading letter or sign is
                // rejected here before parsing.
                if (!char.IsDigit(text[0]))
                {
                    throw new ArgumentException("pattern number must start with leading digit " + text);
                }

                // Index 0 holds the width and index 1 the height; this pair is what the setters
                // store and GetWidth and GetHeight read.
                var array2 = new int[2];
                try
                {
                    array2[0] = int.Parse(text);
                    if (array2[0] > PatternLimits.MaxValue)
                    {
                        throw new ArgumentException("pattern must be an 16 bit integer (<= " + PatternLimits.MaxValue);
                    }

                    if (array2[0] < PatternLimits.MinValue)
                    {
                        throw new ArgumentException("pattern must be an 16 bit integer (>= " + PatternLimits.MinValue);
                    }

                    // Passes only when shifting 1 left by the Log2 result gives the value back: 8
                    // passes, while 12 always fails because no power of two equals 12.
                    if (array2[0] != 1 << IntegerMath.Log2(array2[0]))
                    {
                        throw new ArgumentException("pattern must be a power of 2");
                    }
                }
                catch (FormatException)
                {
                    // Only FormatException is turned into this message; the range and power-of-two
                    // errors above propagate with their own text.
                    throw new ArgumentException("pattern format errror in ");
                }

                try
                {
                    // Each width must be followed by a height token; running out of tokens
                    // surfaces as ArgumentOutOfRangeException and is reported as a missing size.
                    text = tokens.NextToken();
                }
                catch (ArgumentOutOfRangeException)
                {
                    throw new ArgumentException(@"size required when specifying pattern");
                }

                try
                {
                    array2[1] = int.Parse(text);
                    if (array2[1] > PatternLimits.MaxValue)
                    {
                        throw new ArgumentException("pattern size must be an 16 bit integer (<= " + PatternLimits.MaxValue);
                    }

                    if (array2[1] < PatternLimits.MinValue)
                    {
                        throw new ArgumentException("pattern size must be an 16 bit integer (>= " + PatternLimits.MinValue);
                    }

                    if (array2[1] != 1 << IntegerMath.Log2(array2[1]))
                    {
                        throw new ArgumentException("pattern size must be a power of 2");
                    }

                    // The product limits the whole pattern, so a width and a height that each pass
                    // the range checks can still be refused together.
                    if (array2[0] * array2[1] > PatternLimits.DownloadCapacity)
                    {
                        throw new ArgumentException("combined pattern size exceeds download capacity of " + PatternLimits.DownloadCapacity);
                    }
                }
                catch (FormatException)
                {
                    throw new ArgumentException("pattern size format error in ");
                }

                if (array2[0] > this.maxWidth)
                {
                    this.maxWidth = array2[0];
                }

                if (array2[1] > this.maxHeight)
                {
                    this.maxHeight = array2[1];
                }

                if (isFirst)
                {
                    this.SetTag(array2);
                    isFirst = false;
                }

                // State 0 sets the default, 2 every row whose mask bit is set, 1 every flagged
                // column, and 3 each cell whose row and column are both flagged.
                switch (num)
                {
                    case 0:
                        {
                            this.SetTag(array2);
                            break;
                        }

                    case 2:
                        {
                            for (var i = rows.Length - 1; i >= 0; i--)
                            {
                                if (rows[i])
                                {
                                    this.SetRowValue(i, array2);
                                }
                            }
                            break;
                        }

                    case 1:
                        {
                            for (var j = columns.Length - 1; j >= 0; j--)
                            {
                                if (columns[j])
                                {
                                    this.SetColumnValue(j, array2);
                                }
                            }
                            break;
                        }

                    default:
                        {
                            for (var i = rows.Length - 1; i >= 0; i--)
                            {
                                for (var j = columns.Length - 1; j >= 0; j--)
                                {
                                    if (rows[i] && columns[j])
                                    {
                                        this.SetCellValue(i, j, array2);
                                    }
                                }
                            }
                            break;
                        }
                }
            }
        }
    }

    public int MaxWidth()
    {
        return this.maxWidth;
    }

    public int MaxHeight()
    {
        return this.maxHeight;
    }

    /// <summary>
    /// The kind code matches the selection state: 0 default, 1 column, 2 row, 3 cell; the row or
    /// column argument is ignored when that kind does not need it. Any other kind leaves the array
    /// null, so indexing it throws.
    /// </summary>
    public int GetWidth(byte kind, int row, int column)
    {
        int[] array = null;
        switch (kind)
        {
            case 0:
                {
                    array = (int[])base.GetTag();
                    break;
                }

            case 1:
                {
                    array = (int[])base.GetColumnValue(column);
                    break;
                }

            case 2:
                {
                    array = (int[])base.GetRowValue(row);
                    break;
                }

            case 3:
                {
                    array = (int[])base.GetCellValue(row, column);
                    break;
                }
        }

        return array[0];
    }

    /// <summary>
    /// Same lookup as GetWidth but returns the height at index 1.
    /// </summary>
    public int GetHeight(byte kind, int row, int column)
    {
        int[] array = null;
        switch (kind)
        {
            case 0:
                {
                    array = (int[])base.GetTag();
                    break;
                }

            case 1:
                {
                    array = (int[])base.GetColumnValue(column);
                    break;
                }

            case 2:
                {
                    array = (int[])base.GetRowValue(row);
                    break;
                }

            case 3:
                {
                    array = (int[])base.GetCellValue(row, column);
                    break;
                }
        }

        return array[1];
    }

    /// <summary>
    /// Each setter stores through the base grid and then raises the maxima, so MaxWidth and
    /// MaxHeight also cover values set after construction.
    /// </summary>
    public override void SetTag(object value)
    {
        base.SetTag(value);
        this.UpdateMaxima((int[])value);
    }

    public override void SetRowValue(int row, object value)
    {
        base.SetRowValue(row, value);
        this.UpdateMaxima((int[])value);
    }

    public override void SetColumnValue(int column, object value)
    {
        base.SetColumnValue(column, value);
        this.UpdateMaxima((int[])value);
    }

    public override void SetCellValue(int row, int column, object value)
    {
        base.SetCellValue(row, column, value);
        this.UpdateMaxima((int[])value);
    }

    /// <summary>
    /// Expects a two-element array of width then height; each maximum is raised independently.
    /// </summary>
    private void UpdateMaxima(int[] size)
    {
        if (size[0] > this.maxWidth)
        {
            this.maxWidth = size[0];
        }

        if (size[1] > this.maxHeight)
        {
            this.maxHeight = size[1];
        }
    }
}
