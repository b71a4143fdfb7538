/*
 * Represents a table row box whose width comes from its child cells and whose height is the sum of
 * the container table's column-layout thresholds. The child collection and the metrics are created
 * lazily on first request. The width is recalculated on every read until SetCachedWidth fixes it.
 * The height is calculated once and then kept. The row's position is found through the container's
 * body rows, so the container must be set before the index or the size is read.
 */
using System;

/// <summary>
/// A row box laid out within a document table.
/// </summary>
internal sealed class LayoutBox
{
    /// <summary>
    /// the child items.
    /// </summary>
    private ItemCollection12 items;

    /// <summary>
    /// the container table.
    /// </summary>
    private DocumentTable container;

    /// <summary>
    /// the metrics.
    /// </summary>
    private Metrics metrics;

    /// <summary>
    /// the hidden flag.
    /// </summary>
    private bool hidden;

    /// <summary>
    /// the locked flag.
    /// </summary>
    private bool locked;

    /// <summary>
    /// the weight.
    /// </summary>
    private float weight;

    /// <summary>
    /// the order.
    /// </summary>
    private int order;

    /// <summary>
    /// the policy.
    /// </summary>
    private PlacedItem policy;

    /// <summary>
    /// the selected flag.
    /// </summary>
    internal bool IsSelected;

    /// <summary>
    /// the offset.
    /// </summary>
    internal float Offset;

    /// <summary>
    /// the pinned flag.
    /// </summary>
    internal bool IsPinned;

    /// <summary>
    /// the fixed flag.
    /// </summary>
    internal bool IsFixed;

    /// <summary>
    /// the priority.
    /// </summary>
    internal int Priority;

    /// <summary>
    /// whether the width was set explicitly.
    /// </summary>
    internal bool HasCachedWidth;

    /// <summary>
    /// the owner.
    /// </summary>
    private ValueHolder3 owner;

    /// <summary>
    /// the index.
    /// </summary>
    internal int Index;

    /// <summary>
    /// the dirty flag.
    /// </summary>
    internal bool IsDirty;

    /// <summary>
    /// the flagged flag.
    /// </summary>
    internal bool IsFlagged;

    /// <summary>
    /// the gap.
    /// </summary>
    internal float Gap;

    /// <summary>
    /// the enabled flag.
    /// </summary>
    internal bool IsEnabled;

    /// <summary>
    /// the cached width.
    /// </summary>
    private float cachedWidth = -3.4028235E+38F;

    /// <summary>
    /// the cached height.
    /// </summary>
    private float cachedHeight = -3.4028235E+38F;

    /// <summary>
    /// the auto sized flag.
    /// </summary>
    private bool autoSized = true;

    /// <summary>
    /// Initializes a new instance of the<see cref="LayoutBox"/> class.
    /// </summary>
    /// <param name="components">The container table.</param>
    public LayoutBox(DocumentTable components)
    {
        // The container is stored as given, including null; GetIndex, CalculateWidth and
        // CalculateHeight all go through it, so it must be set here or through SetContainer before
        // they run.
        this.container = components;
    }

    /// <summary>
    /// Gets the child items.
    /// </summary>
    /// <returns>A collection of items</returns>
    public ItemCollection12 GetChildren()
    {
        // The collection is created on the first request with this row as its owner, and every
        // later call returns that same instance.
        if (this.items == null)
        {
            this.items = new ItemCollection12(this);
        }

        return this.items;
    }

    /// <summary>
    /// Gets the container.
    /// </summary>
    /// <returns>The container table</returns>
    internal DocumentTable GetContainer()
    {
        return this.container;
    }

    /// <summary>
    /// Sets the container.
    /// </summary>
    /// <param name="a">The container table.</param>
    internal void SetContainer(DocumentTable a)
    {
        this.container = a;
    }

    /// <summary>
    /// Gets the enabled flag.
    /// </summary>
    internal bool GetEnabled()
    {
        return this.IsEnabled;
    }

    /// <summary>
    /// Sets the enabled flag.
    /// </summary>
    /// <param name="a">The enabled flag.</param>
    internal void SetEnabled(bool a)
    {
        this.IsEnabled = a;
    }

    /// <summary>
    /// Gets the metrics.
    /// </summary>
    /// <returns>The metrics.</returns>
    public Metrics GetMetrics()
    {
        // Created lazily like the child collection; SetMetrics may replace it, and passing null
        // there makes the next call here create a fresh one.
        if (this.metrics == null)
        {
            this.metrics = new Metrics();
        }

        return this.metrics;
    }

    /// <summary>
    /// Sets the metrics.
    /// </summary>
    /// <param name="a">The metrics.</param>
    public void SetMetrics(Metrics a)
    {
        this.metrics = a;
    }

    /// <summary>
    /// Gets the width, calculating it unless it was set explicitly.
    /// </summary>
    public float GetCachedWidth()
    {
        // Without an explicit width, CalculateWidth runs on every call and overwrites the field,
        // so the width follows changes in the cells; only SetCachedWidth stops this.
        if (!this.HasCachedWidth)
        {
            this.cachedWidth = this.CalculateWidth();
        }

        return this.cachedWidth;
    }

    /// <summary>
    /// Sets the width explicitly.
    /// </summary>
    public void SetCachedWidth(float a)
    {
        this.cachedWidth = a;
        // Nothing in this class clears this flag again, so the explicit width stays in force for
        // the life of the row.
        this.HasCachedWidth = true;
    }

    /// <summary>
    /// Gets the height, calculating it on first use.
    /// </summary>
    internal float GetCachedHeight()
    {
        // float.MinValue, the field's initial value, marks a height not yet calculated; after the
        // first call the sum is kept and nothing in this class resets it, so later column changes
        // do not show up.
        if (this.cachedHeight == float.MinValue)
        {
            this.cachedHeight = this.CalculateHeight();
        }

        return this.cachedHeight;
    }

    /// <summary>
    /// Gets the hidden flag.
    /// </summary>
    internal bool GetHidden()
    {
        return this.hidden;
    }

    /// <summary>
    /// Sets the hidden flag.
    /// </summary>
    internal void SetHidden(bool a)
    {
        this.hidden = a;
    }

    /// <summary>
    /// Gets the locked flag.
    /// </summary>
    internal bool GetLocked()
    {
        return this.locked;
    }

    /// <summary>
    /// Sets the locked flag.
    /// </summary>
    internal void SetLocked(bool a)
    {
        this.locked = a;
    }

    /// <summary>
    /// Gets the weight.
    /// </summary>
    internal float GetWeight()
    {
        return this.weight;
    }

    /// <summary>
    /// Sets the weight.
    /// </summary>
    internal void SetWeight(float a)
    {
        this.weight = a;
    }

    /// <summary>
    /// Gets the order.
    /// </summary>
    internal int GetOrder()
    {
        return this.order;
    }

    /// <summary>
    /// Sets the order.
    /// </summary>
    internal void SetOrder(int a)
    {
        this.order = a;
    }

    /// <summary>
    /// Gets the policy.
    /// </summary>
    internal PlacedItem GetPolicy()
    {
        return this.policy;
    }

    /// <summary>
    /// Sets the policy.
    /// </summary>
    internal void SetPolicy(PlacedItem a)
    {
        this.policy = a;
    }

    /// <summary>
    /// Gets the position among the container's body rows.
    /// </summary>
    internal int GetIndex()
    {
        // The position is looked up in the container's body rows on each call rather than read
        // from the Index field, so it follows any reordering of those rows.
        return this.GetContainer()
        .GetBodyRows()
        .IndexOf(this);
    }

    /// <summary>
    /// Gets the auto sized flag.
    /// </summary>
    internal bool GetAutoSized()
    {
        return this.autoSized;
    }

    /// <summary>
    /// Sets the auto sized flag.
    /// </summary>
    internal void SetAutoSized(bool a)
    {
        this.autoSized = a;
    }

    /// <summary>
    /// Gets the owner.
    /// </summary>
    public ValueHolder3 GetOwner()
    {
        return this.owner;
    }

    /// <summary>
    /// Sets the owner.
    /// </summary>
    public void SetOwner(ValueHolder3 a)
    {
        this.owner = a;
    }

    /// <summary>
    /// Calculates the width from the child cells.
    /// </summary>
    private float CalculateWidth()
    {
        var num = 0f;
        var isStatic = false;
        var maxGap = 0f;
        var spannedWidth = 0f;
        // The first child seeds the width: a first cell whose aflq() exceeds 1 contributes nothing
        // here and is handled with the other such cells in the loop.
        if (this.GetChildren()[0]
        .aflq() > 1)
        {
            num = 0f;
        }
        else
        {
            num = this.GetChildren()[0]
            .aflp();
        }

        // rbd(this) not returning -1 means the row was found among the container's header rows;
        // such rows are widened at the end to their widest cell with aflq() above 1.
        if (this.GetContainer()
        .GetHeaderRows()
        .rbd(this) != -1)
        {
            isStatic = true;
        }

        foreach (Cell current in this.GetChildren())
        {
            // The largest aflj is taken before the afmc() check, so skipped cells still count
            // toward the gap added at the end.
            if (current.aflj > maxGap)
            {
                maxGap = current.aflj;
            }

            if (current.afmc())
            {
                continue;
            }

            if (!current.afmc())
            {
                // Any cell that reaches this point clears the auto-sized flag, and this method
                // never sets it back to true.
                this.SetAutoSized(false);
            }

            if (current.aflq() > 1)
            {
                if (spannedWidth < current.aflp())
                {
                    spannedWidth = current.aflp();
                }
            }
            else
            {
                num = Math.Max(num, current.aflp());
            }
        }

        // Worked example: cells A (aflq 1, aflp 40, aflj 2) and B (aflq 2, aflp 100, aflj 5) give
        // num 40, maxGap 5 and spannedWidth 100, so the result is 45; if the row is among the
        // header rows, 45 is below 100 and the width becomes 100. When no counted cell has aflq 1,
        // num stays 0 and spannedWidth is used without the gap.
        if (num == 0f)
        {
            num = spannedWidth;
        }
        else if (maxGap > 0f)
        {
            num += maxGap;
        }

        if (isStatic && spannedWidth != 0f && num != 0f && num < spannedWidth)
        {
            num = spannedWidth;
        }

        return num;
    }

    /// <summary>
    /// Calculates the height from the column layout.
    /// </summary>
    private float CalculateHeight()
    {
        var result = 0f;
        foreach (MouseInputState current in this.GetContainer()
        .GetColumnLayout())
        {
            // The height is the sum of every column entry's threshold; an empty column layout
            // yields 0, which is then kept as the calculated height.
            result += current.GetThreshold();
        }

        return result;
    }

    /// <summary>
    /// Applies the input state to every child.
    /// </summary>
    /// <param name="a">The input state.</param>
    public void ApplyToChildren(InputState a)
    {
        foreach (Cell current in this.GetChildren())
        {
            // Every child cell receives the same input state object, in collection order.
            current.aflo(a);
        }
    }

    /// <summary>
    /// Clones this instance.
    /// </summary>
    internal LayoutBox Clone()
    {
        // MemberwiseClone makes a shallow copy: the clone shares the child collection built for
        // the original row, as well as the container, metrics, policy and owner, and it keeps the
        // cached width and height as they stand.
        return (LayoutBox)this.MemberwiseClone();
    }
}
