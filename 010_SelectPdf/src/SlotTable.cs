/// <summary>
/// Holds a mutable group of values: two item arrays and a single item, all stored by reference
/// without copying; a base value and a limit that both start at -1; and a pending counter that
/// starts at 4 and counts down.
/// </summary>
sealed class SlotTable : eo
{
    protected FieldElement2[] primaryItems;
    protected FieldElement2[] secondaryItems;
    protected FieldElement2 singleItem;
    /// <summary>
    /// Volatile, so each read sees the latest write from any thread.
    /// </summary>
    internal volatile int pendingCount = 4;
    protected int baseValue = -1;
    protected int limit = -1;
    public SlotTable() : base()
    {
    }
    /// <summary>
    /// Decrements without going below zero and returns the new count. Starting from 4, successive
    /// calls give 3, 2, 1, 0 and then 0 again. SetPendingCount may store a negative value, which
    /// IsExhausted also treats as exhausted.
    /// </summary>
    internal int TakeNext()
    {
        int count = pendingCount;
        if (count > 0)
        {
            count = count - 1;
            pendingCount = count;
        }

        return count;
    }
    internal int GetPendingCount()
    {
        return pendingCount;
    }
    internal void SetPendingCount(int count)
    {
        pendingCount = count;
    }

    public bool IsExhausted()
    {
        return pendingCount <= 0;
    }
    public int GetBaseValue()
    {
        return baseValue;
    }
    public void SetBaseValue(int value)
    {
        baseValue = value;
    }

    public FieldElement2[] GetPrimaryItems()
    {
        return primaryItems;
    }
    public void SetPrimaryItems(FieldElement2[] items)
    {
        primaryItems = items;
    }

    public FieldElement2[] GetSecondaryItems()
    {
        return secondaryItems;
    }
    public void SetSecondaryItems(FieldElement2[] items)
    {
        secondaryItems = items;
    }

    public FieldElement2 GetSingleItem()
    {
        return singleItem;
    }
    public void SetSingleItem(FieldElement2 item)
    {
        singleItem = item;
    }

    public int GetLimit()
    {
        return limit;
    }
    public void SetLimit(int value)
    {
        limit = value;
    }
}
