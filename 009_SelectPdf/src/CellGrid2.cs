/// <summary>
/// Reads each grid cell as a pair of BoundingBox2 arrays, with index 0 as the top row and index 1
/// as the bottom row. Other members build on that pair: row accessors, the index of a cell's first
/// top item, a text dump of every cell, and a test for whether both rows are all empty.
/// </summary>
internal sealed class CellGrid2 : CellGrid
{
    public int GetFirstIndex(int row, int column)
    {
        // Requires the cell's top row to hold at least one item.
        return ((BoundingBox2[][])ReadCell(row, column))[0][0].GetIndex();
    }

    public BoundingBox2[] GetTopRow(int row, int column)
    {
        return ((BoundingBox2[][])ReadCell(row, column))[0];
    }

    public BoundingBox2[] GetBottomRow(int row, int column)
    {
        return ((BoundingBox2[][])ReadCell(row, column))[1];
    }

    public override string ToString()
    {
        string result = string.Empty;

        // The dump opens with the row and column counts, then lists each cell's top items and
        // bottom items in row-major order.
        result = result + StringResolver.Decode(-75510725) + RowCount.ToString() + StringResolver.Decode(-75510731) + ColumnCount.ToString() + StringResolver.Decode(-75510329);

        for (int i = 0; i < RowCount; i++)
        {
            for (int j = 0; j < ColumnCount; j++)
            {
                BoundingBox2[][] cells = (BoundingBox2[][])ReadCell(i, j);

                result = result + StringResolver.Decode(-75510308) + i.ToString() + StringResolver.Decode(-75510294) + j.ToString() + StringResolver.Decode(-75510304);

                result += StringResolver.Decode(-75510279);
                {
                    for (int k = 0; k < cells[0].Length; k++)
                        result = result + StringResolver.Decode(-75665965) + cells[0][k];
                }

                result += StringResolver.Decode(-75510281);
                {
                    for (int k = 0; k < cells[1].Length; k++)
                        result = result + StringResolver.Decode(-75665965) + cells[1][k];
                }

                result += StringResolver.Decode(-75673153);
            }
        }
        return result;
    }


    public bool IsEmptyCell(int row, int column)
    {
        BoundingBox2[] cells = GetTopRow(row, column);
        BoundingBox2[] cells2 = GetBottomRow(row, column);

        // Walks the top row's indices and uses the same index in the bottom row, so the bottom row
        // must be at least as long. A cell is empty only when every position in both rows is
        // empty.
        for (int i = cells.Length - 1; i >= 0; i--)
            if (!cells[i].IsEmpty() || !cells2[i].IsEmpty())
                return false;
        return true;
    }
}
