/*
 * Holds the settings that a piece of drawn content is rendered with: margins, scale factors,
 * spacing, offset, brushes, start and end markers, a transform matrix and assorted flags and
 * counts. Each value sits in a private field behind a Get/Set pair, and the setters only store
 * what they are given, except SetOffset, which turns positive input negative. The constructor
 * fills in spacing, offset and an identity transform. All other fields keep their language
 * defaults until set, so scales, margins and opacity start at 0, and brushes and strings start at
 * null.
 */
using System.Drawing;

/// <summary>
/// Reference-type values such as brushes, markers' owners and the formatter are kept as the very
/// object the caller passed, and the getters hand back that same object, so changes made to it
/// elsewhere show up here too.
/// </summary>
internal sealed class RenderSettings2
{
    private ushort priority;

    private GlyphInfo2 layout;

    private ItemList3 style;

    private double opacity;

    private FontStyle fontStyle;

    private PointD startMarker;

    private PointD endMarker;

    private string label;

    private double offset = 0;

    private int columnCount;

    private string title;

    private string subtitle;

    private bool isVisible;

    private bool isEnabled;

    /// <summary>
    /// The constructor does not set this field, so it stays 0 until SetScaleX is called; scaleY,
    /// zoomLevel and opacity behave the same way.
    /// </summary>
    private double scaleX;

    private double scaleY;

    private double marginLeft;

    private double marginTop;

    private double marginRight;

    private double marginBottom;

    /// <summary>
    /// The constructor gives this field 1000, which makes it the only numeric setting that starts
    /// non-zero.
    /// </summary>
    private double spacing;

    private Brush foregroundBrush;

    private Brush borderBrush;

    private Brush backgroundBrush;

    private bool isSelected;

    private bool isLocked;

    /// <summary>
    /// The constructor sets this to the identity matrix, so a read before any SetAlignment call
    /// gets that transform rather than null.
    /// </summary>
    private AffineMatrix2 alignment;

    private Extent theme;

    private DoubleRect animation;

    private int rowCount;

    private PathCollection formatter;

    private double zoomLevel;

    /// <summary>
    /// The three calls touch separate fields, so their order does not matter; SetOffset(0) stores 0
    /// because only positive values are negated.
    /// </summary>
    public RenderSettings2()
    {
        SetSpacing(1000);
        SetOffset(0);
        SetAlignment(AffineMatrix2.Identity());
    }

    internal ushort GetPriority()
    {
        return priority;
    }

    internal void SetPriority(ushort value)
    {
        priority = value;
    }

    public GlyphInfo2 GetLayout()
    {
        return layout;
    }

    public void SetLayout(GlyphInfo2 value)
    {
        layout = value;
    }

    public ItemList3 GetStyle()
    {
        return style;
    }

    public void SetStyle(ItemList3 value)
    {
        style = value;
    }

    public double GetOpacity()
    {
        return opacity;
    }

    public void SetOpacity(double value)
    {
        opacity = value;
    }

    public PointD GetStartMarker()
    {
        return startMarker;
    }

    public void SetStartMarker(PointD value)
    {
        startMarker = value;
    }

    public PointD GetEndMarker()
    {
        return endMarker;
    }

    public void SetEndMarker(PointD value)
    {
        endMarker = value;
    }

    public string GetLabel()
    {
        return label;
    }

    public void SetLabel(string value)
    {
        label = value;
    }

    public int GetColumnCount()
    {
        return columnCount;
    }

    public void SetColumnCount(int value)
    {
        columnCount = value;
    }

    public string GetTitle()
    {
        return title;
    }

    public void SetTitle(string value)
    {
        title = value;
    }

    public string GetSubtitle()
    {
        return subtitle;
    }

    public void SetSubtitle(string value)
    {
        subtitle = value;
    }

    public FontStyle GetFontStyle()
    {
        return fontStyle;
    }

    public void SetFontStyle(FontStyle value)
    {
        fontStyle = value;
    }

    public bool GetIsVisible()
    {
        return isVisible;
    }

    public void SetIsVisible(bool value)
    {
        isVisible = value;
    }

    public bool GetIsEnabled()
    {
        return isEnabled;
    }

    public void SetIsEnabled(bool value)
    {
        isEnabled = value;
    }

    public double GetScaleX()
    {
        return scaleX;
    }

    public void SetScaleX(double value)
    {
        scaleX = value;
    }

    public double GetScaleY()
    {
        return scaleY;
    }

    public void SetScaleY(double value)
    {
        scaleY = value;
    }

    public double GetMarginLeft()
    {
        return marginLeft;
    }

    public void SetMarginLeft(double value)
    {
        marginLeft = value;
    }

    public double GetMarginTop()
    {
        return marginTop;
    }

    public void SetMarginTop(double value)
    {
        marginTop = value;
    }

    public double GetMarginRight()
    {
        return marginRight;
    }

    public void SetMarginRight(double value)
    {
        marginRight = value;
    }

    public double GetMarginBottom()
    {
        return marginBottom;
    }

    public void SetMarginBottom(double value)
    {
        marginBottom = value;
    }

    public double GetSpacing()
    {
        return spacing;
    }

    public void SetSpacing(double value)
    {
        spacing = value;
    }

    public double GetOffset()
    {
        return offset;
    }

    /// <summary>
    /// Keeps the stored offset at zero or below: a positive value is negated and any other value is
    /// kept as given. So SetOffset(12) and SetOffset(-12) both store -12, SetOffset(-3) stores -3,
    /// and GetOffset never returns a positive number.
    /// </summary>
    public void SetOffset(double value)
    {
        offset = (value > 0) ? (-value) : value;
    }

    public Brush GetForegroundBrush()
    {
        return foregroundBrush;
    }

    public void SetForegroundBrush(Brush value)
    {
        foregroundBrush = value;
    }

    public Brush GetBackgroundBrush()
    {
        return backgroundBrush;
    }

    public void SetBackgroundBrush(Brush value)
    {
        backgroundBrush = value;
    }

    internal Brush GetBorderBrush()
    {
        return borderBrush;
    }

    internal void SetBorderBrush(Brush value)
    {
        borderBrush = value;
    }

    public bool GetIsSelected()
    {
        return isSelected;
    }

    public void SetIsSelected(bool value)
    {
        isSelected = value;
    }

    public bool GetIsLocked()
    {
        return isLocked;
    }

    public void SetIsLocked(bool value)
    {
        isLocked = value;
    }

    public AffineMatrix2 GetAlignment()
    {
        return alignment;
    }

    public void SetAlignment(AffineMatrix2 value)
    {
        alignment = value;
    }

    public Extent GetTheme()
    {
        return theme;
    }

    public void SetTheme(Extent value)
    {
        theme = value;
    }

    public DoubleRect GetAnimation()
    {
        return animation;
    }

    public void SetAnimation(DoubleRect value)
    {
        animation = value;
    }

    public int GetRowCount()
    {
        return rowCount;
    }

    public void SetRowCount(int value)
    {
        rowCount = value;
    }

    public PathCollection GetFormatter()
    {
        return formatter;
    }

    public void SetFormatter(PathCollection value)
    {
        formatter = value;
    }

    /// <summary>
    /// Always false; none of the setters checks it, so every setting can be changed at any time.
    /// </summary>
    public bool IsReadOnly()
    {
        return false;
    }

    public double GetZoomLevel()
    {
        return zoomLevel;
    }

    public void SetZoomLevel(double value)
    {
        zoomLevel = value;
    }

    /// <summary>
    /// Returns the title as it stands, which is null until SetTitle has been called with a value.
    /// </summary>
    public override string ToString()
    {
        return GetTitle();
    }
}
