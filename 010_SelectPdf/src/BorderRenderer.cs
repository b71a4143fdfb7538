/*
 * Draws a box through HalfScale and then adds a mark along the side named by the arrow
 * direction. The mark uses lineWidth for its own arrow width and height. An unrecognised direction
 * draws only the box. The six-argument overload always throws, and gdx() reports the constant
 * 1003.
 */
using System;

sealed class BorderRenderer : awe
{
    public override void gdx(Canvas canvas, float x, float y, float width, float height, DrawableBase.ArrowDirection direction, float arrowWidth, float arrowHeight)
    {
        // The box is drawn first with the full geometry, so the mark is painted over it.
        new HalfScale(iqk(), iqh).gdx(canvas, x, y, width, height, direction, arrowWidth, arrowHeight);
        float lineWidth = iqm();
        // The four values are the side's end points. With x 10, y 20, width 100, height 50 and
        // lineWidth 2, a RIGHT mark runs from 8, 18 to 98, 52.
        if (DrawableBase.ArrowDirection.BOTTOM.Equals(direction))
        {
            new HalfScale(Defaults2.zhg, lineWidth).gdx(canvas, x - lineWidth, y + lineWidth, width + lineWidth, height + lineWidth, DrawableBase.ArrowDirection.BOTTOM, lineWidth, lineWidth);
            return;
        }
        else if (DrawableBase.ArrowDirection.TOP.Equals(direction))
        {
            new HalfScale(Defaults2.zhd, lineWidth).gdx(canvas, x + lineWidth, y - lineWidth, width - lineWidth, height - lineWidth, DrawableBase.ArrowDirection.TOP, lineWidth, lineWidth);
            return;
        }
        else if (DrawableBase.ArrowDirection.LEFT.Equals(direction))
        {
            new HalfScale(Defaults2.zhd, lineWidth).gdx(canvas, x + lineWidth, y + lineWidth, width + lineWidth, height - lineWidth, DrawableBase.ArrowDirection.LEFT, lineWidth, lineWidth);
            return;
        }
        else if (DrawableBase.ArrowDirection.RIGHT.Equals(direction))
        {
            new HalfScale(Defaults2.zhg, lineWidth).gdx(canvas, x - lineWidth, y - lineWidth, width - lineWidth, height + lineWidth, DrawableBase.ArrowDirection.RIGHT, lineWidth, lineWidth);
        }
    }

    public override void gdx(Canvas canvas, float x, float y, float width, float height, DrawableBase.ArrowDirection direction)
    {
        throw new global::System.NotSupportedException();
    }

    public override int gdx()
    {
        return 1003;
    }
}
