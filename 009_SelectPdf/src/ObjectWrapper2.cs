/// <summary>
/// Holds one PdfObject2 reference, given at construction and replaceable through Context(value),
/// with no null check.
/// </summary>
internal sealed class ObjectWrapper2
{
    private PdfObject2 context;
    public ObjectWrapper2(PdfObject2 fontsParameters)
    {
        context = fontsParameters;
    }
    public PdfObject2 Context()
    {
        return context;
    }

    public void Context(PdfObject2 value)
    {
        context = value;
    }


}
