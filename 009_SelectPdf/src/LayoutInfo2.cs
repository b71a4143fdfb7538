/*
 * Mutable holder for a bounds rectangle, a clip and a scale, with unchecked get/set pairs; Scale
 * is also a public field, so its accessors and direct writes share one value.
 */
using System.Drawing;

internal sealed class LayoutInfo2
{
    private RectangleF _bounds;
    private BoundsHolder _clip;
    public float Scale;

    public RectangleF GetBounds()
    {
        return _bounds;
    }

    public void SetBounds(RectangleF value)
    {
        _bounds = value;
    }

    public BoundsHolder GetClip()
    {
        return _clip;
    }

    public void SetClip(BoundsHolder value)
    {
        _clip = value;
    }

    public float GetScale()
    {
        return Scale;
    }

    public void SetScale(float value)
    {
        Scale = value;
    }
}
