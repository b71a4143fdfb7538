/*
 * Renders an element's text into a separate page form and keeps that form per canvas, together
 * with the text it was drawn from. The first call for a canvas creates a page of the effective
 * size, applies any text style, draws the text and places the form on the canvas, scaled. Later
 * calls for that canvas redraw into the existing page only when the text has changed. The text
 * style is applied only when a page is first created.
 */
using System.Collections.Generic;
using System.Drawing;

// text element that renders its text once per canvas into a reusable page form
internal abstract class CachedTextElement : ReferenceResolver
{
    #region Private members

    private ValueHolder3 textStyle;
    /// <summary>
    /// One entry per canvas, holding the page form and the text last drawn into it.
    /// </summary>
    private Dictionary<PageCanvas, CacheEntry2> cache = new Dictionary<PageCanvas, CacheEntry2>();

    #endregion

    #region Constructors

    // constructor
    public CachedTextElement()
    {
    }

    // constructor
    public CachedTextElement(MeasuredText font)
        : base(font)
    {
    }

    // constructor
    public CachedTextElement(MeasuredText font, CloneableNode brush)
        : base(font, brush)
    {
    }

    // constructor
    public CachedTextElement(MeasuredText font, RectangleF bounds)
        : base(font, bounds)
    {
    }

    #endregion

    #region Methods

    // returns the text style
    public ValueHolder3 GetTextStyle()
    {
        return this.textStyle;
    }

    // sets the text style
    public void SetTextStyle(ValueHolder3 value)
    {
        this.textStyle = value;
    }

    // renders the text into a cached form and places the form on the canvas
    protected internal override void MeasureText(PageCanvas canvas, PointF location, float scaleX, float scaleY)
    {
        base.MeasureText(canvas, location, scaleX, scaleY);
        string text = this.GetText(canvas);
        if (this.cache.ContainsKey(canvas))
        {
            CacheEntry2 entry = this.cache[canvas];
            // A changed text resizes the same page and draws into it again. When the text is
            // unchanged, only the base class call above has any effect.
            if (entry.GetKey() != text)
            {
                SizeF size = this.GetEffectiveSize();
                entry.GetPage().ResizeTo(size);
                entry.GetPage().GetOrCreateWriter().DrawString(text, this.GetStrokeOrDefault(), this.GetTransform(), this.GetFormatOrDefault(), new RectangleF(PointF.Empty, size), this.GetLayout());
                this.cache[canvas] = new CacheEntry2(entry.GetPage(), text);
                return;
            }
        }
        else
        {
            PdfPage3 page = new PdfPage3(this.GetEffectiveSize());
            // The style is set only on a newly created page, so a style set after the first render
            // does not reach forms already cached.
            if (this.GetTextStyle() != null)
            {
                page.GetOrCreateWriter().SetCurrentElement(this.GetTextStyle());
            }

            this.cache[canvas] = new CacheEntry2(page, text);
            page.GetOrCreateWriter().DrawString(text, this.GetStrokeOrDefault(), this.GetTransform(), this.GetFormatOrDefault(), new RectangleF(PointF.Empty, this.GetEffectiveSize()), this.GetLayout());
            // The form is placed at the given location plus the element's own location, with its
            // width and height multiplied by the scale factors.
            PointF position = new PointF(location.X + this.GetLocation().X, location.Y + this.GetLocation().Y);
            canvas.DrawFormCore(page, position, new SizeF(page.GetWidth() * scaleX, page.GetHeight() * scaleY));
        }
    }

    #endregion
}
