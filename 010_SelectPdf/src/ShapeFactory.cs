/*
 * Builds one drawable from the type entry of an attribute set. It returns null when the
 * attributes, the type entry or the color is missing, when size is not positive, or when the type
 * is not one of the five handled.
 */
using System;

sealed class ShapeFactory
{
    public static DrawableBase CreateShape(AttributeSet attributes, float size, ColorValue2 color,
        ColorValue2 secondColor)
    {
        // secondColor is not checked here and may be null.
        if (attributes == null || attributes.aagx(AttributeKey.afhr) == null || color == null || size <= 0.0f)
            return null;
        DrawableBase filter;
        AttributeKey type = attributes.aagx(AttributeKey.afhr);
        if (AttributeKey.afmq.Equals(type))
        {
            filter = new CircleShape(color, size);
        }
        else if (AttributeKey.afhr.Equals(type))
        {
            filter = new HalfScale(color, size);
        }
        else if (AttributeKey.aepk.Equals(type))
        {
            NodeList array = attributes.aags(AttributeKey.aepk);
            // The two factors default to 3. N copies M when only one value is given, so a list [5]
            // gives M = N = 5, and an empty list gives 3 and 3.
            float M = 3.0f;
            if (array != null && array.wlb() > 0 && array.wlf(0) != null)
                M = (array.wlf(0)).idc();
            float N = M;
            if (array != null && array.wlb() > 1 && array.wlf(1) != null)
                N = (array.wlf(1)).idc();
            filter = new ArcSegment(color, size, M, N, 0f);
        }
        else if (AttributeKey.aewn.Equals(type))
        {
            filter = new BorderRenderer(color, size);
        }
        else if (AttributeKey.aell.Equals(type))
        {
            // secondColor is used only by this branch.
            filter = new BorderDecorator(color, size, secondColor);
        }
        else
        {
            filter = null;
        }
        return filter;
    }
}
