/// <summary>
/// Holds a source offset, that offset converted into the last page's measure unit, and a scale
/// factor for placing laid-out content. FromRun returns scale 1 and zero offsets when layout is
/// null. Otherwise it converts the layout's width limit from the page unit to pixels and divides it
/// by the pixel X offset, so a 600-pixel limit over an offset of 300 gives a scale of 2.
/// </summary>
internal struct GlyphBounds2
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public float SourceX;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public float SourceY;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public float TargetX;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public float TargetY;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public float Scale;

    public static GlyphBounds2 FromRun(LayoutDocument layout, Document2 document)
    {
        GlyphBounds2 bounds;

        bounds = new GlyphBounds2();
        bounds.Scale = 1;
        if (layout == null)
            return bounds;

        float width = document.GetLastPage().GetUnitConverter().ConvertValue((float)layout.GetWidthLimit(), document.GetLastPage().GetUnitConverter().GetUnit(), MeasureUnit.Pixel);
        // An X offset of zero makes this float division give infinity or NaN rather than throw.
        bounds.Scale = width / layout.GetOffsetX();
        bounds.SourceX = layout.GetOffsetX();
        bounds.SourceY = layout.GetOffsetY();
        bounds.TargetY = document.GetLastPage().GetUnitConverter().ConvertValue(
            bounds.SourceY,
            MeasureUnit.Pixel,
            document.GetLastPage().GetUnitConverter().GetUnit());
        bounds.TargetX = document.GetLastPage().GetUnitConverter().ConvertValue(bounds.SourceX, MeasureUnit.Pixel, document.GetLastPage().GetUnitConverter().GetUnit());
        return bounds;
    }
}
