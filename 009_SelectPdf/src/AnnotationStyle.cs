/// <summary>
/// Keeps a colour and an enabled flag alongside its own property bag, which ISource.Provide hands
/// out directly. The constructor registers a change handler and sets one initial name entry. Every
/// later change to the bag makes the handler rewrite its entries: two name entries, an
/// AnnotationItem wrapping the enabled flag, and the colour as three components of byte / 255.
/// Calling SetColor or SetEnabled alone does not touch the bag; the new values only reach it the
/// next time the bag raises its change event.
/// </summary>
internal sealed class AnnotationStyle : ISource
{
    private DeviceColor color;

    private bool enabled;

    private PropertyBag3 properties = new PropertyBag3();

    public AnnotationStyle()
	{
        Initialize();
    }

    public AnnotationStyle(DeviceColor value)
		: this()
    {
        color = value;
    }

    public DeviceColor GetColor()
	{
        return color;
    }

    public void SetColor(DeviceColor value)
	{
        color = value;
    }

    public bool IsEnabled()
	{
        return enabled;
    }

    public void SetEnabled(bool value)
	{
        enabled = value;
    }

    internal PropertyBag3 GetProperties()
	{
        return properties;
    }

    protected void Initialize()
	{
        PropertyBag3 pdfDocument = properties;
        pdfDocument.AddChangingHandler(new FrameHandler(OnChanging));
        properties.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75573837)));
    }

    private void OnChanging(object sender, ContextEventArgs2 e)
	{
        WriteProperties();
    }

    protected void WriteProperties()
	{
        GetProperties()[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75526108));
        GetProperties().SetEntry(StringResolver.Decode(-75526015), new PdfName(StringResolver.Decode(-75501072)));
        GetProperties().SetEntry(StringResolver.Decode(-75520357), new AnnotationItem(enabled));
        ObjectArray2 pdfArray = new ObjectArray2();
        pdfArray.Insert(0, new NumericValue(color.GetRedByte() / 255f));
        pdfArray.Insert(1, new NumericValue(color.GetGreenByte() / 255f));
        pdfArray.Insert(2, new NumericValue(color.GetBlueByte() / 255f));
        GetProperties()[StringResolver.Decode(-75684922)] = new ObjectArray2(pdfArray);
    }

    PdfObject2 ISource.Provide()
	{
        return properties;
    }
}
