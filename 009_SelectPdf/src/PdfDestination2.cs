using System;
using System.Drawing;

/// <summary>
/// Represents a destination in a document.
/// </summary>
public sealed class PdfDestination2 : ISource
{
    #region item fields

    /// <summary>
    /// Kind of destination.
    /// </summary>
    private DestinationFit destinationKind;
    /// <summary>
    /// Zoom.
    /// </summary>
    private float scale;
    /// <summary>
    /// Destination page.
    /// </summary>
    private DocumentCanvas destination;
    /// <summary>
    /// Destination location.
    /// </summary>
    private PointF location = PointF.Empty;
    /// <summary>
    /// Destination rectangle.
    /// </summary>
    private RectangleF area = RectangleF.Empty;
    /// <summary>
    /// Array holding the destination entries.
    /// </summary>
    private ObjectArray2 array = new ObjectArray2();
    /// <summary>
    /// Whether the destination is enabled.
    /// </summary>
    private bool enabled = true;

    #endregion

    #region ctior

    /// <summary>
    /// Creates a new destination for the given page.
    /// </summary>
    /// <param name="page"><see cref="DocumentCanvas"/> the destination points to.</param>
    public PdfDestination2(DocumentCanvas page)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577197));
        }

        RotationAngle rotation = RotationAngle.RotateAngle0;
        if (page.GetRotation() != RotationAngle.RotateAngle0
            && page.GetRotation() != RotationAngle.RotateAngle90)
        {
            rotation = page.GetRotation();
        }
        if (page is PdfPage4)
        {
            RotationAngle documentRotation = (page as PdfPage4).GetDocument().GetBaseFormat().GetRotation();
            if (documentRotation != RotationAngle.RotateAngle0
                && documentRotation != RotationAngle.RotateAngle90
                && documentRotation != rotation)
            {
                rotation = documentRotation;
            }
        }

        if (page.GetRotation() == RotationAngle.RotateAngle180)
        {
            location = new PointF(page.GetSize().Width, location.Y);
        }
        else if(page.GetRotation() == RotationAngle.RotateAngle90)
        {
            location = new PointF(0, 0);
        }
        else if (page.GetRotation() == RotationAngle.RotateAngle270)
        {
            location = new PointF(page.GetSize().Width, 0);
        }
        else
        {
            location = new PointF(0, location.Y);
        }

        destination = page;
    }

    /// <summary>
    /// Creates a new destination for the given page and location.
    /// </summary>
    /// <param name="page"><see cref="DocumentCanvas"/> the destination points to.</param>
    /// <param name="point">Destination location.</param>
    public PdfDestination2(DocumentCanvas page,PointF point) : this(page)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577170));
        }

        location = point;
    }

    /// <summary>
    /// Creates a new destination for the given page and rectangle.
    /// </summary>
    /// <param name="page"><see cref="DocumentCanvas"/> the destination points to.</param>
    /// <param name="rectangle">Destination rectangle.</param>
    internal PdfDestination2(DocumentCanvas page, RectangleF rectangle) : this(page)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577179));
        }

        location = rectangle.Location;
        area = rectangle;
    }

    #endregion

    #region properties

    /// <summary>
    /// Gets the zoom.
    /// </summary>
    public float Scale()
    {
        return scale;
    }

    /// <summary>
    /// Sets the zoom.
    /// </summary>
    public void Scale(float value)
    {
        if (scale != value)
        {
            scale = value;
            UpdateArray();
        }
    }

    /// <summary>
    /// Gets the destination page.
    /// </summary>
    public DocumentCanvas Destination()
    {
        return destination;
    }

    /// <summary>
    /// Sets the destination page.
    /// </summary>
    public void Destination(DocumentCanvas value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75619295));
        }

        if (destination != value)
        {
            destination = value;
            UpdateArray();
        }
    }

    /// <summary>
    /// Gets the destination kind.
    /// </summary>
    public DestinationFit DestinationKind()
    {
        return destinationKind;
    }

    /// <summary>
    /// Sets the destination kind.
    /// </summary>
    public void DestinationKind(DestinationFit value)
    {
        if (destinationKind != value)
        {
            destinationKind = value;
            UpdateArray();
        }
    }

    /// <summary>
    /// Gets the destination location.
    /// </summary>
    public PointF Location()
    {
        return location;
    }

    /// <summary>
    /// Sets the destination location.
    /// </summary>
    public void Location(PointF value)
    {
        if (location != value)
        {
            location = value;
            UpdateArray();
        }
    }

    /// <summary>
    /// Gets the destination rectangle.
    /// </summary>
    internal RectangleF Area()
    {
        return area;
    }

    /// <summary>
    /// Sets the destination rectangle.
    /// </summary>
    internal void Area(RectangleF value)
    {
        if (area != value)
        {
            area = value;
            UpdateArray();
        }
    }

    /// <summary>
    /// Gets whether the destination is enabled.
    /// </summary>
    public bool Enabled()
    {
        return enabled;
    }

    /// <summary>
    /// Sets whether the destination is enabled.
    /// </summary>
    internal void Enabled(bool value)
    {
        enabled = value;
    }

    #endregion

    #region implementation

    /// <summary>
    /// Converts a point on the page.
    /// </summary>
    /// <param name="page">Page the point is on.</param>
    /// <param name="point">Point to convert.</param>
    /// <returns>The converted <see cref="PointF"/>.</returns>
    private PointF ConvertPoint(PdfPage4 page, PointF point)
    {
        return page.GetDocument().TransformPoint(page, point);
    }

    /// <summary>
    /// Rebuilds the destination array.
    /// </summary>
    private void UpdateArray()
    {
        array.Clear();
        array.Add(new ValueReference(destination));
        switch (destinationKind)
        {
            case DestinationFit.Location:
                PointF point = PointF.Empty;

                if (destination is PdfPage4)
                {
                    point = ConvertPoint((PdfPage4)destination, location);
                }
                else if (destination is PageElement)
                {
                    point.X = location.X;
                    point.Y = (destination as PageElement).GetSize().Height - location.Y;
                }

                array.Add(new PdfName(StringResolver.Decode(-75577168)));
                array.Add(new NumericValue(point.X));
                array.Add(new NumericValue(point.Y));
                array.Add(new NumericValue(scale));
                break;
            case DestinationFit.FitToPage:
                array.Add(new PdfName(StringResolver.Decode(-75577266)));
                break;
            case DestinationFit.FitR:
                array.Add(new PdfName(StringResolver.Decode(-75577276)));
                array.Add(new NumericValue(area.X));
                array.Add(new NumericValue(area.Y));
                array.Add(new NumericValue(area.Width));
                array.Add(new NumericValue(area.Height));
                break;
            case DestinationFit.FitH:

                float top = 0;
                if (destination is PageElement)
                {
                    top = (destination as PageElement).GetSize().Height - location.Y;
                }
                else
                {
                    top = (destination as PdfPage4).GetSize().Height - location.Y;
                }

                array.Add(new PdfName(StringResolver.Decode(-75577261)));
                array.Add(new NumericValue(top));
                break;
        }
    }

    #endregion

    PdfObject2 ISource.Provide()
    {
        UpdateArray();

        return array;
    }
}
