/*
 * Element drawn as an ellipse inside its bounds, with helpers for the half sizes and the centre;
 * for example, X 10 and width 40 give a half width of 20 and a centre x of 30.
 */
using System;
using System.Drawing;

internal sealed class CenteredElement : BoundedElement
{
    public float GetHalfWidth()
    {
        return Width() / 2f;
    }
    public float GetHalfHeight()
    {
        return Height() / 2f;
    }
    public PointF GetCenter()
    {
        return new PointF(X() + GetHalfWidth(), Y() + GetHalfHeight());
    }

    protected override void Apply(PageCanvas canvas)
    {
        if (canvas == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75622907));
        }

        // When no style is set, the canvas keeps whatever current element it already had.
        if (GetStyle() != null)
        {
            canvas.SetCurrentElement(GetStyle());
        }

        canvas.PaintEllipse(ResolveTarget(), Owner(), Bounds());
    }
}
