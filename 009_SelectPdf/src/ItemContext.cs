/*
 * Holds the text and formatting objects for one item, set in the constructor and replaceable
 * afterwards through paired getter and setter methods. Only the text is guarded: both the
 * constructor and Path(string) reject null, while every other member accepts any value. Template,
 * scale and layout are not set by the constructor, so they start as null, 0 and null.
 */
using Microsoft.Extensions.Logging;

internal sealed class ItemContext
{
    private MeasuredText sourceModel;
    private string path;
    private Paragraph2 handler;
    private Pen2 options;
    private CloneableNode notifier;
    private ShapeBase template;
    private float scale;
    private ValueHolder3 layout;

    // Constructors
    public ItemContext(string text, MeasuredText padding, Paragraph2 fonteff, Pen2 foregroundcolor, CloneableNode bordercolor)
    {
        // Only null is rejected, so an empty string is accepted.
        if (text == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75565906));

        path = text;
        sourceModel = padding;
        handler = fonteff;
        options = foregroundcolor;
        notifier = bordercolor;
    }

    // Properties
    public MeasuredText SourceModel() => sourceModel;

    public void SourceModel(MeasuredText value) => sourceModel = value;

    public string Path() => path;

    public void Path(string value)
    {
        if (value == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75665529));
        path = value;
    }

    public Paragraph2 Handler() => handler;

    public void Handler(Paragraph2 value) => handler = value;

    public Pen2 Options() => options;

    public void Options(Pen2 value) => options = value;

    public CloneableNode Notifier() => notifier;

    public void Notifier(CloneableNode value) => notifier = value;

    public ShapeBase Template() => template;

    public void Template(ShapeBase value) => template = value;

    public float Scale() => scale;

    public void Scale(float value) => scale = value;

    public ValueHolder3 Layout() => layout;

    public void Layout(ValueHolder3 value) => layout = value;
}
