/*
 * A render node that keeps a right-to-left flag, a generation number reported as its child count,
 * and two keyed tables whose combined size is its entry count. It reports itself as not enabled
 * and ranks every pair of items as equal. Its setter overrides pass straight to the base class.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration.Provider;

internal sealed class IndirectObjectTable : RenderNodeBase
{
    private bool rightToLeft;
    private int generation;
    private readonly IDictionary<int, TableEntry> primaryEntries = new Dictionary<int, TableEntry>();
    private readonly IDictionary<int, TableEntry> secondaryEntries = new Dictionary<int, TableEntry>();

    internal IndirectObjectTable(bool isRTLDocument)
    {
        rightToLeft = isRTLDocument;
        Storage = new ConnectionStatistics();
        GetAttributes().SetValues(0, 0, 0, 0);
    }

    /**
     * {@inheritDoc}
     */
    public override int CountChildren()
    {
        // Returns the number last given to SetGeneration, or 0 before any call.
        return generation;
    }

    /**
     * {@inheritDoc}
     */
    public override bool IsEnabled()
    {
        return false;
    }

    public bool IsLocked()
    {
        // Returns the right-to-left flag passed to the constructor.
        return rightToLeft;
    }

    /**
     * {@inheritDoc}
     */
    public override int CompareNodes(Bit item, Bit ipt)
    {
        // Always 0, so no item orders before another.
        return 0;
    }

    public int GetEntryCount()
    {
        return primaryEntries.Count + secondaryEntries.Count;
    }

    /**
     * {@inheritDoc}
     */
    protected internal override void SetText(string destinationPageUniqueId)
    {
        base.SetText(destinationPageUniqueId);
    }

    /**
     * {@inheritDoc}
     */
    protected internal override void SetName(String name)
    {
        base.SetName(name);
    }

    /**
     * {@inheritDoc}
     */
    protected internal override void SetCode(int paragraphsCount)
    {
        base.SetCode(paragraphsCount);
    }

    /**
     * {@inheritDoc}
     */
    protected internal override void SetHeader(string title)
    {
        base.SetHeader(title);
    }

    /**
     * {@inheritDoc}
     */
    protected internal override void SetOpacity(int destinationPageIndex)
    {
        base.SetOpacity(destinationPageIndex);
    }

    internal void SetGeneration(int destinationPagePosition)
    {
        generation = destinationPagePosition;
    }

    private void UpdateLevel()
    {
        // Level becomes the integer mean height of PrimaryItems, skipping items of height zero:
        // heights 10, 0 and 21 give (10 + 21) / 2 = 15.
        int locationHeightsSum = 0;
        int locationHeightsCount = PrimaryItems.Count;
        foreach (Bit location in PrimaryItems.Values)
        {
            if (location.GetHeight() == 0)
            {
                locationHeightsCount--;
            }
            else
            {
                locationHeightsSum += (location.GetHeight());
            }
        }
        // With no items, or only zero heights, the count is 0 and Level is set to 0 instead of
        // dividing by zero.
        Level = locationHeightsCount == 0 ? 0 : locationHeightsSum
                / locationHeightsCount;
    }
}
