/*
 * Holds the appearance and placement state shared by drawable elements: foreground, background and
 * border colors, line width, margin, location, size, bounds, a border Quad, scale, text and
 * caption. Both constructors run Init, so every instance starts with the same defaults before the
 * string constructor stores its text. GetSize returns the stored Size unless it is SizeF.Empty and
 * otherwise asks the virtual GetNaturalSize, which is zero in this class. Subclasses can supply a
 * real natural size and override IsValid, which accepts every media type here.
 */
using System.Drawing;

#pragma warning disable 1591

internal class DrawableElement
{
    /// <summary>
    /// Bounds and Size are fields that subclasses can reach directly as well as through their
    /// accessors, so assigning the field and calling the setter have the same effect.
    /// </summary>
    protected internal RectangleF Bounds;
    private DeviceColor backgroundBrush;
    private DeviceColor foregroundBrush;
    private DeviceColor borderBrush;
    private float lineWidth;
    private float margin;
    private PointF location;
    protected internal SizeF Size;
    private Quad border;
    protected float scale;
    /// <summary>
    /// Text and caption start empty rather than null; the setters store whatever they are given,
    /// null included.
    /// </summary>
    private string text = string.Empty;
    private string caption = string.Empty;

	#region Public methods

    public DrawableElement()
    {
        Init();
    }

    public DrawableElement(string text)
        : this()
    {
        SetText(text);
    }

    public DeviceColor GetBackgroundBrush()
    {
        return backgroundBrush;
    }

    public void SetBackgroundBrush(DeviceColor value)
    {
        backgroundBrush = value;
    }

    public DeviceColor GetForegroundBrush()
    {
        return foregroundBrush;
    }

    public void SetForegroundBrush(DeviceColor value)
    {
        foregroundBrush = value;
    }

    public DeviceColor GetBorderBrush()
    {
        return borderBrush;
    }

    public void SetBorderBrush(DeviceColor value)
    {
        borderBrush = value;
    }

    public float GetLineWidth()
    {
        return lineWidth;
    }

    public void SetLineWidth(float value)
    {
        lineWidth = value;
    }

    public string GetText()
    {
        return text;
    }

    public void SetText(string value)
    {
        text = value;
    }

    public PointF GetLocation()
    {
        return location;
    }

    public void SetLocation(PointF value)
    {
        location = value;
    }

    public Quad GetBorder()
    {
        return border;
    }

    public void SetBorder(Quad value)
    {
        border = value;
    }

    public float GetScale()
    {
        return scale;
    }

    public void SetScale(float value)
    {
        scale = value;
    }

    public SizeF GetSize()
    {
        // A stored size of exactly 0 by 0 counts as unset, so SetSize(SizeF.Empty) restores the
        // natural size and a zero size cannot be forced.
        if (Size != SizeF.Empty)
            return Size;
        return GetNaturalSize();
    }

    public void SetSize(SizeF value)
    {
        Size = value;
    }

    public RectangleF GetBounds()
    {
        return Bounds;
    }

    public void SetBounds(RectangleF value)
    {
        Bounds = value;
    }
	#endregion

	#region Protected methods
    internal string GetCaption()
    {
        return caption;
    }

    internal void SetCaption(string value)
    {
        caption = value;
    }

    protected internal virtual bool IsValid(string mediaType)
    {
        return true;
    }

    protected internal virtual SizeF GetNaturalSize()
    {
        return new SizeF(0f, 0f);
    }

    /// <summary>
    /// Runs before any setter, so values set later override these defaults.
    /// </summary>
    private void Init()
    {
        foregroundBrush = new DeviceColor(Color.Black);
        backgroundBrush = new DeviceColor(Color.White);
        borderBrush = new DeviceColor(Color.Black);
        lineWidth = 0.864f;
        margin = 2.592f;
        Quad quad = new Quad();
        quad.SetAll(0f);
        border = quad;
        scale = 80f;
    }

    #endregion
}
