/// <summary>
/// Holds four Point2D arrays for the content, padding, border and margin boxes, plus a decimal
/// width and height. Each is exposed through a plain get/set property with no checks, and the
/// arrays are returned and stored by reference without copying.
/// </summary>
sealed class BoxModel
{
    Point2D[] content;
    Point2D[] padding;
    Point2D[] border;
    Point2D[] margin;
    decimal width, height;

    public Point2D[] Content
    {
        get { return content; }
        set { content = value; }
    }

    public Point2D[] Padding
    {
        get { return padding; }
        set { padding = value; }
    }

    public Point2D[] Border
    {
        get { return border; }
        set { border = value; }
    }

    public Point2D[] Margin
    {
        get { return margin; }
        set { margin = value; }
    }

    public decimal Width
    {
        get { return width; }
        set { width = value; }
    }

    public decimal Height
    {
        get { return height; }
        set { height = value; }
    }
}
