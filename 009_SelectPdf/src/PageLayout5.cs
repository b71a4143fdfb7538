/*
 * Holds the page setup used for rendering: size in points, orientation, margins, rotation,
 * optional print settings, and an internal unit and origin for placement. Orientation and size are
 * coupled. Setting an orientation, or setting the size through Size, reorders width and height so
 * the shorter side is the width for portrait and the longer side is the width for landscape. Width
 * and Height write the size directly and skip that reordering. Print settings are created only
 * when first requested, and Clone deep-copies the margins and any existing print settings so the
 * copy can change independently.
 */
using System.Diagnostics;

// Page settings used when rendering a document: size, orientation, margins and related options.
//
// Not thread safe.
public sealed class PageLayout5 : System.ICloneable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Orientation orientation;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RotationAngle paperSource;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool sourceSet;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private StyleSettings2 printSettings;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private System.Drawing.SizeF size = PageSizes.Default;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Margins margins = new Margins();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private MeasureUnit2 unit = MeasureUnit2.Point;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private System.Drawing.PointF origin = System.Drawing.PointF.Empty;

    // Initializes a new instance of this class with default values
    public PageLayout5()
    {
    }

    // Initializes a new instance of this class, with a specified size for the page.
    public PageLayout5(System.Drawing.SizeF a)
    {
        size = a;
    }

    // Initializes a new instance of this class, with a specified orientation for the page.
    // The page size is adjusted to match the orientation.
    public PageLayout5(Orientation a)
    {
        orientation = a;
        // The field must be set before ApplyOrientation, because the Size call inside it
        // normalizes against the stored orientation.
        ApplyOrientation(a);
    }

    // Initializes a new instance of this class, with a specified size and a specified orientation for the page.
    public PageLayout5(System.Drawing.SizeF a, Orientation c)
    {
        size = a;
        orientation = c;
        // The size is assigned first so that the given size, not the default, is the one reordered
        // for the orientation.
        ApplyOrientation(c);
    }

    // Initializes a new instance of this class, with the same margin on all sides.
    public PageLayout5(float a)
    {
        margins.ApplyUniform(a);
    }

    // Initializes a new instance of this class, with specified values for the four margins.
    public PageLayout5(float a, float c, float e, float i)
    {
        margins.SetAllSides(a, c, e, i);
    }

    // Initializes a new instance of this class, with a specified size and the same margin on all sides.
    public PageLayout5(System.Drawing.SizeF a, float c)
    {
        size = a;
        margins.ApplyUniform(c);
    }

    // Initializes a new instance of this class, with a specified size and specified values for the four margins.
    public PageLayout5(System.Drawing.SizeF a, float c, float e, float i, float p)
    {
        size = a;
        margins.SetAllSides(c, e, i, p);
    }

    // Initializes a new instance of this class, with a specified size and an orientation for the page, and the
    // same margin on all sides.
    public PageLayout5(System.Drawing.SizeF a, Orientation c, float e)
    {
        size = a;
        orientation = c;
        margins.ApplyUniform(e);
        // Runs after the size is assigned so the given size is reordered; the margins are not
        // affected by orientation.
        ApplyOrientation(c);
    }

    // Initializes a new instance of this class, with a specified size and an orientation for the page, and specified
    // values for the four margins.
    public PageLayout5(System.Drawing.SizeF a, Orientation c, float e, float i, float p, float s)
    {
        size = a;
        orientation = c;
        margins.SetAllSides(e, i, p, s);
        ApplyOrientation(c);
    }

    // Returns the page's orientation
    public Orientation Orientation()
    {
        return orientation;
    }

    // Sets the page's orientation
    public void Orientation(Orientation a)
    {
        // Setting the same orientation again does nothing, so a size entered through Width or
        // Height is left as it is.
        if (orientation != a)
        {
            orientation = a;
            ApplyOrientation(a);
        }
    }

    // Gets the size of this page, in points (a point equals 1/72 of an inch).
    public System.Drawing.SizeF Size()
    {
        return size;
    }

    // Sets the size of the page used in the rendering of the document
    public void Size(System.Drawing.SizeF a) => NormalizeSize(a);

    // Returns page width
    public float Width()
    {
        return size.Width;
    }

    // Sets page width
    public void Width(float a)
    {
        // Writes straight into the struct field with no orientation check, so a width larger than
        // the height can be stored in portrait.
        size.Width = a;
    }

    // Returns page height
    public float Height()
    {
        return size.Height;
    }

    // Sets page height
    public void Height(float a)
    {
        size.Height = a;
    }

    // Gets the margins for this page.
    public Margins Margins()
    {
        return margins;
    }

    // Sets the margins used in the rendering of the document
    public void Margins(Margins a)
    {
        margins = a;
    }

    // Gets the rotation for this page.
    public RotationAngle PaperSource()
    {
        return paperSource;
    }

    // Sets the rotation used in the rendering of the document
    public void PaperSource(RotationAngle a)
    {
        paperSource = a;
        // Records that a rotation was given explicitly, because the default enum value alone
        // cannot show that.
        sourceSet = true;
    }

    // Gets the print settings, creating them on first use
    public StyleSettings2 PrintSettings()
    {
        if (printSettings == null)
        {
            printSettings = new StyleSettings2();
        }

        return printSettings;
    }

    // Sets the print settings used in the rendering of the document
    public void PrintSettings(StyleSettings2 a)
    {
        printSettings = a;
    }

    // Indicates how the position of the page is interpreted when rendering it into a PDF document
    internal MeasureUnit2 Unit()
    {
        return unit;
    }

    // Sets the unit used in the rendering of the document
    internal void Unit(MeasureUnit2 a)
    {
        unit = a;
    }

    // Indicates the position of the page when rendering it into a PDF document
    internal System.Drawing.PointF Origin()
    {
        return origin;
    }

    // Sets the location used in the rendering of the document
    internal void Origin(System.Drawing.PointF a)
    {
        origin = a;
    }

    // Sets the same margin (left, top, right and bottom) to be used in the rendering of the document
    public void SetMarginsUniform(float a)
    {
        margins.ApplyUniform(a);
    }

    // Sets the horizontal and vertical margins to be used in the rendering of the document
    public void SetMarginsSymmetric(float a, float c)
    {
        margins.SetPair(a, c);
    }

    // Sets the different margins (left, top, right and bottom) to be used in the rendering of the document
    public void SetMarginsAll(float a, float c, float e, float i)
    {
        margins.SetAllSides(a, c, e, i);
    }

    // Returns a copy of this instance
    public object Clone()
    {
        // MemberwiseClone copies the size, origin and enums by value but shares the margins and
        // print settings objects, so those objects are cloned next.
        PageLayout5 a = (PageLayout5)MemberwiseClone();
        a.margins = (Margins)Margins().Clone();
        // Checks the raw field so that cloning a page without print settings does not create them,
        // either on this instance or on the copy.
        if (PrintSettingsOrNull() != null)
        {
            a.PrintSettings((StyleSettings2)PrintSettings().Clone());
        }

        return a;
    }

    // Returns the size of this page's bounds applying the margins setting, in points (a point equals 1/72 of an inch).
    //
    // Returns the size of the page bounded within the margins
    internal System.Drawing.SizeF PrintableArea()
    {
        // Example: a 612-point-wide page with 36-point left and right margins gives 540. Nothing
        // is clamped, so margins wider than the page give a negative size.
        float wid = Width() - (Margins().GetLeft() + Margins().GetRight());
        float hgt = Height() - (Margins().GetTop() + Margins().GetBottom());
        return new System.Drawing.SizeF(wid, hgt);
    }

    // Return the print settings for this page.
    // May be null.
    internal StyleSettings2 PrintSettingsOrNull()
    {
        // Lets callers test for print settings without the lazy creation that PrintSettings
        // performs.
        return printSettings;
    }

    // Swaps width and height so that they match the given orientation: portrait gets the smaller side as width,
    // landscape the larger one. Other orientations leave the size unchanged.
    private void ApplyOrientation(Orientation a)
    {
        // Example for Landscape with 595×842: wid is 595 and hgt is 842, so the size becomes
        // 842×595, which NormalizeSize inside Size keeps as it is.
        float wid = System.Math.Min(Width(), Height());
        float hgt = System.Math.Max(Width(), Height());
        if (a != global::Orientation.Portrait)
        {
            if (a != global::Orientation.Landscape)
            {
                // Orientations other than Portrait and Landscape keep the current size unchanged.
                return;
            }
        }
        else
        {
            Size(new System.Drawing.SizeF(wid, hgt));
            return;
        }

        Size(new System.Drawing.SizeF(hgt, wid));
    }

    // Ensures that the width is less than or equal to the height if the page orientation is Portrait,
    // and the other way around otherwise.
    //
    // The page size.
    private void NormalizeSize(System.Drawing.SizeF a)
    {
        float wid = (float)System.Math.Min(a.Width, a.Height);
        float hgt = (float)System.Math.Max(a.Width, a.Height);
        // Every orientation other than Portrait gets the wider layout here, whereas
        // ApplyOrientation leaves orientations other than Portrait and Landscape untouched.
        if (Orientation() != global::Orientation.Portrait)
        {
            size = new System.Drawing.SizeF(hgt, wid);
        }
        else
        {
            size = new System.Drawing.SizeF(wid, hgt);
        }
    }
}
