/// <summary>
/// Draws a four-point outline, made of start, end, wing and tail, from a side chosen by gdx. It
/// then draws the same outline again, moved two thirds further along that side. The offsets come
/// from iqh / 3 and from thirds of the given width and height. DrawArrowHead strokes a two-point
/// segment twice in the same way, with a step of two thirds of iqh.
/// </summary>
internal sealed class ArrowDecoration : DrawableBase
{
    public override int GetSideCount()
    {
        return 3;
    }

    public override void DrawArrowWithShaft(Canvas canvas, float x1, float y1, float x2, float y2, ArrowDirection direction, float width, float height)
    {
        float third;
        float wingX = 0f;
        float wingY = 0f;
        float tailX = 0f;
        float tailY = 0f;
        // With iqh 6, third is 2, which moves the TOP outline 2 above the given points.
        third = iqh / 3f;
        float widthThird = width / 3f;
        float heightThird = height / 3f;
        // If gdx returns a value outside the four cases, the wing and tail stay at (0, 0).
        ArrowDirection side = gdx(x1, y1, x2, y2, direction);

        // The wing is placed beside the end point and the tail beside the start point, each pushed
        // outward by third and sideways by a third of height or width.
        switch (side)
        {
            case ArrowDirection.TOP:
                wingX = x2 + heightThird;
                wingY = y2 + third;
                tailX = x1 - widthThird;
                tailY = y1 + third;
                break;
            case ArrowDirection.RIGHT:
                wingX = x2 + third;
                wingY = y2 - heightThird;
                tailX = x1 + third;
                tailY = y1 + widthThird;
                break;
            case ArrowDirection.BOTTOM:
                wingX = x2 - heightThird;
                wingY = y2 - third;
                tailX = x1 + widthThird;
                tailY = y1 - third;
                break;
            case ArrowDirection.LEFT:
                wingX = x2 - third;
                wingY = y2 + heightThird;
                tailX = x1 - third;
                tailY = y1 - widthThird;
                break;
        }

        canvas.acvy().iik(GraphicsState.aanj());
        GraphicsState.aanj(canvas);
        // The points go through acvv and acvw in the order start, end, wing, tail, start, so the
        // outline closes on itself.
        canvas.acvv((double)x1, (double)y1).acvw((double)x2, (double)y2).acvw((double)wingX, (double)wingY).acvw((double)tailX, (double)tailY).acvw((double)x1, (double)y1).acwr();

        // Every point moves by twice the first step in the same direction. For TOP with third 2,
        // each y rises by 4, end and wing move right by 2 * heightThird, and start and tail move
        // left by 2 * widthThird.
        switch (side)
        {
            case ArrowDirection.TOP:
                x2 += 2f * heightThird;
                y2 += 2f * third;
                wingX += 2f * heightThird;
                wingY += 2f * third;
                tailX -= 2f * widthThird;
                tailY += 2f * third;
                x1 -= 2f * widthThird;
                y1 += 2f * third;
                break;
            case ArrowDirection.RIGHT:
                x2 += 2f * third;
                y2 -= 2f * heightThird;
                wingX += 2f * third;
                wingY -= 2f * heightThird;
                tailX += 2f * third;
                tailY += 2f * widthThird;
                x1 += 2f * third;
                y1 += 2f * widthThird;
                break;
            case ArrowDirection.BOTTOM:
                x2 -= 2f * heightThird;
                y2 -= 2f * third;
                wingX -= 2f * heightThird;
                wingY -= 2f * third;
                tailX += 2f * widthThird;
                tailY -= 2f * third;
                x1 += 2f * widthThird;
                y1 -= 2f * third;
                break;
            case ArrowDirection.LEFT:
                x2 -= 2f * third;
                y2 += 2f * heightThird;
                wingX -= 2f * third;
                wingY += 2f * heightThird;
                tailX -= 2f * third;
                tailY -= 2f * widthThird;
                x1 -= 2f * third;
                y1 -= 2f * widthThird;
                break;
        }

        // Unlike the first outline, this chain ends with acvz after acwr.
        canvas.acvv((double)x1, (double)y1).acvw((double)x2, (double)y2).acvw((double)wingX, (double)wingY).acvw((double)tailX, (double)tailY).acvw((double)x1, (double)y1).acwr().acvz();
    }

    public override void DrawArrowHead(Canvas canvas, float x1, float y1, float x2, float y2, ArrowDirection direction)
    {
        float third = iqh / 3f;
        ArrowDirection side = gdx(x1, y1, x2, y2, direction);

        switch (side)
        {
            case ArrowDirection.TOP:
                y1 -= third;
                y2 = y1;
                break;
            case ArrowDirection.RIGHT:
                x1 -= third;
                x2 -= third;
                y1 += third;
                y2 -= third;
                break;
        }

        // The same calls run before each of the two segments, so both are drawn the same way.
        canvas.acvy().acvz(third).acvv(GraphicsState.aanj());
        GraphicsState.aank(canvas);
        canvas.acvv((double)x1, (double)y1).acvw((double)x2, (double)y2).acwn().acvz();

        // Moves the segment by two thirds of iqh: with iqh 9, TOP raises both y values by 6.
        // BOTTOM and LEFT also shift x1 and x2 by different amounts.
        switch (side)
        {
            case ArrowDirection.TOP:
                y2 += 2f * third;
                y1 += 2f * third;
                break;
            case ArrowDirection.RIGHT:
                x2 += 2f * third;
                x1 += 2f * third;
                break;
            case ArrowDirection.BOTTOM:
                x2 -= 2f * third;
                y2 -= 2f * third;
                x1 += 2f * third;
                y1 -= 2f * third;
                break;
            case ArrowDirection.LEFT:
                y2 += 2f * third;
                x1 -= 2f * third;
                y1 -= 2f * third;
                break;
        }

        canvas.acvy().acvz(third).acvv(GraphicsState.aanj());
        GraphicsState.aank(canvas);
        canvas.acvv((double)x1, (double)y1).acvw((double)x2, (double)y2).acwn().acvz();
    }
}
