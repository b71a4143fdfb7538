/*
 * Holds a page size, separate width and height values, and a landscape flag, plus a layout-changed
 * event with lock-free subscription. The setters only store values and none of them raises the
 * event. Notification happens only when RaiseLayoutChanged is called from elsewhere in the
 * assembly.
 */
using System;
using System.Drawing;
using System.Threading;

public sealed class PageLayout2
{
    private SizeF size;
    private float width;
    private float height;
    private bool isLandscape;
    private LayoutChangedHandler layoutChanged;

    /// <summary>
    /// Retries the compare-exchange until the combined delegate replaces exactly the list that was
    /// read, so concurrent adds are not lost.
    /// </summary>
    public void AddLayoutChanged(LayoutChangedHandler value)
    {
        LayoutChangedHandler current = this.layoutChanged;
        LayoutChangedHandler previous;
        do
        {
            previous = current;
            LayoutChangedHandler combined = (LayoutChangedHandler)Delegate.Combine(previous, value);
            current = Interlocked.CompareExchange(ref this.layoutChanged, combined, previous);
        }
        while (current != previous);
    }

    public void RemoveLayoutChanged(LayoutChangedHandler value)
    {
        LayoutChangedHandler current = this.layoutChanged;
        LayoutChangedHandler previous;
        do
        {
            previous = current;
            LayoutChangedHandler remaining = (LayoutChangedHandler)Delegate.Remove(previous, value);
            current = Interlocked.CompareExchange(ref this.layoutChanged, remaining, previous);
        }
        while (current != previous);
    }

    internal void RaiseLayoutChanged(MessageEventArgs args)
    {
        // With no subscribers this does nothing.
        LayoutChangedHandler handler = Volatile.Read(ref this.layoutChanged);
        if (handler != null)
        {
            handler(this, args);
        }
    }

    public SizeF Size
    {
        get
        {
            return this.size;
        }
        set
        {
            this.size = value;
        }
    }

    /// <summary>
    /// Width and Height are stored apart from Size and are not kept in sync with it, and setting
    /// IsLandscape swaps neither.
    /// </summary>
    public float Width
    {
        get
        {
            return this.width;
        }
        set
        {
            this.width = value;
        }
    }

    public float Height
    {
        get
        {
            return this.height;
        }
        set
        {
            this.height = value;
        }
    }

    public bool IsLandscape
    {
        get
        {
            return this.isLandscape;
        }
        set
        {
            this.isLandscape = value;
        }
    }

    public delegate void LayoutChangedHandler(object sender, MessageEventArgs args);
}
