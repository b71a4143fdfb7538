/*
 * Paints a two-tone border. First the full-width stroke is drawn in the border colour, then a
 * half-width inner strip on the given side. Top and left strips use the highlight colour, and
 * bottom and right use a darker accent, or the default shadow when no accent is set.
 */
using System;

internal sealed class BorderDecorator
    : BorderBase
{
    private readonly ColorValue2 accentColor;

    public BorderDecorator(ColorValue2 color, float width, ColorValue2 accent)
        : base(color, width)
    {
        accentColor = accent;
    }
    public override void DrawBorder(Canvas canvas, float x1, float y1, float x2, float y2, DrawableBase.ArrowDirection direction, float startInset, float endInset)
    {
        // The main stroke is drawn for every direction, including any that matches none of the
        // four checks below.
        new HalfScale(GetColor(), width).DrawBorder(canvas, x1, y1, x2, y2, direction, startInset, endInset);
        float inset = GetHalfWidth();
        // With a half width of 2, each strip is drawn 2 units wide, moved 2 units in from the edge
        // and shortened by 2 at each end, with both end insets set to 2.
        ColorValue2 shade = accentColor != null ? Darker(accentColor) : Defaults2.Shadow;
        if (DrawableBase.ArrowDirection.TOP.Equals(direction))
        {
            new HalfScale(Defaults2.Highlight, inset).DrawBorder(canvas, x1 + inset, y1 - inset, x2 - inset, y2 - inset, DrawableBase.ArrowDirection.TOP, inset, inset);
            return;
        }
        if (DrawableBase.ArrowDirection.BOTTOM.Equals(direction))
        {
            new HalfScale(shade, inset).DrawBorder(canvas, x1 - inset, y1 + inset, x2 + inset, y2 + inset, DrawableBase.ArrowDirection.BOTTOM, inset, inset);
            return;
        }
        if (DrawableBase.ArrowDirection.LEFT.Equals(direction))
        {
            new HalfScale(Defaults2.Highlight, inset).DrawBorder(canvas, x1 + inset, y1 + inset, x2 + inset, y2 - inset, DrawableBase.ArrowDirection.LEFT, inset, inset);
            return;
        }
        if (DrawableBase.ArrowDirection.RIGHT.Equals(direction))
        {
            new HalfScale(shade, inset).DrawBorder(canvas, x1 - inset, y1 - inset, x2 - inset, y2 + inset, DrawableBase.ArrowDirection.RIGHT, inset, inset);
        }
    }
    public override void DrawEdge(Canvas canvas, float x1, float y1, float x2, float y2, DrawableBase.ArrowDirection direction)
    {
        // Only DrawBorder is supported, so asking for a single edge throws NotSupportedException.
        throw new NotSupportedException();
    }
    public override int Priority()
    {
        return 1002;
    }
    /// <summary>
    /// Darkens the three known colour types through their own helpers. Any other type comes back
    /// unchanged, so the shade then equals the accent.
    /// </summary>
    private ColorValue2 Darker(ColorValue2 color)
    {
        if (color is RgbColor)
        {
            return RgbColor.Darken((RgbColor)color);
        }
        if (color is ColorSpec)
        {
            return ColorSpec.Darken((ColorSpec)color);
        }
        if (color is GradientPaint)
        {
            return GradientPaint.Darken((GradientPaint)color);
        }
        return color;
    }
}
