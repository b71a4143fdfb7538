/*
 * Paints this element's rectangle within its bounds on the canvas, after setting the figure
 * element first when there is one.
 */
using System;

internal sealed class StateApplier : BoundedElement
{
    protected override void ApplyTo(PageCanvas canvas)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75625055));
        }
        if (this.acdg() != null)
        {
            canvas.SetFigureElement(this.acdg());
        }
        canvas.PaintRectangle(this.ResolveTarget(), this.Owner(), this.Bounds());
    }
}
