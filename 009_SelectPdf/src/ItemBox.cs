/*
 * Groups viewport cells under one rectangle. Cells are appended in order to an untyped list.
 * ToArray copies them into a fresh typed array, so changes made to that array never reach the box.
 */
using System;
using System.Collections;
using System.Drawing;

internal sealed class ItemBox
{
    /// <summary>
    /// Only stored here. AddItem and SetBounds leave it unchanged, so callers mark and clear it
    /// themselves.
    /// </summary>
    private bool isDirty = false;
    private ArrayList items = new ArrayList();
    private RectangleF bounds = RectangleF.Empty;

    /// <summary>
    /// Initializes a new instance.
    /// </summary>
    public ItemBox(RectangleF a)
    {
        this.bounds = a;
    }

    /// <summary>
    /// Adds an element.
    /// </summary>
    /// <param name="a">The element to add.</param>
    public void AddItem(ViewportCell a)
    {
        this.items.Add(a);
    }

    /// <summary>
    /// Gets or sets the area.
    /// </summary>
    /// <value>The area.</value>
    public RectangleF GetBounds()
    {
        return this.bounds;
    }

    public void SetBounds(RectangleF a)
    {
        this.bounds = a;
    }

    /// <summary>
    /// Gets the elements.
    /// </summary>
    /// <value>The elements.</value>
    public ViewportCell[] ToArray()
    {
        // Sized from the current count, so an empty box yields a zero-length array rather than
        // null.
        ViewportCell[] rh4 = new ViewportCell[this.items.Count];
        this.items.CopyTo(rh4);
        return rh4;
    }

    /// <summary>
    /// Gets the number of elements in this collection.
    /// </summary>
    /// <value>The number of elements in this collection.</value>
    public int GetCount()
    {
        return this.items.Count;
    }
    public bool GetIsDirty()
    {
        return this.isDirty;
    }
    public void SetIsDirty(bool a)
    {
        this.isDirty = a;
    }
}
