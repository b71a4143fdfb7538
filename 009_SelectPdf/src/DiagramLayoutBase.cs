/// <summary>
/// Draws measured text as a reusable form template and caches one template, together with the text
/// drawn into it, per owning document. On each MeasureText call the text is read again. If it
/// differs from the cached text, the template is resized to the effective size and the text is
/// drawn into it again. The template is placed at the given location plus GetLocation and scaled by
/// scaleX and scaleY, and drawnCanvases ensures this happens at most once per canvas. The three
/// branches differ only in which object is used as the cache key.
/// </summary>
internal abstract class DiagramLayoutBase : ReferenceResolver {
    /// <summary>
    /// Every canvas belonging to the same key object receives the same template instance, so
    /// redrawing the template through one canvas affects it for all of them.
    /// </summary>
    private System.Collections.Generic.Dictionary<Document3, CacheEntry2> pageCache = new System.Collections.Generic.Dictionary<Document3, CacheEntry2>();
    /// <summary>
    /// Canvases that already received a placement; this list is never cleared here, so a later call
    /// for the same canvas only refreshes the template.
    /// </summary>
    private System.Collections.Generic.List<PageCanvas> drawnCanvases = new System.Collections.Generic.List<PageCanvas>();
    public DiagramLayoutBase() {
    }
    public DiagramLayoutBase(MeasuredText text)
        : base(text) {
    }
    public DiagramLayoutBase(MeasuredText text, CloneableNode brush)
        : base(text, brush) {
    }
    public DiagramLayoutBase(MeasuredText text, System.Drawing.RectangleF bounds)
        : base(text, bounds) {
    }
    /// <summary>
    /// base.MeasureText always runs first. A target that is neither a PdfPage4 nor a PageElement
    /// draws nothing and does not call the base method.
    /// </summary>
    protected internal override void MeasureText(PageCanvas canvas, System.Drawing.PointF location, float scaleX, float scaleY) {
        System.Drawing.PointF offset;
        if (canvas.GetCurrentTarget() is PdfPage4) {
            base.MeasureText(canvas, location, scaleX, scaleY);
            PdfPage4 page = ReferenceResolver.GetJv(canvas);
            // When the page's document holds a PdfDocument3 in alph, that object is the cache key.
            // Otherwise the page's root content is used as the key.
            if (page.GetDocument().alph is PdfDocument3) {
                PdfDocument3 document = page.GetDocument().alph as PdfDocument3;
                base.MeasureText(canvas, location, scaleX, scaleY);
                ReferenceResolver.GetJv(canvas);
                string text = GetText(canvas);
                if (pageCache.ContainsKey(document)) {
                    CacheEntry2 entry = pageCache[document];
                    // The template is redrawn only when the text changed. The aonl call draws the
                    // text with the current stroke, transform, format and layout into a rectangle
                    // starting at the origin with the effective size.
                    if (entry.GetKey() != text) {
                        pageCache[document] = new CacheEntry2(entry.GetPage(), text);
                        System.Drawing.SizeF size = GetEffectiveSize();
                        entry.GetPage().ResizeTo(size);
                        entry.GetPage().GetOrCreateWriter().aonl(text, GetStrokeOrDefault(), GetTransform(), GetFormatOrDefault(), new System.Drawing.RectangleF(System.Drawing.PointF.Empty, size), GetLayout());
                    }
                    // The placed size is the template's own size times the scale. For example, a
                    // 100×20 template at scaleX 1.5 and scaleY 2 is drawn 150×40 at (location.X +
                    // offset.X, location.Y + offset.Y).
                    if (!drawnCanvases.Contains(canvas)) {
                        offset = GetLocation();
                        float left = location.X + offset.X;
                        offset = GetLocation();
                        System.Drawing.PointF position = new System.Drawing.PointF(left, location.Y + offset.Y);
                        canvas.DrawFormCore(entry.GetPage(), position, new System.Drawing.SizeF(entry.GetPage().GetWidth() * scaleX, entry.GetPage().GetHeight() * scaleY));
                        drawnCanvases.Add(canvas);
                    }
                    // This branch returns whether or not the canvas was already drawn on.
                    return;
                }
                // First use for this key: create the template at the effective size, cache it with
                // the current text, draw the text into it, then place it.
                PdfPage3 template = new PdfPage3(GetEffectiveSize());
                pageCache[document] = new CacheEntry2(template, text);
                template.GetOrCreateWriter().aonl(text, GetStrokeOrDefault(), GetTransform(), GetFormatOrDefault(), new System.Drawing.RectangleF(System.Drawing.PointF.Empty, GetEffectiveSize()), GetLayout());
                offset = GetLocation();
                float newLeft = location.X + offset.X;
                offset = GetLocation();
                System.Drawing.PointF newPosition = new System.Drawing.PointF(newLeft, location.Y + offset.Y);
                canvas.DrawFormCore(template, newPosition, new System.Drawing.SizeF(template.GetWidth() * scaleX, template.GetHeight() * scaleY));
                drawnCanvases.Add(canvas);
                return;
            } else {
                PdfDocument2 root = page.GetRootContent();
                string text = GetText(canvas);
                // Same cache steps as the branch above, keyed by the root content. Here the return
                // sits inside the placement check, but nothing follows either way.
                if (pageCache.ContainsKey(root)) {
                    CacheEntry2 entry = pageCache[root];
                    if (entry.GetKey() != text) {
                        pageCache[root] = new CacheEntry2(entry.GetPage(), text);
                        System.Drawing.SizeF size = GetEffectiveSize();
                        entry.GetPage().ResizeTo(size);
                        entry.GetPage().GetOrCreateWriter().aonl(text, GetStrokeOrDefault(), GetTransform(), GetFormatOrDefault(), new System.Drawing.RectangleF(System.Drawing.PointF.Empty, size), GetLayout());
                    }
                    if (!drawnCanvases.Contains(canvas)) {
                        offset = GetLocation();
                        float left = location.X + offset.X;
                        offset = GetLocation();
                        System.Drawing.PointF position = new System.Drawing.PointF(left, location.Y + offset.Y);
                        canvas.DrawFormCore(entry.GetPage(), position, new System.Drawing.SizeF(entry.GetPage().GetWidth() * scaleX, entry.GetPage().GetHeight() * scaleY));
                        drawnCanvases.Add(canvas);
                        return;
                    }
                } else {
                    PdfPage3 template = new PdfPage3(GetEffectiveSize());
                    pageCache[root] = new CacheEntry2(template, text);
                    template.GetOrCreateWriter().aonl(text, GetStrokeOrDefault(), GetTransform(), GetFormatOrDefault(), new System.Drawing.RectangleF(System.Drawing.PointF.Empty, GetEffectiveSize()), GetLayout());
                    offset = GetLocation();
                    float left = location.X + offset.X;
                    offset = GetLocation();
                    System.Drawing.PointF position = new System.Drawing.PointF(left, location.Y + offset.Y);
                    canvas.DrawFormCore(template, position, new System.Drawing.SizeF(template.GetWidth() * scaleX, template.GetHeight() * scaleY));
                    drawnCanvases.Add(canvas);
                    return;
                }
            }
        } else if (canvas.GetCurrentTarget() is PageElement) {
            base.MeasureText(canvas, location, scaleX, scaleY);
            Document3 host = ReferenceResolver.GetCff(canvas).GetHost();
            string text = GetText(canvas);
            if (pageCache.ContainsKey(host)) {
                CacheEntry2 entry = pageCache[host];
                if (entry.GetKey() != text) {
                    pageCache[host] = new CacheEntry2(entry.GetPage(), text);
                    System.Drawing.SizeF size = GetEffectiveSize();
                    entry.GetPage().ResizeTo(size);
                    entry.GetPage().GetOrCreateWriter().aonl(text, GetStrokeOrDefault(), GetTransform(), GetFormatOrDefault(), new System.Drawing.RectangleF(System.Drawing.PointF.Empty, size), GetLayout());
                }
                if (!drawnCanvases.Contains(canvas)) {
                    offset = GetLocation();
                    float left = location.X + offset.X;
                    offset = GetLocation();
                    System.Drawing.PointF position = new System.Drawing.PointF(left, location.Y + offset.Y);
                    canvas.DrawFormCore(entry.GetPage(), position, new System.Drawing.SizeF(entry.GetPage().GetWidth() * scaleX, entry.GetPage().GetHeight() * scaleY));
                    drawnCanvases.Add(canvas);
                    return;
                }
            } else {
                PdfPage3 template = new PdfPage3(GetEffectiveSize());
                pageCache[host] = new CacheEntry2(template, text);
                template.GetOrCreateWriter().aonl(text, GetStrokeOrDefault(), GetTransform(), GetFormatOrDefault(), new System.Drawing.RectangleF(System.Drawing.PointF.Empty, GetEffectiveSize()), GetLayout());
                offset = GetLocation();
                float left = location.X + offset.X;
                offset = GetLocation();
                System.Drawing.PointF position = new System.Drawing.PointF(left, location.Y + offset.Y);
                canvas.DrawFormCore(template, position, new System.Drawing.SizeF(template.GetWidth() * scaleX, template.GetHeight() * scaleY));
                drawnCanvases.Add(canvas);
            }
        }
    }
}
