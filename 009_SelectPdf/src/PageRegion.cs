/*
 * Holds one page region: an index and bounds fixed by the only constructor, plus a selection flag
 * that is its only changeable state, read and set through the two IsSelected overloads.
 */
using System.Drawing;

internal sealed class PageRegion
{
    /// <summary>
    /// Starts false until IsSelected(true) is called.
    /// </summary>
    private bool selected;
    private RectangleF bounds = RectangleF.Empty;
    private int index = -1;

    public PageRegion(int index, RectangleF bounds)
    {
        this.index = index;
        this.bounds = bounds;
    }

    public bool IsSelected()
    {
        return this.selected;
    }

    public void IsSelected(bool selected)
    {
        this.selected = selected;
    }

    public RectangleF Bounds()
    {
        return this.bounds;
    }

    public int Index()
    {
        return this.index;
    }
}
