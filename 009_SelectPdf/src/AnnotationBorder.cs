/// <summary>
/// Keeps a border's width, style and dash length in fields and copies every change into its own
/// dictionary. ISource.Provide returns that same dictionary object, so a setter called afterwards
/// also changes what was already handed out. The constructor writes one fixed name entry. Width
/// starts at 1 in the field but reaches the dictionary only through SetWidth, and style and dash
/// work the same way. SetDashLength writes its single value twice, so 3 becomes [3 3]. ToStyleName
/// gives each style a name and uses the name LineAnnotation reads as Solid for Solid and any other
/// value.
/// </summary>
internal sealed class AnnotationBorder : ISource
{
    private int dashLength;

    private BorderStyle2 style;

    private int width = 1;

    private PropertyBag3 dictionary = new PropertyBag3();

    public AnnotationBorder()
    {
        dictionary.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75574190)));
    }

    public int GetWidth()
    {
        return width;
    }

    public void SetWidth(int value)
    {
        width = value;
        dictionary.SetInt(StringResolver.Decode(-75685414), width);
    }

    public BorderStyle2 GetStyle()
    {
        return style;
    }

    public void SetStyle(BorderStyle2 value)
    {
        style = value;
        dictionary.SetKeyText(StringResolver.Decode(-75685778), ToStyleName(style));
    }

    public int GetDashLength()
    {
        return dashLength;
    }

    public void SetDashLength(int value)
    {
        dashLength = value;
        ObjectArray2 dashArray = new ObjectArray2();
        dashArray.Insert(0, new NumericValue(dashLength));
        dashArray.Insert(1, new NumericValue(dashLength));
        dictionary.SetEntry(StringResolver.Decode(-75684883), dashArray);
    }

    private string ToStyleName(BorderStyle2 value)
    {
        switch (value)
        {
            case BorderStyle2.Beveled:
                return StringResolver.Decode(-75685317);
            case BorderStyle2.Dashed:
                return StringResolver.Decode(-75684883);
            case BorderStyle2.Inset:
                return StringResolver.Decode(-75685020);
            case BorderStyle2.Underline:
                return StringResolver.Decode(-75685872);
            default:
                return StringResolver.Decode(-75685778);
        }
    }

    PdfObject2 ISource.Provide()
    {
        return dictionary;
    }
}
