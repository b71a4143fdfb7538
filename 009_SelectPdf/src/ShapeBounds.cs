/*
 * Keeps a rectangle with optional fill, stroke and a visibility flag, and writes it to PDF output
 * as two corner points rather than as origin and size. All position and size setters change the
 * one backing RectangleF, so X, Y, Location, Size and Bounds always agree. Each setter assigns
 * only when the value differs, which gives the same result as always assigning.
 */
using System;
using System.Drawing;

[Serializable]
internal sealed class ShapeBounds : PdfObject
{
    private RectangleF bounds;
    private PdfConformance2 fill;
    private ColorMode2 stroke;
    /// <summary>
    /// Shapes start visible; only SetVisible changes this.
    /// </summary>
    private bool visible = true;

    public ShapeBounds() { }

    public ShapeBounds(RectangleF rectangle)
    {
        bounds = rectangle;
    }

    /// <summary>
    /// Places the size at the origin, so a 50×30 size becomes (0, 0, 50, 30).
    /// </summary>
    public ShapeBounds(SizeF size)
    {
        bounds = new RectangleF(0, 0, size.Width, size.Height);
    }

    public PdfConformance2 GetFill()
    {
        return fill;
    }

    public void SetFill(PdfConformance2 value)
    {
        fill = value;
    }

    public bool GetVisible()
    {
        return visible;
    }

    public void SetVisible(bool value)
    {
        visible = value;
    }

    public ColorMode2 GetStroke()
    {
        return stroke;
    }

    public void SetStroke(ColorMode2 value)
    {
        stroke = value;
    }

    public float GetX()
    {
        return bounds.X;
    }

    public void SetX(float value)
    {
        if (value != bounds.X)
            bounds.X = value;
    }

    public float GetY()
    {
        return bounds.Y;
    }

    public void SetY(float value)
    {
        if (value != bounds.Y)
            bounds.Y = value;
    }

    public float GetWidth()
    {
        return bounds.Width;
    }

    public void SetWidth(float value)
    {
        if (value != bounds.Width)
            bounds.Width = value;
    }

    public float GetHeight()
    {
        return bounds.Height;
    }

    public void SetHeight(float value)
    {
        if (value != bounds.Height)
            bounds.Height = value;
    }

    public PointF GetLocation()
    {
        return bounds.Location;
    }

    public void SetLocation(PointF value)
    {
        if (value != bounds.Location)
            bounds.Location = value;
    }

    public SizeF GetSize()
    {
        return bounds.Size;
    }

    public void SetSize(SizeF value)
    {
        if (value != bounds.Size)
            bounds.Size = value;
    }

    public RectangleF GetBounds()
    {
        return bounds;
    }

    public void SetBounds(RectangleF value)
    {
        if (value != bounds)
            bounds = value;
    }

    public void WriteTo(CompressingWriter save)
    {
        // A null writer throws before anything is written, so no partial output is produced.
        if (save == null)
            throw new Exception(StringResolver.Decode(-75901133));
        // Writes X, Y, the right edge and the bottom edge between decoded delimiters, each float
        // formatted by FloatToInvariantString.
        save.WriteString(StringResolver.Decode(-75684667));
        save.WriteString(DrawingHelpers.FloatToInvariantString(GetX()));
        save.WriteString(StringResolver.Decode(-75665965));
        save.WriteString(DrawingHelpers.FloatToInvariantString(GetY()));
        save.WriteString(StringResolver.Decode(-75665965));
        // The edges are sums, so bounds (10, 20, 50, 30) write 10, 20, 60 and 50.
        save.WriteString(DrawingHelpers.FloatToInvariantString(GetX() + GetWidth()));
        save.WriteString(StringResolver.Decode(-75665965));
        save.WriteString(DrawingHelpers.FloatToInvariantString(GetY() + GetHeight()));
        save.WriteString(StringResolver.Decode(-75684651));
    }
}
