/*
 * Describes a clickable page area built from an integer coordinate list and an alt text, with an
 * optional border, a kind number and two line-ending styles. Initialize adds a fixed style entry
 * after the base setup. Draw runs the base drawing first, then writes the coordinates, the two
 * styles as a shape array, the wrapped border and the kind as tabindex into the element's property
 * dictionary. The positive and negative node collections are created on first request and then
 * reused.
 */
#nullable enable

internal sealed class ParameterGroup : ContentElement
{
    private AnnotationBorder? legend;

    internal ObjectArray2 coordinates;

    private int kind;

    internal ObjectArray2? options;

    private LineEndingStyle primaryColor;

    private LineEndingStyle secondaryColor;

    public ParameterGroup(int[] coords, string alt)
    {
        coordinates = new ObjectArray2(coords);
        Initialize(alt);
    }

    public NodeCollection GetPositiveNode()
    {
        if (handleA != null)
        {
            return handleA;
        }

        // The collection is created on the first call and stored in the shared field, so every
        // later call returns the same instance. The negative node works the same way, passing
        // false.
        return handleA = new NodeCollection(this, true);
    }

    public NodeCollection GetNegativeNode()
    {
        if (handleB != null)
        {
            return handleB;
        }

        return handleB = new NodeCollection(this, false);
    }

    public AnnotationBorder? Legend()
    {
        return legend;
    }

    public void Legend(AnnotationBorder? value)
    {
        legend = value;
    }

    public int Kind()
    {
        return kind;
    }

    public void Kind(int value)
    {
        kind = value;
    }

    public LineEndingStyle PrimaryColor()
    {
        return primaryColor;
    }

    public void PrimaryColor(LineEndingStyle value)
    {
        if (primaryColor != value)
        {
            primaryColor = value;
        }
    }

    public LineEndingStyle SecondaryColor()
    {
        return secondaryColor;
    }

    public void SecondaryColor(LineEndingStyle value)
    {
        if (secondaryColor != value)
        {
            secondaryColor = value;
        }
    }

    protected override void Initialize()
    {
        base.Initialize();
        GetProperties().SetEntry("style", new PdfName("background-color: aqua; color: aqua;"));
    }

    protected override void Draw()
    {
        base.Draw();
        GetProperties().SetEntry("coords", new ObjectArray2(coordinates));
        // The array is rebuilt on every Draw, so the shape entry always holds the styles current
        // at that moment: primary at index 0 and secondary at index 1.
        options = new ObjectArray2();
        options.Insert(0, new PdfName(PrimaryColor()));
        options.Insert(1, new PdfName(SecondaryColor()));
        GetProperties().SetEntry("shape", options);
        GetProperties().SetWrapped("search", legend);
        GetProperties().SetEntry("tabindex", new NumericValue(kind));
    }
}
