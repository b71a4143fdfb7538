/// <summary>
/// Collects the settings for a drawn element and writes them into a PropertyBag3 that
/// ISource.Provide hands out. The settings are at least three weights and three labels, fill and
/// stroke colours, a width and an on/off flag. The constructor subscribes a changing handler on
/// that bag. Each time the bag raises its changing event, BuildProperties rewrites the entries from
/// the current fields. The setters only store values, so nothing reaches the bag until that event
/// fires.
/// </summary>
internal sealed class PaintSettings : ISource {
    #region Variables
    private float[] weights = null;
    private DeviceColor fillColor = null;
    private DeviceColor strokeColor = null;
    private bool enabled = false;
    private object[] labels = null;
    private float width = 0f;

    /// <summary>
    /// Owned by this object and returned as the same instance by Provide and GetPropertyBag, so
    /// callers always see the latest rebuild.
    /// </summary>
    private PropertyBag3 properties = new PropertyBag3();
    #endregion
    #region Constructors
    public PaintSettings()
    {
        // Must run in the constructor so the handler is in place before the bag is first used.
        RegisterHandlers();
    }

    #endregion

    #region Chart properties

    public float[] GetWeights() { return weights; }
    /// <summary>
    /// BuildProperties writes the whole array, so any length of three or more is accepted; null or
    /// shorter arrays throw ArgumentOutOfRangeException.
    /// </summary>
    public void SetWeights(float[] value)
    {
        if (value == null || value.Length < 3) throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75573889), StringResolver.Decode(-75574013));
        weights = value;
    }

    public DeviceColor GetFillColor() { return fillColor; }
    public void SetFillColor(DeviceColor value) { fillColor = value; }

    public DeviceColor GetStrokeColor() { return strokeColor; }
    public void SetStrokeColor(DeviceColor value) { strokeColor = value; }

    public bool IsEnabled() { return enabled; }
    public void SetEnabled(bool value) { enabled = value; }

    public float GetWidth() { return width; }
    public void SetWidth(float value) { width = value; }

    /// <summary>
    /// Array of text labels corresponding to the chart points. 3 elements = 3 points.
    /// </summary>
    public object[] GetLabels() { return labels; }
    /// <summary>
    /// BuildProperties uses only the first three entries. Each must be a string or null, because it
    /// is cast to string there.
    /// </summary>
    public void SetLabels(object[] value)
    {
        if (value == null || value.Length < 3) throw new System.ArgumentOutOfRangeException(StringResolver.Decode(-75573968), StringResolver.Decode(-75574567));
        labels = value;
    }
    #endregion

    internal PropertyBag3 GetPropertyBag() { return properties; }

    protected void RegisterHandlers()
    {
        // set properties keys and accessors
        properties.AddChangingHandler(new FrameHandler(OnPropertiesChanging));
        // Sets a constant name-valued entry once, at construction.
        properties.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75574653)));
    }

    private void OnPropertiesChanging(object sender, ContextEventArgs2 e)
    {
        // Rebuilds from the current fields on every change notification.
        BuildProperties();
    }
    protected void BuildProperties()
    {
        // A null weights or labels field skips its entry, so any value written earlier stays in
        // the bag instead of being removed.
        if (weights != null)
        {
            GetPropertyBag().SetEntry(StringResolver.Decode(-75684922), new ObjectArray2(weights));
        }

        if (labels != null)
        {
            ObjectArray2 labelArray = new ObjectArray2();
            // A null label becomes a fixed placeholder name, while a non-string label throws
            // InvalidCastException on the cast.
            if (labels[0] == null)
                labelArray.Insert(0, new PdfName(StringResolver.Decode(-75673258)));
            else
                labelArray.Insert(0, new PdfName((string)labels[0]));

            if (labels[1] == null)
                labelArray.Insert(1, new PdfName(StringResolver.Decode(-75673258)));
            else
                labelArray.Insert(1, new PdfName((string)labels[1]));

            if (labels[2] == null)
                labelArray.Insert(2, new PdfName(StringResolver.Decode(-75673258)));
            else
                labelArray.Insert(2, new PdfName((string)labels[2]));
            
            GetPropertyBag()[StringResolver.Decode(-75685646)] = new ObjectArray2(labelArray);
        }

        GetPropertyBag().SetEntry(StringResolver.Decode(-75574172), new NumericValue(width));

        // Both colours must be set before this runs, since their channel bytes are read directly.
        // Each 0–255 byte is scaled to 0–1, so 255 gives 1.0 and 128 gives about 0.502.
        float r = fillColor.GetRedByte() / 255f;
        float g = fillColor.GetGreenByte() / 255f;
        float b = fillColor.GetBlueByte() / 255f;

        ObjectArray2 fillArray = new ObjectArray2();
        // The colour array is a name followed by three components, for example [name 1.0 0.502 0].
        fillArray.Insert(0, new PdfName(StringResolver.Decode(-75501072)));
        fillArray.Insert(1, new NumericValue(r));
        fillArray.Insert(2, new NumericValue(g));
        fillArray.Insert(3, new NumericValue(b));
        GetPropertyBag()[StringResolver.Decode(-75574272)] = new ObjectArray2(fillArray);

        // The stroke colour uses the same scaling and layout as the fill.
        float strokeR = strokeColor.GetRedByte() / 255f;
        float strokeG = strokeColor.GetGreenByte() / 255f;
        float strokeB = strokeColor.GetBlueByte() / 255f;

        ObjectArray2 strokeArray = new ObjectArray2();
        strokeArray.Insert(0, new PdfName(StringResolver.Decode(-75501072)));
        strokeArray.Insert(1, new NumericValue(strokeR));
        strokeArray.Insert(2, new NumericValue(strokeG));
        strokeArray.Insert(3, new NumericValue(strokeB));
        GetPropertyBag()[StringResolver.Decode(-75574636)] = new ObjectArray2(strokeArray);

        // The on/off flag is stored wrapped in an AnnotationItem.
        GetPropertyBag().SetEntry(StringResolver.Decode(-75574611), new AnnotationItem(enabled));
    }


    PdfObject2 ISource.Provide()
    {
        return properties;
    }
}
