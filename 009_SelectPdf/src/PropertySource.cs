/// <summary>
/// Provide returns the PropertyBag3 created with this source, the same object on every call.
/// </summary>
internal sealed class PropertySource : ISource
{
    private PropertyBag3 properties = new PropertyBag3();

    public PropertySource()
    {
    }

    public PdfObject2 Provide()
    {
        return properties;
    }
}
