/*
 * Holds the layout settings of a rectangular text box for subclasses of TextElement3. These
 * settings are size, margins, text, font, border color, alignments, wrap and rotation. WriteTo
 * passes them to an XmlDocumentWriter in a fixed order. RotatedSize and RotationDegrees turn the
 * quarter-turn rotation into swapped dimensions and a degree count for layout.
 */
using System.Drawing;


internal abstract class TextElement6 : TextElement3
{
    private DeviceColor border;

    private Rotation rotation;

    private bool wrap;

    private float width;

    private float height;

    internal LayoutContainer content;

    private string text = string.Empty;

    /// <summary>
    /// Defaults are 10-point regular Helvetica from the standard 14 fonts, centred horizontally and
    /// vertically, with empty text and a new ActionSet for margins.
    /// </summary>
    private MeasuredText font = new StandardFontMetrics(Standard14Font.Helvetica, 10f, FontStyle2.Regular);

    private HorizontalAlign3 horizontalAlignment = HorizontalAlign3.Center;

    private VerticalAlign verticalAlignment = VerticalAlign.Middle;

    private ActionSet margins = new ActionSet();

    protected TextElement6()
    {
    }

    public void Width(float value)
    {
        width = value;
    }

    public float Width()
    {
        return width;
    }

    public void Height(float value)
    {
        height = value;
    }

    public float Height()
    {
        return height;
    }

    public ActionSet Margins()
    {
        return margins;
    }

    /// <summary>
    /// Null is ignored, so Margins never returns null; Text behaves the same way and starts empty.
    /// </summary>
    public void Margins(ActionSet value)
    {
        if (value != null)
        {
            margins = value;
        }
    }

    public string Text()
    {
        return text;
    }

    public void Text(string value)
    {
        if (value != null)
        {
            text = value;
        }
    }

    public bool Wrap()
    {
        return wrap;
    }

    public void Wrap(bool value)
    {
        wrap = value;
    }

    public MeasuredText Font()
    {
        return font;
    }

    public void Font(MeasuredText value)
    {
        font = value;
    }

    public DeviceColor Border()
    {
        return border;
    }

    /// <summary>
    /// An empty color is ignored rather than stored, so once a border color is set it cannot be
    /// cleared through this setter.
    /// </summary>
    public void Border(DeviceColor value)
    {
        if (value != DeviceColor.GetEmpty())
        {
            border = value;
        }
    }

    public HorizontalAlign3 HorizontalAlignment()
    {
        return horizontalAlignment;
    }

    public void HorizontalAlignment(HorizontalAlign3 value)
    {
        horizontalAlignment = value;
    }

    public VerticalAlign VerticalAlignment()
    {
        return verticalAlignment;
    }

    public void VerticalAlignment(VerticalAlign value)
    {
        verticalAlignment = value;
    }

    public Rotation Rotation()
    {
        return rotation;
    }

    public void Rotation(Rotation value)
    {
        rotation = value;
    }

    /// <summary>
    /// Font and border go first, then the block format from GetFormat, then the text run only when
    /// the text is non-empty, and alignment last.
    /// </summary>
    internal void WriteTo(XmlDocumentWriter writer)
    {
        MeasuredText currentFont = Font();
        writer.WriteFont(currentFont, Border());
        writer.WriteBlockFormat(GetFormat());
        if (Text() != null && Text() != string.Empty)
        {
            writer.WriteTextRun(Text());
        }
        writer.WriteAlignment(VerticalAlignment(), HorizontalAlignment());
    }

    /// <summary>
    /// Quarter turns swap the sides: a 100 by 20 box rotated 90 or 270 reports 20 by 100, while 0
    /// and 180 keep 100 by 20.
    /// </summary>
    internal SizeF RotatedSize()
    {
        if (Rotation() == global::Rotation.RotateAngle270 || Rotation() == global::Rotation.RotateAngle90)
        {
            return new SizeF(Height(), Width());
        }
        return new SizeF(Width(), Height());
    }

    /// <summary>
    /// Returns 0 for RotateAngle0 and for any value the switch does not list.
    /// </summary>
    internal int RotationDegrees()
    {
        int result = 0;
        if (Rotation() != global::Rotation.RotateAngle0)
        {
            switch (Rotation())
            {
                case global::Rotation.RotateAngle180:
                    result = 180;
                    break;
                case global::Rotation.RotateAngle270:
                    result = 270;
                    break;
                case global::Rotation.RotateAngle90:
                    result = 90;
                    break;
            }
        }
        return result;
    }
}
