/*
 * Wraps a dictionary of fill settings as a paint source that produces a System.Drawing texture
 * brush. The constructor reads two sizes, two numeric entries, a four-number coordinate array, an
 * optional six-number matrix and a nested dictionary from entries keyed by decoded names. Every
 * other member is a plain getter or setter over those fields. The picture and transform are never
 * read from the dictionary, so callers must set them before CreateBrush, which tiles the picture
 * over an area derived from the coordinates and applies the transform.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

internal
sealed
class TextureFillRenderer : PathPaintSource
{
    public
    TextureFillRenderer(PropertyBag3 d)
    {
        // Entries are cast with as, so an entry of another type gives null and IntValue then
        // throws; only the matrix entry is checked for presence before it is read.
        this.height = (d.GetEntries()[new PdfName(StringResolver.Decode(-75626337))] as NumericValue).IntValue();
        this.width = (d.GetEntries()[new PdfName(StringResolver.Decode(-75626353))] as NumericValue).IntValue();
        // Origin and extent are kept as NumericValue objects rather than converted to numbers.
        this.origin = d.GetEntries()[new PdfName(StringResolver.Decode(-75626324))] as NumericValue;
        this.extent = d.GetEntries()[new PdfName(StringResolver.Decode(-75626312))] as NumericValue;
        this.source = LookupSource(d);
        this.coordinates = d.GetEntries()[new PdfName(StringResolver.Decode(-75622485))] as ObjectArray2;
        // When the optional matrix entry is missing, the identity elements 1 0 0 1 0 0 are used
        // instead.
        if (d.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75501347))))
        {
            this.values = d.GetEntries()[new PdfName(StringResolver.Decode(-75501347))] as ObjectArray2;
        }
        else
        {
            this.values = new ObjectArray2(new int[6]
            {
                1,
                0,
                0,
                1,
                0,
                0
            });
        }
        // Null when the dictionary is not a PdfStream2.
        this.context = d as PdfStream2;
    }

    internal Rectangle
    Bounds()
    {
        return ReadBounds();
    }

    internal Matrix
    Transform()
    {
        return this.transform;
    }

    internal void
    SetTransform(Matrix value)
    {
        this.transform = value;
    }

    internal int
    Width()
    {
        return this.width;
    }

    internal void
    SetWidth(int value)
    {
        this.width = value;
    }

    internal int
    Height()
    {
        return this.height;
    }

    internal void
    SetHeight(int value)
    {
        this.height = value;
    }

    internal ObjectArray2
    Coordinates()
    {
        return this.coordinates;
    }

    internal void
    SetCoordinates(ObjectArray2 value)
    {
        this.coordinates = value;
    }

    internal NumericValue
    Origin()
    {
        return this.origin;
    }

    internal void
    SetOrigin(NumericValue value)
    {
        this.origin = value;
    }

    internal NumericValue
    Extent()
    {
        return this.extent;
    }

    internal void
    SetExtent(NumericValue value)
    {
        this.extent = value;
    }

    internal PropertyBag3
    Source()
    {
        return this.source;
    }

    internal void
    SetSource(PropertyBag3 value)
    {
        this.source = value;
    }

    internal ObjectArray2
    Values()
    {
        return this.values;
    }

    internal void
    SetValues(ObjectArray2 value)
    {
        this.values = value;
    }

    internal PdfStream2
    Context()
    {
        return this.context;
    }

    internal void
    SetContext(PdfStream2 value)
    {
        this.context = value;
    }

    internal Image
    Picture()
    {
        return this.picture;
    }

    internal void
    SetPicture(Image value)
    {
        this.picture = value;
    }

    internal Brush
    CreateBrush()
    {
        // With no picture, the result is a transparent brush rather than an exception.
        if (Picture() == null)
        {
            return Brushes.Transparent;
        }
        // Bounds passes the four coordinates in as x, y, width and height, while the checks below
        // subtract X from Width and Y from Height, treating the third and fourth values as far
        // corner positions.
        Rectangle area = Bounds();
        Rectangle bounds = Bounds();
        // Example: coordinates 0 0 0 0 give 0-0 < 1 on both axes, so the area becomes a 2x2
        // rectangle at the origin; X and Y are neither negative nor positive, so that area is
        // kept.
        if (bounds.Width - bounds.X < 1 && bounds.Height - bounds.Y < 1)
        {
            area = new Rectangle(bounds.X, bounds.Y, 2, 2);
        }
        // Both negative moves the area to 0,0 and keeps the raw width and height; coordinates 10
        // 20 110 70 take the next branch and give the area (10, 20, 100, 50). Mixed signs leave
        // the area unchanged.
        if (area.X < 0 && area.Y < 0)
        {
            area = new Rectangle(0, 0, bounds.Width, bounds.Height);
        }
        else if (area.X > 0 && area.Y > 0)
        {
            area = new Rectangle(area.X, area.Y, bounds.Width - bounds.X, bounds.Height - bounds.Y);
        }
        // Transform must already be set, because its Elements are read here; elements 4 and 5 are
        // the translation.
        float[] elements = Transform().Elements;
        float offsetX = elements[4];
        float offsetY = elements[5];
        // When Height is 3, the translation is dropped and only the first four matrix elements are
        // kept.
        if (Height() == 3)
        {
            offsetX = 0f;
            offsetY = 0f;
        }
        return new TextureBrush(Picture(), area)
        {
            Transform = new Matrix(elements[0], elements[1], elements[2], elements[3], offsetX, offsetY)
        };
    }

    /// <summary>
    /// An entry that is a dictionary is returned directly; otherwise the entry is resolved as a
    /// ValueReference and its value is used if that value is a dictionary.
    /// </summary>
    private
    PropertyBag3
    LookupSource(PropertyBag3 dictionary)
    {
        PropertyBag3 direct = dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75517609))] as PropertyBag3;
        if (direct != null)
        {
            return direct;
        }
        PropertyBag3 propertyBag = (dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75517609))] as ValueReference).GetValue() as PropertyBag3;
        if (propertyBag != null)
        {
            return propertyBag;
        }
        return null;
    }

    /// <summary>
    /// Coordinates must hold at least four NumericValue items, taken in order as x, y, width and
    /// height.
    /// </summary>
    private
    Rectangle
    ReadBounds()
    {
        int num = (this.coordinates[0] as NumericValue).IntValue();
        int num2 = (this.coordinates[1] as NumericValue).IntValue();
        int num3 = (this.coordinates[2] as NumericValue).IntValue();
        int num4 = (this.coordinates[3] as NumericValue).IntValue();
        return new Rectangle(num, num2, num3, num4);
    }

    int width;

    int height;

    ObjectArray2 coordinates;

    NumericValue origin;

    NumericValue extent;

    PropertyBag3 source;

    ObjectArray2 values;

    PdfStream2 context;

    /// <summary>
    /// Set only through SetPicture; CreateBrush returns a transparent brush while it is null.
    /// </summary>
    Image picture;

    Matrix transform;
}
