/*
 * Holds text layout options as plain fields behind getter/setter pairs, with no validation or
 * coupling between them. The brush holder starts as a black DeviceColor; every other field starts
 * at its default, so flags are false, numbers 0 and enums their zero value.
 */
using System.Drawing;

internal sealed class TextLayoutSettings
{
    private bool _visible;

    private float _offset;

    private float _spacing;

    private LineStyle _borderStyle;

    private Visibility _textStyle;

    private Layout _layout;

    /// <summary>
    /// This is the only field with a non-default start value; SetBrushHolder replaces the whole
    /// holder object, and a null value is stored as given.
    /// </summary>
    private DeviceColor _brushHolder = new DeviceColor(Color.Black);

    public TextLayoutSettings()
    {
    }

    public Layout Layout()
    {
        return _layout;
    }

    public void SetLayout(Layout value)
    {
        _layout = value;
    }

    public bool IsVisible()
    {
        return _visible;
    }

    public void SetVisible(bool value)
    {
        _visible = value;
    }

    public DeviceColor BrushHolder()
    {
        return _brushHolder;
    }

    public void SetBrushHolder(DeviceColor value)
    {
        _brushHolder = value;
    }

    public Visibility TextStyle()
    {
        return _textStyle;
    }

    public void SetTextStyle(Visibility value)
    {
        _textStyle = value;
    }

    public float Offset()
    {
        return _offset;
    }

    public void SetOffset(float value)
    {
        _offset = value;
    }

    public float Spacing()
    {
        return _spacing;
    }

    public void SetSpacing(float value)
    {
        _spacing = value;
    }

    public LineStyle BorderStyle()
    {
        return _borderStyle;
    }

    public void SetBorderStyle(LineStyle value)
    {
        _borderStyle = value;
    }
}
