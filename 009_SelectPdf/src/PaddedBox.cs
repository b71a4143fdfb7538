/*
 * Adds a mutable horizontal and vertical offset to BoundedElement. Each constructor forwards its
 * geometry, pen and brush to the matching base constructor and then stores the two offsets.
 */
using System.Drawing;

internal abstract class PaddedBox : BoundedElement
{
    /// <summary>
    /// Stored as given with no range check, so negative or zero offsets are kept; after
    /// construction only the setters below change them.
    /// </summary>
    float offsetX;
    float offsetY;

    protected PaddedBox(float x, float y, float width, float height, float offsetX, float offsetY) : base(x, y, width, height)
    {
        this.offsetX = offsetX;
        this.offsetY = offsetY;
    }

    protected PaddedBox(System.Drawing.RectangleF rect, float offsetX, float offsetY) : base(rect)
    {
        this.offsetX = offsetX;
        this.offsetY = offsetY;
    }

    /// <summary>
    /// Takes width and height before x and y, and forwards them to the base in that same order.
    /// </summary>
    protected PaddedBox(Pen2 pen, CloneableNode brush, float width, float height, float x, float y, float offsetX, float offsetY) : base(pen, brush, width, height, x, y)
    {
        this.offsetX = offsetX;
        this.offsetY = offsetY;
    }

    protected PaddedBox(Pen2 pen, CloneableNode brush, System.Drawing.RectangleF rect, float offsetX, float offsetY) : base(pen, brush, rect)
    {
        this.offsetX = offsetX;
        this.offsetY = offsetY;
    }

    public float GetOffsetX()
    {
        return offsetX;
    }

    public void SetOffsetX(float value)
    {
        offsetX = value;
    }

    public float GetOffsetY()
    {
        return offsetY;
    }

    public void SetOffsetY(float value)
    {
        offsetY = value;
    }
}
