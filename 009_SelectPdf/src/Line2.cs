/*
 * Represents a straight segment between two points, with its own bounds and drawing step. The
 * endpoints live in four float fields set by the constructors or setters. GetBounds derives an
 * axis-aligned rectangle from them, and Emit draws them through the page canvas using the pen from
 * the base class.
 */
using System;
using System.Drawing;

/// <summary>
/// Lets you draw a straight line between two points.
/// </summary>
internal sealed class Line2 : dua
{
    /// <summary>
    /// Endpoints are stored in the order given; nothing normalizes start against end, and no setter
    /// validates its value.
    /// </summary>
    private float fStartX;
    private float fStartY;
    private float fEndX;
    private float fEndY;

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="x1">X coordinate for starting point.</param>
    /// <param name="y1">Y coordinate for starting point.</param>
    /// <param name="x2">X coordinate for ending point.</param>
    /// <param name="y2">Y coordinate for ending point.</param>
    public Line2(float x1, float y1, float x2, float y2)
    {
        // This constructor passes no pen to the base class; the pen-taking constructors do.
        fStartX = x1;
        fStartY = y1;
        fEndX = x2;
        fEndY = y2;
    }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="pen">Pen to draw with.</param>
    /// <param name="x1">X coordinate for starting point.</param>
    /// <param name="y1">Y coordinate for starting point.</param>
    /// <param name="x2">X coordinate for ending point.</param>
    /// <param name="y2">Y coordinate for ending point.</param>
    public Line2(Pen2 pen, float x1, float y1, float x2, float y2) :
        base(pen)
    {
        fStartX = x1;
        fStartY = y1;
        fEndX = x2;
        fEndY = y2;
    }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="pen">Pen to draw with.</param>
    /// <param name="start">Starting point.</param>
    /// <param name="stop">Ending point.</param>
    public Line2(Pen2 pen, PointF start, PointF stop)
        : base(pen)
    {
        fStartX = start.X;
        fStartY = start.Y;
        fEndX = stop.X;
        fEndY = stop.Y;
    }

    /// <summary>
    /// X coordinate for starting point.
    /// </summary>
    public float StartX()
    {
        return fStartX;
    }


    public void StartX(float value)
    {
        fStartX = value;
    }

    /// <summary>
    /// Y coordinate for starting point.
    /// </summary>
    public float StartY()
    {
        return fStartY;
    }

    public void StartY(float value)
    {
        fStartY = value;
    }

    /// <summary>
    /// X coordinate for ending point.
    /// </summary>
    public float EndX()
    {
        return fEndX;
    }

    public void EndX(float value)
    {
        fEndX = value;
    }

    /// <summary>
    /// Y coordinate for ending point.
    /// </summary>
    public float EndY()
    {
        return fEndY;
    }

    public void EndY(float value)
    {
        fEndY = value;
    }

    /// <summary>
    /// building the bounding rect of the line
    /// </summary>
    /// <returns></returns>
    protected override RectangleF GetBounds()
    {
        // Taking min and max per axis makes the rectangle independent of drawing direction: (5, 1)
        // to (2, 7) gives x 2, y 1, width 3, height 6. A horizontal or vertical line gives zero
        // height or width.
        float xMin = Math.Min(StartX(), EndX());
        float xMax = Math.Max(StartX(), EndX());

        float yMin = Math.Min(StartY(), EndY());
        float yMax = Math.Max(StartY(), EndY());

        return new RectangleF(xMin, yMin, xMax - xMin, yMax - yMin);
    }

    /// <summary>
    /// Draws the line on the canvas
    /// </summary>
    /// <param name="iContentWriter"></param>
    protected override void Emit(
        PageCanvas iContentWriter)
    {
        if (iContentWriter == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624171));
        }

        // When acdg() returns an object, it is passed to SetCurrentElement before the segment is
        // drawn; otherwise the canvas state is left as it was.
        if (acdg() != null)
        {
            iContentWriter.SetCurrentElement(acdg());
        }

        // The segment is drawn from start to end in stored order, with the pen returned by the
        // base class accessor.
        iContentWriter.DrawLineSegment(__nc4ae6d26876ed69a7cbeb04b(),
            StartX(), StartY(), EndX(), EndY());
    }

}
