/*
 * Turns a default string, font, colour and alignment into a metafile image and places it on a page
 * or canvas. Each render builds a throwaway FormattedRichTextBox, styles the whole text, and
 * renders it at the target size converted from points to pixels. It wraps the result with
 * ImageSource2 and hooks that item's events so they are raised again with this renderer as sender.
 * RenderAtWidth renders once to find the height and then calls Render, which also applies the
 * autoFit clip settings and records measuredWidth. Subscribers live in two delegate fields updated
 * by lock-free compare-and-swap.
 */
using System;
using System.Drawing;

sealed class RichTextRenderer
{
    // Используемый для текста по умолчанию шрифт и цвет 
    MeasuredText font = null;
    // Цвет для текста по умолчанию
    CloneableNode color = null;

    // Текст по умолчанию
    string text = null;

    // Горизонтальное выравнивание
    ParagraphAlignment alignment;
    /// <summary>
    /// Read only by Render: when true, the metafile gets clip bounds with zoom as its clip scale,
    /// plus explicitBounds if that is not empty.
    /// </summary>
    internal bool autoFit = false;
    internal float zoom = 0;

    /// <summary>
    /// Empty means no explicit clip rectangle; RenderAtWidth rewrites it to the measured size
    /// before calling Render.
    /// </summary>
    internal System.Drawing.RectangleF explicitBounds = System.Drawing.RectangleF.Empty;

    /// <summary>
    /// Zero until the first Render call; WriteToDocument never changes it.
    /// </summary>
    float measuredWidth = 0;

    NodeHandler selectionChanged;

    ContentChangedHandler contentChanged;

    //==================================================================================================
    // Методы и свойства класса
    //==================================================================================================

    /// <summary>
    /// Создает новый экземпляр класса со значениями по умолчанию
    /// </summary>
    public RichTextRenderer()
    {
        font = new StandardFontMetrics(Standard14Font.Helvetica, 3f);
        color = ColorBrushCache.GetBlack();
        text = string.Empty;
        alignment = ParagraphAlignment.Left;
    }

    /// <summary>
    /// Создает новый экземпляр класса с заданными текстом, шрифтом и цветом
    /// </summary>
    public RichTextRenderer(string text, MeasuredText font, CloneableNode color)
    {
        // Alignment is not set here, so it keeps the enum's default value; null arguments are
        // stored as given.
        this.text = text;
        this.font = font;
        this.color = color;
    }

    /// <summary>
    /// Возвращает или задает используемый для текста по умолчанию шрифт
    /// </summary>
    public MeasuredText GetFont()
    {
        return font;
    }
    /// <summary>
    /// Возвращает или задает используемый для текста по умолчанию шрифт
    /// </summary>
    public void SetFont(MeasuredText value)
    {
        font = value;
    }

    /// <summary>
    /// Возвращает или задает используемый для текста по умолчанию цвет
    /// </summary>
    public CloneableNode GetFormat()
    {
        return color;
    }
    /// <summary>
    /// Возвращает или задает используемый для текста по умолчанию цвет
    /// </summary>
    public void SetFormat(CloneableNode value)
    {
        color = value;
    }

    /// <summary>
    /// Возвращает ширину последнего выведенного текста
    /// </summary>
    internal float GetMeasuredWidth()
    {
        return measuredWidth;
    }

    /// <summary>
    /// Возвращает или задает текст по умолчанию
    /// </summary>
    public string GetText()
    {
        return text;
    }
    /// <summary>
    /// Возвращает или задает текст по умолчанию
    /// </summary>
    public void SetText(string value)
    {
        text = value;
    }

    /// <summary>
    /// Возвращает или задает горизонтальное выравнивание
    /// </summary>
    public ParagraphAlignment GetAlignment()
    {
        return alignment;
    }
    /// <summary>
    /// Возвращает или задает горизонтальное выравнивание
    /// </summary>
    public void SetAlignment(ParagraphAlignment value)
    {
        alignment = value;
    }

    /// <summary>
    /// Размещает текст на странице
    /// </summary>
    public PlacedItem Render(PdfPage4 div, System.Drawing.RectangleF rect, FlagSet3 ep)
    {
        // A negative height is rejected; a zero height passes.
        if (div == null)
            throw new ArgumentNullException(StringResolver.Decode(-75624197));

        if (rect.Height < 0)
            throw new ArgumentNullException(StringResolver.Decode(-75624202));

        FormattedRichTextBox rtb = new FormattedRichTextBox();

        rtb.SetStyledText(text, font, color);
        
        // Selecting all text makes the alignment below apply to every paragraph, not only the one
        // at the caret.
        rtb.SelectAll();
        rtb.SetAlignment(alignment);
        // Truncated to a whole number: a width of 120.7 gives 120.
        rtb.Width = (int)rect.Width;

        DpiConverter ds = new DpiConverter();
        // The backing metafile is sized in pixels converted from the rect's points.
        var backWidth = ds.Convert(rect.Width, MeasureUnit2.Point, MeasureUnit2.Pixel);
        var backHeight = ds.Convert(rect.Height, MeasureUnit2.Point, MeasureUnit2.Pixel);

        var textMetafile = ImageSource2.Create(RtfImageRenderer.RenderDocumentMetafile(rtb, backWidth, backHeight));

        // Forwards the metafile's events to this renderer's subscribers; the handlers stay
        // attached as long as the metafile lives.
        textMetafile.AddSelected(new ContentChangedHandler(HandleContentChanged));

        textMetafile.AddChanged(new NodeHandler(HandleSelectionChanged));

        if (autoFit)
        {
            // The clip settings are written straight onto the MetafileDrawing fields.
            var cef = (textMetafile as MetafileDrawing);
            cef.hasClipBounds = true;
            cef.clipScale = zoom;

            if (explicitBounds != RectangleF.Empty)
                cef.clipBounds = explicitBounds;
        }

        // Converted from pixels back to points so it is in the same unit as rect; GetMeasuredWidth
        // returns this value.
        measuredWidth = ds.Convert(textMetafile.GetPixelHeight(), MeasureUnit2.Pixel, MeasureUnit2.Point);


        // The metafile is already rendered at this point, so the text box can be disposed before
        // drawing.
        rtb.Dispose();

        // The text is placed at the rect's top-left corner, and the placed item is returned to the
        // caller.
        var line = textMetafile.Draw(div, new System.Drawing.PointF(rect.X, rect.Y), ep);

        return line;
    }

    private void HandleSelectionChanged(object sender, ConnectionContext e)
    {
        if (selectionChanged != null)
            this.selectionChanged(this, e);
    }

    private void HandleContentChanged(object sender, BoundedElement2 e)
    {
        if (contentChanged != null)
            contentChanged(this, e);
    }

    public void WriteToDocument(PageCanvas document, System.Drawing.RectangleF rect)
    {
        if (document == null)
            throw new ArgumentNullException(StringResolver.Decode(-75624317));

        if (rect.Height < 0)
            throw new ArgumentNullException(StringResolver.Decode(-75624202));

        FormattedRichTextBox rtb = new FormattedRichTextBox();

        rtb.SetStyledText(text, font, color);

        rtb.SelectAll();
        rtb.SetAlignment(alignment);
        rtb.Width = (int)rect.Width;

        float backWidth;
        float backHeight;

        DpiConverter gu = new DpiConverter();

        backWidth = gu.Convert(rect.Width, MeasureUnit2.Point, MeasureUnit2.Pixel);
        backHeight = gu.Convert(rect.Height, MeasureUnit2.Point, MeasureUnit2.Pixel);

        var metafile = ImageSource2.Create(RtfImageRenderer.RenderDocumentMetafile(rtb, backWidth, backHeight));

        metafile.AddSelected(new ContentChangedHandler(this.HandleContentChanged));

        metafile.AddChanged(new NodeHandler(this.HandleSelectionChanged));

        rtb.Dispose();
        // Unlike Render, this applies no autoFit clipping, records no measurement and returns
        // nothing.
        metafile.Draw(document, new System.Drawing.PointF(rect.X, rect.Y));
    }
   
    public void AddSelectionChanged(NodeHandler value)
    {
        NodeHandler i1, i2;
        i2 = this.selectionChanged;
        // Lock-free update: read the current delegate, build the combined one, and store it only
        // if the field still holds what was read. If another thread changed it in between,
        // CompareExchange returns the newer value and the loop retries with it, so no concurrent
        // subscription is lost.
        do
        {
            i1 = i2;
            NodeHandler i3 = (NodeHandler)Delegate.Combine(i1, value);
            i2 = System.Threading.Interlocked.CompareExchange(ref this.selectionChanged, i3, i1);
        } while (i2 != i1);
    }

    public void RemoveSelectionChanged(NodeHandler value)
    {
        NodeHandler i1, i2;
        i2 = this.selectionChanged;
        do
        {
            i1 = i2;
            // Same retry loop; removing a handler that was never added leaves the invocation list
            // unchanged.
            NodeHandler i3 = (NodeHandler)Delegate.Remove(i1, value);
            i2 = System.Threading.Interlocked.CompareExchange(ref this.selectionChanged, i3, i1);
        } while (i2 != i1);
    }

    public void AddContentChanged(ContentChangedHandler value)
    {
        ContentChangedHandler i1, i2;
        i2 = this.contentChanged;
        do
        {
            i1 = i2;
            ContentChangedHandler i3 = (ContentChangedHandler)Delegate.Combine(i1, value);
            i2 = System.Threading.Interlocked.CompareExchange(ref this.contentChanged, i3, i1);
        } while (i2 != i1);
    }

    public void RemoveContentChanged(ContentChangedHandler value)
    {
        ContentChangedHandler i1, i2;
        i2 = this.contentChanged;
        do
        {
            i1 = i2;
            ContentChangedHandler i3 = (ContentChangedHandler)Delegate.Remove(i1, value);
            i2 = System.Threading.Interlocked.CompareExchange(ref this.contentChanged, i3, i1);
        } while (i2 != i1);
    }

    internal void OnSelectionChanged(ConnectionContext kanva)
    {
        if (this.selectionChanged == null)
            return;
        // Raised with this renderer as sender; nothing happens when there are no subscribers.
        this.selectionChanged(this, kanva);
    }

    internal void OnContentChanged(BoundedElement2 kanva)
    {
        if (this.contentChanged == null)
            return;
        this.contentChanged(this, kanva);
    }

    internal bool HasSelectionHandlers()
    {
        return this.selectionChanged != null;
    }

    internal bool HasContentHandlers()
    {
        return this.contentChanged != null;
    }

    public PlacedItem RenderAtWidth(PdfPage4 div, System.Drawing.PointF point, float width, FlagSet3 ep)
    {
        if (div == null)
            throw new ArgumentNullException(StringResolver.Decode(-75624290));

        DpiConverter du = new DpiConverter();
        // The width goes from points into the converter's base unit for RenderToImage, then back
        // to points for the rect.
        width = du.ToBase(width, MeasureUnit2.Point);

        FormattedRichTextBox rtb = new FormattedRichTextBox();

        rtb.SetStyledText(text, font, color);

        rtb.SelectAll();
        rtb.SetAlignment(alignment);

        // The text is rendered here only to learn its height; Render then renders it again at that
        // size.
        System.Drawing.Image mf = RtfImageRenderer.RenderToImage(rtb.Rtf, width, -1f, ImageFormatKind.Metafile);
        // Example: a point of (10, 20) gives a rect at (10, 20) with the requested width and the
        // image height converted to points.
        System.Drawing.RectangleF rect = new System.Drawing.RectangleF(point, new System.Drawing.SizeF(du.FromBase(width, MeasureUnit2.Point), du.FromBase(mf.Height, MeasureUnit2.Point)));

        rtb.Dispose();
        mf.Dispose();

        if (explicitBounds != RectangleF.Empty)
            explicitBounds = new RectangleF(explicitBounds.X, explicitBounds.Y, rect.Width, rect.Height - explicitBounds.Y);

        return Render(div, rect, ep);
    }

    public void WriteAt(PageCanvas document, System.Drawing.PointF point, float width, float height)
    {
        // Point and size are wrapped into one rectangle, so all argument checks come from
        // WriteToDocument.
        System.Drawing.RectangleF rect = new RectangleF(point, new SizeF(width, height));
        WriteToDocument(document, rect);
    }

    public PlacedItem RenderAtSize(PdfPage4 div, System.Drawing.PointF point, float width, float height, FlagSet3 ep)
    {
        // Same wrapping for Render, with width and height taken as points.
        System.Drawing.RectangleF rect = new System.Drawing.RectangleF(point, new SizeF(width, height));
        return Render(div, rect, ep);
    }

}
