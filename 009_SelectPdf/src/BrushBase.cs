/// <summary>
/// Abstract base that reads a colour description from a property bag at construction and keeps it
/// as a ColorParser. Subclasses turn that ColorParser into a System.Drawing.Brush for a given
/// transform. The colour entry may be a name, an array whose first element is a name, or a
/// reference to either one. A missing key or any other entry type leaves the brush null.
/// ConfigureBrush records two flags and a string and can be overridden.
/// </summary>
internal abstract class BrushBase
{
    private ColorParser brush;
    private bool primaryFlag = false;
    private bool secondaryFlag = false;
    private string configValue = null;
    public BrushBase(PropertyBag3 properties)
    {
        this.brush = ReadBrush(properties);
    }
    internal ColorParser GetBrush()
    {
        return brush;
    }
    internal void SetBrush(ColorParser value)
    {
        brush = value;
    }
    /// <summary>
    /// A reference is resolved first. If its target is neither an array nor a name, the direct
    /// checks below run on the entry itself.
    /// </summary>
    private ColorParser ReadBrush(PropertyBag3 properties)
    {
        if (properties.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75522340))))
        {
            PdfObject2 entry = properties.GetEntries()[new PdfName(StringResolver.Decode(-75522340))];
            ValueReference reference = entry as ValueReference;
            if (reference != null)
            {
                ObjectArray2 referencedArray = reference.GetValue() as ObjectArray2;
                // The first array element supplies the name, and the whole array is passed along
                // with it.
                if (referencedArray != null)
                    return ColorParser.CreateBound((referencedArray[0] as PdfName).GetName(), referencedArray);
                PdfName referencedName = reference.GetValue() as PdfName;
                if (referencedName != null)
                    return ColorParser.CreateByName(referencedName.GetName());
            }

            ObjectArray2 entryArray = entry as ObjectArray2;
            if (entryArray != null)
                return ColorParser.CreateBound((entryArray[0] as PdfName).GetName(), entryArray);

            PdfName entryName = entry as PdfName;
            if (entryName != null)
                return ColorParser.CreateByName(entryName.GetName());
        }

        return null;
    }
    /// <summary>
    /// Implemented by subclasses to produce a System.Drawing.Brush for the supplied transform.
    /// </summary>
    internal abstract System.Drawing.Brush CreateBrush(AffineTransform transform);
    internal virtual void ConfigureBrush(bool primary, bool secondary, string value)
    {
        primaryFlag = primary;
        secondaryFlag = secondary;
        configValue = value;
    }
}
