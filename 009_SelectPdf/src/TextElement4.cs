/*
 * Holds the layout state of one positioned run of text: its glyph data, placement, font size and
 * descent, brushes, flags and a transform. Nearly every member is a plain get/set pair. The
 * constructor starts size at 1000, descent at 0 and scale at identity. SetDescent keeps the stored
 * descent at or below zero. CreateSegment combines leading, size, descent and the scale transform
 * into a transformed rectangle, which it also caches in the segment field.
 */
using System;
using System.Drawing;

internal sealed class TextElement4 : AnnotationRecord
{
    /// <summary>
    /// Zero or negative whenever it is set through SetDescent, which the constructor also uses.
    /// </summary>
    private double descent;
    private bool isActive;
    private int index;
    private GlyphInfo2 text;
    private string title;
    private string name;
    private FontStyle style;
    private bool isHidden;
    private bool isSelected;
    private double width;
    private double height;
    private double x;
    private double y;
    private double spacing;
    private double leading;
    /// <summary>
    /// CreateSegment divides this by 1000, so with zero descent the default of 1000 yields a
    /// segment height of 1.
    /// </summary>
    private double size;
    private Brush fillBrush;
    private Brush strokeBrush;
    private Brush shadowBrush;
    private bool isFilled;
    private bool isOutlined;
    /// <summary>
    /// Multiplied with the caller's transform in CreateSegment. The constructor sets it to identity
    /// so that, before any SetScale call, only the caller's transform has effect.
    /// </summary>
    private AffineTransform scale;
    /// <summary>
    /// Defaults to zero width and height, not to Extent.GetUnset(), until SetBounds is called.
    /// </summary>
    private Extent bounds;
    /// <summary>
    /// Holds the last rectangle computed by CreateSegment, or whatever SetSegment stored. It keeps
    /// its default value until one of them runs.
    /// </summary>
    private DoubleRect segment;
    private int slot;
    private ShapeCollection3 container;
    private double offset;
    private bool isReversed;
    private int rank;

    public TextElement4()
    {
        this.SetSize(1000.0);
        // Goes through SetDescent so the sign rule applies from the start.
        this.SetDescent(0.0);
        this.SetScale(AffineTransform.Identity());
    }

    internal bool GetIsActive()
    {
        return this.isActive;
    }

    internal void SetIsActive(bool a)
    {
        this.isActive = a;
    }

    public int GetIndex()
    {
        return this.index;
    }

    public void SetIndex(int a)
    {
        this.index = a;
    }

    public GlyphInfo2 GetText()
    {
        return this.text;
    }

    public void SetText(GlyphInfo2 a)
    {
        this.text = a;
    }

    public string GetTitle()
    {
        return this.title;
    }

    public void SetTitle(string a)
    {
        this.title = a;
    }

    public string GetName()
    {
        return this.name;
    }

    public void SetName(string a)
    {
        this.name = a;
    }

    public FontStyle GetStyle2()
    {
        return this.style;
    }

    public void SetStyle(FontStyle a)
    {
        this.style = a;
    }

    public bool GetIsHidden()
    {
        return this.isHidden;
    }

    public void SetIsHidden(bool a)
    {
        this.isHidden = a;
    }

    public bool GetIsSelected()
    {
        return this.isSelected;
    }

    public void SetIsSelected(bool a)
    {
        this.isSelected = a;
    }

    public double GetWidth()
    {
        return this.width;
    }

    public void SetWidth(double a)
    {
        this.width = a;
    }

    public double GetHeight()
    {
        return this.height;
    }

    public void SetHeight(double a)
    {
        this.height = a;
    }

    public double GetX()
    {
        return this.x;
    }

    public void SetX(double a)
    {
        this.x = a;
    }

    public double GetY()
    {
        return this.y;
    }

    public void SetY(double a)
    {
        this.y = a;
    }

    public double GetSpacing()
    {
        return this.spacing;
    }

    public void SetSpacing(double a)
    {
        this.spacing = a;
    }

    public double GetLeading()
    {
        return this.leading;
    }

    public void SetLeading(double a)
    {
        this.leading = a;
    }

    public double GetSize()
    {
        return this.size;
    }

    public void SetSize(double a)
    {
        this.size = a;
    }

    public double GetDescent()
    {
        return this.descent;
    }

    public void SetDescent(double a)
    {
        // Positive input is negated, so SetDescent(5) stores -5, while SetDescent(-5) and
        // SetDescent(0) are stored as given. GetDescent therefore never returns a positive value
        // set this way.
        if (a > 0.0)
        {
            this.descent = -a;
            return;
        }
        this.descent = a;
    }

    public Brush GetFillBrush()
    {
        return this.fillBrush;
    }

    public void SetFillBrush(Brush a)
    {
        this.fillBrush = a;
    }

    public Brush GetStrokeBrush()
    {
        return this.strokeBrush;
    }

    public void SetStrokeBrush(Brush a)
    {
        this.strokeBrush = a;
    }

    public Brush GetShadowBrush()
    {
        return this.shadowBrush;
    }

    public void SetShadowBrush(Brush a)
    {
        this.shadowBrush = a;
    }

    public bool GetIsFilled()
    {
        return this.isFilled;
    }

    public void SetIsFilled(bool a)
    {
        this.isFilled = a;
    }

    public bool GetIsOutlined()
    {
        return this.isOutlined;
    }

    public void SetIsOutlined(bool a)
    {
        this.isOutlined = a;
    }

    public AffineTransform GetScale2()
    {
        return this.scale;
    }

    public void SetScale(AffineTransform a)
    {
        this.scale = a;
    }

    public Extent GetBounds()
    {
        return this.bounds;
    }

    public void SetBounds(Extent a)
    {
        this.bounds = a;
    }

    public DoubleRect GetSegment()
    {
        return this.segment;
    }

    public void SetSegment(DoubleRect a)
    {
        this.segment = a;
    }

    public bool IsSingleSpace()
    {
        // True only when the glyph data reports exactly one entry and that entry is 0x20, the
        // space character code. A count of zero or of several returns false without reading the
        // array.
        if (this.GetText().anag() == 1)
        {
            return this.GetText().anah()[0] == 0x20;
        }
        return false;
    }

    public int GetSlot()
    {
        return this.slot;
    }

    public void SetSlot(int a)
    {
        this.slot = a;
    }

    public ShapeCollection3 GetContainer()
    {
        return this.container;
    }

    public void SetContainer(ShapeCollection3 a)
    {
        this.container = a;
    }

    public bool IsDisabled()
    {
        // Always false for this element.
        return false;
    }

    public double GetOffset()
    {
        return this.offset;
    }

    public void SetOffset(double a)
    {
        this.offset = a;
    }

    public bool GetIsReversed()
    {
        return this.isReversed;
    }

    public void SetIsReversed(bool a)
    {
        this.isReversed = a;
    }

    public int GetRank()
    {
        return this.rank;
    }

    public void SetRank(int a)
    {
        this.rank = a;
    }

    public DoubleRect CreateSegment(AffineTransform a)
    {
        // Builds a rectangle at the origin that is leading wide and (size - 2 × descent) / 1000
        // tall, but never less than 1 tall. It then maps that rectangle through this element's
        // scale multiplied by the given transform. Because descent is never positive, subtracting
        // twice its value adds height. For example, size 1000 with descent -200 gives 1400 / 1000
        // = 1.4, and size 500 with descent 0 gives 0.5, which is raised to 1. A negative leading
        // makes the Extent constructor throw ArgumentException.
        this.SetSegment(GeometryUtil.TransformBounds(new DoubleRect(new PointD(0.0, 0.0), new Extent(this.GetLeading(), Math.Max(1.0, (this.GetSize() - (2.0 * this.GetDescent())) / 1000.0))), this.GetScale2() * a));
        return this.GetSegment();
    }

    /// <summary>
    /// Creates a text string that describes the text element.
    /// </summary>
    /// <returns>Returns a string that represents the current text element.</returns>
    public override string ToString()
    {
        // Returns null when no title has been set.
        return this.GetTitle();
    }
}
