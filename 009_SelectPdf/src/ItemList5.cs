/// <summary>
/// Holds ColumnSpec items and turns their GetLineHeight values into widths for a run of columns,
/// either scaling every value by one factor or keeping the columns flagged requiresRebuild and
/// splitting the remaining width evenly among the rest.
/// </summary>
internal sealed class ItemList5 : ObjectCollection2
{
    internal float[] Distribute(float width)
    {
        return DistributeRange(width, 0, GetCount() - 1, false);
    }

    public void AddItem(ColumnSpec column)
    {
        GetItems().Add(column);
    }

    [System.Runtime.CompilerServices.IndexerName("Column")]
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public ColumnSpec this[int index] => GetItems()[index] as ColumnSpec;

    internal float[] DistributeRange(float width, int first, int last, bool proportional)
    {
        int num = last - first + 1;
        // Only the length of the range is compared with the count; a range longer than the list
        // throws.
        if (num > GetCount())
        {
            throw new System.ArgumentException(StringResolver.Decode(-75948541));
        }

        float[] array = new float[num];
        float num2 = 0f;
        int num3 = num;
        for (int i = first; i <= last; i++)
        {
            float num4 = this[i].GetLineHeight();
            array[i - first] = num4;
            num2 += num4;
        }

        // A width of zero or less skips both modes, so the raw GetLineHeight values are returned
        // unchanged.
        if (width > 0f)
        {
            float num5 = width / num2;
            if (!proportional)
            {
                int j;
                for (j = 0; j < num; j++)
                {
                    // Example: heights 20, 30, 50, width 200, only the first flagged; it keeps 20,
                    // width drops to 180, two columns remain and each gets 90, giving 20, 90, 90.
                    if (this[first + j].requiresRebuild)
                    {
                        array[j] = this[first + j].GetLineHeight();
                        width -= this[first + j].GetLineHeight();
                        num3--;
                    }
                    else
                    {
                        array[j] = -1f;
                    }
                }

                for (j = 0; j < num; j++)
                {
                    float num6 = width / (float)num3;
                    // Every value not above zero is filled, so a flagged column whose own height
                    // is zero or less also receives the even share.
                    if (array[j] <= 0f)
                    {
                        array[j] = num6;
                    }
                }
            }
            else
            {
                for (int k = 0; k < num; k++)
                {
                    // With heights 20, 30, 50 and width 200 the factor is 200 / 100 = 2, giving
                    // 40, 60, 100, which adds up to the width.
                    array[k] *= num5;
                }
            }
        }

        return array;
    }
}
