/*
 * Pairs an integer index, fixed at construction and read through GetIndex, with bounds and a page
 * passed to BoundedElement2.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Diagnostics;

internal sealed class IndexedControl : BoundedElement2
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int index;

    internal IndexedControl(RectangleF bounds, PdfPage4 page, int index)
        : base(bounds, page)
    {
        this.index = index;
    }

    public int GetIndex()
    {
        return index;
    }
}
