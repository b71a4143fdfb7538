/// <summary>
/// Draws a border segment as two shaded parts.
/// </summary>
internal abstract class ArrowRendererBase : DrawableBase
{
    #region Methods

    /// <summary>
    /// Called just before the first part is outlined, so a subclass can set the paint for that part
    /// and side.
    /// </summary>
    protected internal abstract void PrepareArrow(Canvas canvas, ArrowDirection side);

    /// <summary>
    /// Called just before the second part is outlined, after the endpoints have been moved.
    /// </summary>
    protected internal abstract void FinishArrow(Canvas canvas, ArrowDirection side);

    /// <summary>
    /// Splits the segment into two quadrilaterals that share an inner edge, set half of iqh in from
    /// x1,y1 to x2,y2 and stretched by half of startWidth and endWidth at its ends. For example,
    /// with TOP, iqh 4, segment (0,10)-(100,10) and both widths 2, the inner points are (-1,12) and
    /// (101,12). The second part then runs from (-2,14)-(102,14) back to that same inner edge.
    /// </summary>
    public override void gdx(Canvas canvas, float x1, float y1, float x2, float y2, ArrowDirection direction, float startWidth, float endWidth)
    {
        float halfThickness;
        float innerX2 = 0f;
        float innerY2 = 0f;
        float innerX1 = 0f;
        float innerY1 = 0f;
        halfThickness = iqh / 2f;
        float halfStart = startWidth / 2f;
        float halfEnd = endWidth / 2f;
        // gdx picks the side the segment lies on, and every offset below depends on it.
        ArrowDirection side = gdx(x1, y1, x2, y2, direction);
        switch (side)
        {
            case ArrowDirection.TOP:
                innerX2 = x2 + halfEnd;
                innerY2 = y2 + halfThickness;
                innerX1 = x1 - halfStart;
                innerY1 = y1 + halfThickness;
                break;
            case ArrowDirection.RIGHT:
                innerX2 = x2 + halfThickness;
                innerY2 = y2 - halfEnd;
                innerX1 = x1 + halfThickness;
                innerY1 = y1 + halfStart;
                break;
            case ArrowDirection.BOTTOM:
                innerX2 = x2 - halfEnd;
                innerY2 = y2 - halfThickness;
                innerX1 = x1 + halfStart;
                innerY1 = y1 - halfThickness;
                break;
            case ArrowDirection.LEFT:
                innerX2 = x2 - halfThickness;
                innerY2 = y2 + halfEnd;
                innerX1 = x1 - halfThickness;
                innerY1 = y1 - halfStart;
                break;
            default:
                break;
        }
        canvas.acvy();
        iqg.aanj(canvas);
        PrepareArrow(canvas, side);
        // Closed outline: start, end, inner end, inner start, and back to start.
        canvas.acvv(x1, y1).acvw(x2, y2).acvw(innerX2, innerY2).acvw(innerX1, innerY1).acvw(x1, y1).acwr();
        // The endpoints move by the full iqh and the full widths, so the second outline spans from
        // the far edge back to the shared inner edge.
        switch (side)
        {
            case ArrowDirection.TOP:
                x2 += endWidth;
                y2 += iqh;
                x1 -= startWidth;
                y1 += iqh;
                break;
            case ArrowDirection.RIGHT:
                x2 += iqh;
                y2 -= endWidth;
                x1 += iqh;
                y1 += startWidth;
                break;
            case ArrowDirection.BOTTOM:
                x2 -= endWidth;
                y2 -= iqh;
                x1 += startWidth;
                y1 -= iqh;
                break;
            case ArrowDirection.LEFT:
                x2 -= iqh;
                y2 += endWidth;
                x1 -= iqh;
                y1 -= startWidth;
                break;
        }
        FinishArrow(canvas, side);
        canvas.acvv(x1, y1).acvw(x2, y2).acvw(innerX2, innerY2).acvw(innerX1, innerY1).acvw(x1, y1).acwr();
        canvas.acvz();
    }

    public override void gdx(Canvas canvas, float x1, float y1, float x2, float y2, ArrowDirection direction)
    {
        canvas.acvy().acvv(iqg.aanj());
        iqg.aank(canvas);
        canvas.acvz(iqh).acvv(x1, y1).acvw(x2, y2).acwn().acvz();
    }

    /// <summary>
    /// Gets the current paint, darkened where the paint type supports it.
    /// </summary>
    protected internal virtual ColorValue2 GetCurrentPaint()
    {
        ColorValue2 paint = iqg.aanj();
        if (paint is RgbColor)
        {
            return RgbColor.Darken((RgbColor)paint);
        }
        if (paint is ColorSpec)
        {
            return ColorSpec.krv((ColorSpec)paint);
        }
        if (paint is GradientPaint)
        {
            return GradientPaint.oua((GradientPaint)paint);
        }
        return paint;
    }

    #endregion
}
