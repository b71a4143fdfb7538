/// <summary>
/// Keeps a shape's kind, index and line width, together with a property bag that starts with one
/// fixed name entry. The constructor attaches a changing handler to the bag, so every change to it
/// first writes the current kind, index and line width back into their entries. Setting a field
/// alone does not update the bag; the values reach it only on the next bag change. Through ISource,
/// the class hands out the bag itself.
/// </summary>
internal sealed class ElementProperties : ISource
{
    private ShapeKind2 kind;
    private int index;
    private float lineWidth;
    private PropertyBag3 properties = new PropertyBag3();

    public ElementProperties()
    {
        InitializeProperties();
    }

    public ElementProperties(ShapeKind2 kind) : this()
    {
        this.kind = kind;
    }

    public ShapeKind2 GetKind()
    {
        return kind;
    }

    public void SetKind(ShapeKind2 value)
    {
        kind = value;
    }

    public int GetIndex()
    {
        return index;
    }

    public void SetIndex(int value)
    {
        index = value;
    }

    public float GetLineWidth()
    {
        return lineWidth;
    }

    public void SetLineWidth(float value)
    {
        lineWidth = value;
    }

    internal PropertyBag3 GetPropertyBag()
    {
        return properties;
    }

    protected void InitializeProperties()
    {
        properties.AddChangingHandler(new FrameHandler(OnPropertiesChanging));
        properties.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75573813)));
    }

    private void OnPropertiesChanging(object sender, ContextEventArgs2 e)
    {
        WriteProperties();
    }

    protected void WriteProperties()
    {
        GetPropertyBag()[StringResolver.Decode(-75527467)] = new PdfName(kind);
        GetPropertyBag().SetEntry(StringResolver.Decode(-75574272), new NumericValue(index));
        GetPropertyBag().SetEntry(StringResolver.Decode(-75573806), new NumericValue(lineWidth));
    }

    PdfObject2 ISource.Provide()
    {
        return properties;
    }
}
