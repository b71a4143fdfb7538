/// <summary>
/// Records how an element is highlighted and mirrors that choice into the element's property store
/// as a resolved string, so the stored mode and the written entry change together on every
/// SetHighlight call.
/// </summary>
internal abstract class HighlightedElement : ContentElement
{
    HighlightMode highlight;

    public HighlightMode GetHighlight()
    {
        return highlight;
    }

    public void SetHighlight(HighlightMode value)
    {
        highlight = value;
        string valueStr = GetHighlightKey(highlight);
        GetProperties().arpq(StringResolver.Decode(-75685031), valueStr);
    }

    protected override void __n7baff8b3f8efde746a3d1825()
    {
        base.__n7baff8b3f8efde746a3d1825();
        GetProperties().arpu(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75759535)));
    }

    /// <summary>
    /// Modes not listed here map to null, which SetHighlight still passes on as the value.
    /// </summary>
    private string GetHighlightKey(HighlightMode value)
    {
        switch (value)
        {
            case HighlightMode.Invert: return StringResolver.Decode(-75685020);
            case HighlightMode.NoHighlighting: return StringResolver.Decode(-75685673);
            case HighlightMode.Outline: return StringResolver.Decode(-75685646);
            case HighlightMode.Push: return StringResolver.Decode(-75685735);
            default: return null;
        }
    }
}
