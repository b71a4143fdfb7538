/*
 * Holds shadow settings (a ShapeKind4 source, fill and shadow colours, opacity and spread) and
 * exposes them as a PropertyBag3 through ISource.Provide. The constructor registers a changing
 * handler on that bag, so every change to the bag reruns BuildAttributes, which rewrites the
 * entries from the current fields. The field setters do not touch the bag themselves. Their values
 * reach it the next time the bag changes.
 */
using System;

internal sealed class ShadowStyle : ISource
{
    private ShapeKind4 source;

    private DeviceColor shadowColor;

    private DeviceColor fillColor;

    private float opacity;

    private float spread;

    private PropertyBag3 attributes = new PropertyBag3();

    public ShadowStyle() : base()
    {
        InitHandlers();
    }

    /// <param name="a"></param>
    public ShadowStyle(ShapeKind4 a) : this()
    {
        source = a;
    }

    public ShapeKind4 Source()
    {
        return source;
    }

    public void Source(ShapeKind4 value)
    {
        source = value;
    }

    public DeviceColor FillColor()
    {
        return fillColor;
    }

    public void FillColor(DeviceColor value)
    {
        fillColor = value;
    }

    public DeviceColor ShadowColor()
    {
        return shadowColor;
    }

    public void ShadowColor(DeviceColor value)
    {
        shadowColor = value;
    }

    public float Spread()
    {
        return spread;
    }

    public void Spread(float value)
    {
        spread = value;
    }

    public float Opacity()
    {
        return opacity;
    }

    public void Opacity(float value)
    {
        opacity = value;
    }

    internal PropertyBag3 Attributes()
    {
        return attributes;
    }

    /// <summary>
    /// The handler is attached before the first SetEntry, so that very write already triggers
    /// BuildAttributes.
    /// </summary>
    protected void InitHandlers()
    {
        attributes.AddChangingHandler(new FrameHandler(OnAttributesChanging));

        attributes.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75574423)));
    }

    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void OnAttributesChanging(object sender, ContextEventArgs2 e)
    {
        BuildAttributes();
    }

    /// <summary>
    /// Each colour becomes a fixed name followed by red, green and blue scaled to 0..1. For
    /// example, byte 255 gives 1 and byte 128 gives about 0.502. A colour is written only when it
    /// is not empty, and opacity and spread only when they are non-zero. None of these cases
    /// removes an entry written earlier.
    /// </summary>
    protected void BuildAttributes()
    {
        // The enum value of source is stored as a name.
        Attributes()[StringResolver.Decode(-75527467)] = new PdfName((Enum)source);

        ObjectArray2 h = new ObjectArray2();

        h.Insert(0, new PdfName(StringResolver.Decode(-75501072)));

        h.Insert(1, new NumericValue(fillColor.GetRedByte() / 255f));

        h.Insert(2, new NumericValue(fillColor.GetGreenByte() / 255f));

        h.Insert(3, new NumericValue(fillColor.GetBlueByte() / 255f));

        if (!fillColor.IsEmpty())
        {
            Attributes()[StringResolver.Decode(-75519756)] = new ObjectArray2(h);
        }

        ObjectArray2 c = new ObjectArray2();

        c.Insert(0, new PdfName(StringResolver.Decode(-75501072)));

        c.Insert(1, new NumericValue(shadowColor.GetRedByte() / 255f));

        c.Insert(2, new NumericValue(shadowColor.GetGreenByte() / 255f));

        c.Insert(3, new NumericValue(shadowColor.GetBlueByte() / 255f));

        if (!shadowColor.IsEmpty())
        {
            Attributes()[StringResolver.Decode(-75520429)] = new ObjectArray2(c);
        }

        if ((opacity != 0f))
        {
            Attributes().SetEntry(StringResolver.Decode(-75685646), new NumericValue(opacity));
        }

        if ((spread != 0f))
        {
            Attributes().SetEntry(StringResolver.Decode(-75574404), new NumericValue(spread));
        }
    }

    /// <summary>
    /// Returns the bag held in the attributes field, so callers see later rebuilds of it.
    /// </summary>
    PdfObject2 ISource.Provide()
    {
        return attributes;
    }
}
