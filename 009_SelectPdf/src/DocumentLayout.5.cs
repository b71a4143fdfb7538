/*
 * Spreads rendered content over fixed-size pages and draws content blocks, image and mask pairs
 * and metafile sources onto the current page. Paginate walks the document's shape items in key
 * order. It keeps a running shift that pushes content down each time a break inserts blank space,
 * and it produces both the break positions and one ColumnSlot per page recording that page's
 * usable height and the boxes repeated at its top. MeasureHeights supplies the content, header and
 * footer heights that pagination needs, measuring the body while header and footer are hidden. The
 * public DrawLayout and image-pair overloads validate their arguments and funnel down to
 * DrawLayoutAt, DrawBitmapPairSizedStyled or DrawImagePair, filling in an empty size, an empty
 * clip or a null context along the way.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;

internal sealed partial class DocumentLayout : IGraphicsContext, ITextRenderer2
{

    /// <summary>
    /// Reports three heights through out parameters, all zero when container is null. A plain
    /// container yields only a content height from its renderer. A PdfPage2 also yields the
    /// bounding heights of its header and footer, each zero when that part is absent.
    /// </summary>
    private void MeasureHeights(ILayoutMetrics container, RenderContext2 context, out double contentHeight, out double headerHeight, out double footerHeight)
    {
        contentHeight = 0; headerHeight = 0; footerHeight = 0;
        if (container == null) { return; }
        // Anything other than a PdfPage2 has no header or footer to account for, so its whole
        // measured height counts as content.
        if (!(container is PdfPage2)) { contentHeight = container.GetRenderer().GetScaleFactorStyled(0, context); headerHeight = 0; footerHeight = 0; return; }
        PdfPage2 page = container as PdfPage2;
        // The current visibility flags are saved so the finally block can restore them.
        bool headerVisible = page.GetHeaderVisible(), footerVisible = page.GetFooterVisible();
        try
        {
            // Header and footer are hidden while the renderer measures, so contentHeight excludes
            // them; their own heights are read separately from their bounds below.
            page.SetHeaderVisible(false);
            page.SetFooterVisible(false);
            contentHeight = page.GetRenderer().GetScaleFactorStyled(0, context);
            headerHeight = page.GetHeader() == null ? 0 : page.GetHeader().GetBounds().Height;
            footerHeight = page.GetFooter() == null ? 0 : page.GetFooter().GetBounds().Height;
        }
        finally
        {
            // Restoring inside finally means the page keeps its original header and footer
            // visibility even when measuring throws.
            page.SetHeaderVisible(headerVisible);
            page.SetFooterVisible(footerVisible);
        }
    }

    /// <summary>
    /// Builds the styled drawing element for a metafile source once and stores it on the source's
    /// encoder. When the encoder already holds an element, nothing is rebuilt. A null source is
    /// ignored.
    /// </summary>
    private void RenderMetafile(ImageSource source, RenderContext2 context, RectangleF clip)
    {
        if (source == null) { return; }
        Metafile metafile = source.GetMetafile();
        // A source without a metafile is an error here, not a no-op.
        if (metafile == null) { throw new Exception(StringResolver.Decode(-75894440)); }
        // The source must be a SourceWrapper, because its inner encoder is where the created
        // element is kept.
        FrameImageEncoder encoder = (source as SourceWrapper).GetInnerVp();
        SizeF size = GetMetafileSize(metafile);
        DrawingElement element = null;
        // HasColorProfile and SetColorProfile serve as the check and store for the created
        // element, so repeated calls reuse the first one.
        if (!encoder.HasColorProfile()) { element = CreateStyledImageObject(metafile, size, context); encoder.SetColorProfile(element); }
    }

    /// <summary>
    /// Draws the source's metafile with the render options' subset flag raised for the duration of
    /// the DrawMetafile call and lowered afterwards.
    /// </summary>
    private void PaintMetafile(ImageSource source, RenderContext2 context, RectangleF clip)
    {
        if (source == null) { return; }
        Metafile metafile = source.GetMetafile();
        if (metafile == null) { throw new Exception(StringResolver.Decode(-75894440)); }
        // The flag lives on the options object reached through the context, so everything
        // DrawMetafile reaches sees subset as true.
        context.GetOptions().subset = true;
        DrawMetafile(metafile, context);
        context.GetOptions().subset = false;
    }

    /// <summary>
    /// A null source is a no-op; otherwise the metafile is extracted, checked and handed to the
    /// Metafile overload of PaintMetafile.
    /// </summary>
    private void DrawMetafile(ImageSource source, RenderContext2 context, RectangleF clip)
    {
        if (source == null) { return; }
        Metafile metafile = source.GetMetafile();
        if (metafile == null) { throw new Exception(StringResolver.Decode(-75894440)); }
        PaintMetafile(metafile, context);
    }

    /// <summary>
    /// Draws a metafile source at position and returns it, or returns null when PaintImageAt
    /// reports that it already handled the draw. Unlike the other metafile helpers, this one throws
    /// on a null source.
    /// </summary>
    private ImageSource PlaceElement(PointF position, ImageSource source, SizeF size, RenderContext2 context, RectangleF clip)
    {
        if (source == null) { throw new Exception(StringResolver.Decode(-75894604)); }
        Metafile metafile = source.GetMetafile();
        if (metafile == null) { throw new Exception(StringResolver.Decode(-75894427)); }
        // PaintImageAt gets the first chance; a true result ends the method before any sizing or
        // element creation.
        if (PaintImageAt(position, source, size, context, clip)) { return null; }
        FrameImageEncoder encoder = (source as SourceWrapper).GetInnerVp();
        // ratio is width over height of the metafile's own size, and it fills in whichever
        // requested side is missing.
        float width, height, ratio; SizeF metafileSize = GetMetafileSize(metafile); width = size.Width; height = size.Height; ratio = metafileSize.Width / metafileSize.Height;
        // A non-positive width and height together mean natural size: the metafile's pixel size
        // converted to points. With only one side given, the other follows the ratio; for a 400 by
        // 200 metafile (ratio 2) and a requested 0 by 50, width becomes 50 * 2 = 100.
        if (width <= 0 && height <= 0) { size.Width = DrawingHelpers.FromPixels(metafileSize.Width, MeasureUnit.Point); size.Height = DrawingHelpers.FromPixels(metafileSize.Height, MeasureUnit.Point); }
        else if (width <= 0) { size.Width = size.Height * ratio; }
        else if (height <= 0) { size.Height = size.Width / ratio; }
        DrawingElement element = null;
        // The element is built from the metafile's own size and cached on the encoder on first
        // use; later calls fetch the cached one, so the requested size only affects placement in
        // WriteImageAt.
        if (!encoder.HasColorProfile()) { element = CreateImageObject(metafile, metafileSize); encoder.SetColorProfile(element); } else { element = encoder.GetColorProfile(); }
        // The cached element is cast to ContentBlock, so whatever is stored on the encoder must be
        // one.
        WriteImageAt(position, size, (ContentBlock)element, context, clip);
        return source;
    }

    /// <summary>
    /// Calculates and returns the y positions at which the pages should be separated.
    /// </summary>
    private double[] Paginate(RenderContext2 context, double bodyHeight, double headerHeight, double footerHeight, double firstPageOffset, int pageNumberOffset, RenderOptions4 options, ArrayList breakIndices, double contentHeight, bool repeatBoxes, out ColumnSlot[] slots)
    {
        // shift is the total blank space inserted by breaks so far, and it is added to each item's
        // own position. headerShown and footerShown describe the current page; the next pair
        // describe the page after it.
        int pageNumber; double shift; bool headerShown, footerShown; ArrayList breaks, slotList; bool nextHeaderShown, nextFooterShown;
        slots = new ColumnSlot[0];
        // Without a context or a document, both the break array and the slot array come back
        // empty.
        if (context == null || context.GetDocument() == null) { return new double[0]; }
        LayoutDocument document = context.GetDocument();
        // Starting shift at firstPageOffset places all content that far down the first page.
        shift = firstPageOffset;
        breaks = new ArrayList();
        slotList = new ArrayList();
        pageNumber = 1; headerShown = true; footerShown = true; nextHeaderShown = true; nextFooterShown = true;
        // The first page takes its header and footer flags straight from visible and selectable;
        // later pages follow parity. For n = pageNumberOffset + page number, the header shows when
        // editable is set and n is even, or when printable is set and n is odd. The footer uses
        // scalable and resizable the same way. With offset 0, page 2 follows editable and page 3
        // follows printable.
        if (options != null) { headerShown = options.visible; footerShown = options.selectable; nextHeaderShown = (options.editable && ((pageNumberOffset + pageNumber + 1) % 2) == 0) || (options.printable && ((pageNumberOffset + pageNumber + 1) % 2) != 0); nextFooterShown = (options.scalable && ((pageNumberOffset + pageNumber + 1) % 2) == 0) || (options.resizable && ((pageNumberOffset + pageNumber + 1) % 2) != 0); }
        double pageTop = 0;
        // A hidden header or footer gives its height back to the body: with bodyHeight 700, header
        // 50 and footer 30, a page that hides only the header has 750 available.
        double pageSpace = bodyHeight + (headerShown ? 0 : headerHeight) + (footerShown ? 0 : footerHeight);
        // The following page's space is needed to decide whether an item pushed past this page
        // would fit there.
        double nextPageSpace = bodyHeight + (nextHeaderShown ? 0 : headerHeight) + (nextFooterShown ? 0 : footerHeight);
        // boxes are candidates for repeating at the top of later pages; frames are read only by
        // the trailing loop after the items.
        LayoutBox2[] boxes = document.GetLayout().ToArray();
        LayoutInfo2[] frames = document.GetRenderer().ToArray();
        // Page 1's slot is recorded before any item is examined, so a document always yields at
        // least one slot.
        ColumnSlot slot = new ColumnSlot(pageNumber, pageTop, pageSpace, headerShown, footerShown);
        slotList.Add(slot);
        // Items are visited in the SortedList's key order. GetAngle gives an item's vertical
        // position in unshifted content coordinates, and GetWeight gives its height.
        SortedList items = document.GetShapes();
        // consumed measures how much unshifted content the closed pages hold. lastGap is blank
        // space inserted at the bottom of the current page; it is not content, so it is subtracted
        // when the page closes.
        int index = 0; double consumed = 0, lastGap = 0;
        while (index < items.Count)
        {
            try
            {
                LineItem item = (LineItem)items.GetByIndex(index);
                // itemTop is the item's position after all earlier inserted gaps have pushed it
                // down.
                double itemTop = item.GetAngle() + shift;
                // Closes pages until the current page's bottom lies below the item's top, so an
                // item starting exactly at a page bottom belongs to the next page.
                while (!(pageTop + pageSpace > itemTop))
                {
                    // The first page's offset is not content either, so it is removed along with
                    // the gap: a page 1 with space 750, offset 20 and a 40 gap adds 690 to
                    // consumed.
                    consumed += (pageSpace - ((pageNumber == 1) ? firstPageOffset : 0)) - lastGap;
                    lastGap = 0;
                    pageNumber++;
                    pageTop += pageSpace;
                    // Header and footer flags for the new page and the one after it are recomputed
                    // by the same parity rule as for the first page.
                    if (options != null) { headerShown = (options.editable && ((pageNumberOffset + pageNumber) % 2) == 0) || (options.printable && ((pageNumberOffset + pageNumber) % 2) != 0); footerShown = (options.scalable && ((pageNumberOffset + pageNumber) % 2) == 0) || (options.resizable && ((pageNumberOffset + pageNumber) % 2) != 0); nextHeaderShown = (options.editable && ((pageNumberOffset + pageNumber + 1) % 2) == 0) || (options.printable && ((pageNumberOffset + pageNumber + 1) % 2) != 0); nextFooterShown = (options.scalable && ((pageNumberOffset + pageNumber + 1) % 2) == 0) || (options.resizable && ((pageNumberOffset + pageNumber + 1) % 2) != 0); }
                    pageSpace = bodyHeight + (headerShown ? 0 : headerHeight) + (footerShown ? 0 : footerHeight);
                    nextPageSpace = bodyHeight + (nextHeaderShown ? 0 : headerHeight) + (nextFooterShown ? 0 : footerHeight);
                    slot = new ColumnSlot(pageNumber, pageTop, pageSpace, headerShown, footerShown);
                    // A box is repeated on the new page when three things hold: its top lies at
                    // least its height minus 1 above consumed, its bottom is still below consumed
                    // (rounded to 3 decimals), and it is smaller than the space left. Each
                    // repeated box is listed in the slot and its height comes off the page.
                    if (repeatBoxes) { for (int boxIndex = 0; boxIndex < boxes.Length; boxIndex++) { LayoutBox2 box = boxes[boxIndex]; float boxHeight = MeasureHeight(box); RectangleF bounds = box.GetBounds(); if ((consumed - bounds.Top) >= boxHeight - 1) { bounds = box.GetBounds(); if (bounds.Bottom > Math.Round(consumed, 3) && boxHeight < pageSpace) { slot.Layout.Add(box); pageSpace -= boxHeight; } } } }
                    // Offset records the height left for content after the repeated boxes.
                    slot.Offset = pageSpace;
                    slotList.Add(slot);
                    // Boxes that straddle the end of this page's content, at consumed plus
                    // pageSpace, will repeat on the next page, so their heights are taken off
                    // nextPageSpace in advance when each still fits.
                    if (repeatBoxes) { double limit = consumed + pageSpace; for (int boxIndex = 0; boxIndex < boxes.Length; boxIndex++) { LayoutBox2 box = boxes[boxIndex]; RectangleF bounds = box.GetBounds(); if (bounds.Top < limit) { bounds = box.GetBounds(); if (bounds.Bottom > limit) { float boxHeight = MeasureHeight(box); if (boxHeight < nextPageSpace) { nextPageSpace -= boxHeight; } } } } }
                }
                // A Shape forces a break at its own position.
                if (item is Shape)
                {
                    // gap is the space from the item down to the current page bottom. Adding it to
                    // shift moves the item to the top of the next page, and the page loop opens
                    // that page on the next iteration.
                    double gap = (pageTop + pageSpace) - itemTop; double position = item.GetAngle(); breaks.Add(position);
                    // breakIndices receives the result index of each break whose item reports
                    // IsVisible; the caller's list is appended to, not cleared.
                    if (item.IsVisible()) { breakIndices.Add(breaks.Count - 1); }
                    lastGap = gap; shift += gap; int next = index + 1;
                    // Items at or above the break position are skipped, so several items on one
                    // line produce a single break. index lands on the first item below the break,
                    // and continue avoids the extra increment at the end of the loop.
                    for (; next < items.Count; next++) { var following = (LineItem)items.GetByIndex(next); if (following.GetAngle() > position) break; }
                    index = next;
                    continue;
                }
                // Keep-together items are text elements and rectangle boxes when the context asks
                // not to break them, and RectangleHolder items always.
                if ((context.AvoidTextBreaks() && item is TextElement5) || (context.AvoidBoxBreaks() && item is RectangleBox) || item is RectangleHolder)
                {
                    // Only an item that crosses the current page bottom and is shorter than the
                    // next page's space is moved; a taller item would split anyway.
                    if (item.GetWeight() < nextPageSpace && itemTop + item.GetWeight() >= pageTop + pageSpace)
                    {
                        var breakAt = item.GetAngle(); bool forced = item.IsVisible();
                        // pageStart is the current page top in unshifted coordinates (pageTop
                        // minus shift), the highest point a break on this page may take.
                        double distance = itemTop - pageTop; var pageStart = item.GetAngle() - distance;
                        // Walks back through earlier items on this page. When one of them is
                        // itself keep-together, fits on the next page, starts above breakAt and
                        // reaches more than 1 past it, the break moves up to that item's top so
                        // the enclosing element travels with this one. The walk stops at index 1,
                        // so item 0 is never examined.
                        if (index > 0) { for (int previous = index - 1; previous > 0; previous--) { LineItem earlier = (LineItem)items.GetByIndex(previous); double earlierTop = earlier.GetAngle(); if (earlierTop < pageStart || breakAt <= pageStart) { break; } double shiftedTop = earlierTop + shift; if (context.AvoidTextBreaks() && earlier is TextElement5 || context.AvoidBoxBreaks() && earlier is RectangleBox) { if (earlier.GetWeight() < nextPageSpace && shiftedTop < breakAt + shift && earlierTop + earlier.GetWeight() > breakAt + 1) { breakAt = earlier.GetAngle(); forced = earlier.IsVisible(); } } } }
                        // When the first walk pushed the break back to the page top and both avoid
                        // options are on, the walk is retried from the item itself while ignoring
                        // rectangle boxes. This lets the break fall before an enclosing text
                        // element inside a box that fills the page; a break chosen this way is
                        // never recorded as forced.
                        if (!(breakAt > pageStart) && context.AvoidTextBreaks() && context.AvoidBoxBreaks() && index > 0) { breakAt = item.GetAngle(); forced = item.IsVisible(); int previous = index - 1; while (previous > 0) { LineItem earlier = (LineItem)items.GetByIndex(previous); if (earlier is RectangleBox) { previous--; } else { double earlierTop = earlier.GetAngle(); if (earlierTop < pageStart || breakAt <= pageStart) { break; } double shiftedTop = earlierTop + shift; if (context.AvoidTextBreaks() && earlier is TextElement5 && earlier.GetWeight() < nextPageSpace && shiftedTop < breakAt + shift && earlierTop + earlier.GetWeight() > breakAt + 1) { breakAt = earlier.GetAngle(); forced = false; } previous--; } } }
                        // overflow is the blank space the break adds, the page bottom minus the
                        // shifted break position; with a page bottom of 750, a break at 700 and a
                        // shift of 20, overflow is 30. Boxes straddling the new end of content
                        // will repeat on the next page and reduce nextPageSpace.
                        if (breakAt > pageStart) { var overflow = pageTop + pageSpace - (breakAt + shift); double movedTop = item.GetAngle() + shift + overflow; if (repeatBoxes) { var limit = consumed + pageSpace - overflow; for (int boxIndex = 0; boxIndex < boxes.Length; boxIndex++) { LayoutBox2 box = boxes[boxIndex]; RectangleF bounds = box.GetBounds(); if (bounds.Top < limit) { bounds = box.GetBounds(); if (bounds.Bottom > limit) { float boxHeight = MeasureHeight(box); if (boxHeight < nextPageSpace) { nextPageSpace -= boxHeight; } } } } }
                            // The break is kept only if the moved item then starts above the next
                            // page's bottom and no break already sits at that position. Following
                            // items at or above breakAt are skipped, and index is left one short
                            // because of the increment below.
                            if ((pageTop + pageSpace + nextPageSpace > movedTop) && !breaks.Contains(breakAt)) { breaks.Add(breakAt); if (forced) { breakIndices.Add(breaks.Count - 1); } lastGap = overflow; shift += overflow; int next = index + 1; for (; next < items.Count; next++) { var following = (LineItem)items.GetByIndex(next); if (following.GetAngle() > breakAt) break; } index = next - 1; }
                        }
                    }
                }
            } catch { }
            // An exception while handling an item is swallowed, and this increment still moves on
            // to the next item.
            index++;
        }
        // After the last item, pages keep being added until consumed covers contentHeight, so
        // content below the last item still gets slots.
        while (consumed < contentHeight)
        {
            consumed += (pageSpace - ((pageNumber == 1) ? firstPageOffset : 0)) - lastGap;
            lastGap = 0;
            // This check runs after the page's content is counted, so no empty slot is added once
            // the content is covered.
            if (consumed >= contentHeight) { break; }
            pageNumber++;
            pageTop += pageSpace;
            if (options != null) { headerShown = (options.editable && ((pageNumberOffset + pageNumber) % 2) == 0) || (options.printable && ((pageNumberOffset + pageNumber) % 2) != 0); footerShown = (options.scalable && ((pageNumberOffset + pageNumber) % 2) == 0) || (options.resizable && ((pageNumberOffset + pageNumber) % 2) != 0); nextHeaderShown = (options.editable && ((pageNumberOffset + pageNumber + 1) % 2) == 0) || (options.printable && ((pageNumberOffset + pageNumber + 1) % 2) != 0); nextFooterShown = (options.scalable && ((pageNumberOffset + pageNumber + 1) % 2) == 0) || (options.resizable && ((pageNumberOffset + pageNumber + 1) % 2) != 0); }
            pageSpace = bodyHeight + (headerShown ? 0 : headerHeight) + (footerShown ? 0 : footerHeight);
            slot = new ColumnSlot(pageNumber, pageTop, pageSpace, headerShown, footerShown);
            if (repeatBoxes)
            {
                // Repeated boxes are chosen by the same rule as in the item loop.
                for (int boxIndex = 0; boxIndex < boxes.Length; boxIndex++) { LayoutBox2 box = boxes[boxIndex]; float boxHeight = MeasureHeight(box); RectangleF bounds = box.GetBounds(); if ((consumed - bounds.Top) >= boxHeight - 1) { bounds = box.GetBounds(); if (bounds.Bottom > Math.Round(consumed, 3) && boxHeight < pageSpace) { slot.Layout.Add(box); pageSpace -= boxHeight; } } }
                // A frame is listed in the slot's Brush when consumed minus its top is less than
                // its height minus its clip height and its clip height fits the space left; that
                // clip height then comes off pageSpace.
                for (int frameIndex = 0; frameIndex < frames.Length; frameIndex++) { LayoutInfo2 frame = frames[frameIndex]; RectangleF frameBounds = frame.GetBounds(); double distance = consumed - frameBounds.Top; frameBounds = frame.GetBounds(); float frameHeight = frameBounds.Height; RectangleF clipBounds = frame.GetClip().GetBounds(); if (distance < frameHeight - clipBounds.Height) { clipBounds = frame.GetClip().GetBounds(); if (clipBounds.Height < pageSpace) { slot.Brush.Add(frame); double remaining = pageSpace; clipBounds = frame.GetClip().GetBounds(); pageSpace = remaining - clipBounds.Height; } } }
            }
            slot.Offset = pageSpace;
            slotList.Add(slot);
        }
        // Break positions are in unshifted content coordinates, in the order they were found.
        double[] result = new double[breaks.Count];
        breaks.CopyTo(result);
        slots = new ColumnSlot[slotList.Count];
        slotList.CopyTo(slots);
        return result;
    }

    /// <summary>
    /// Draws the layout at the specified position.
    /// </summary>
    /// <param name="position">The position of the element's left upper corner on the current page.</param>
    /// <param name="layout">The fixed element to draw.</param>
    public void DrawLayout(PointF position, ContentBlock layout) { if (layout == null) { throw new Exception(StringResolver.Decode(-75894504)); } DrawLayoutSized(position, layout.GetSize(), layout); }

    /// <summary>
    /// Draws the layout at the specified position.
    /// </summary>
    /// <param name="position">The position of the element's left upper corner on the current page.</param>
    /// <param name="layout">The fixed element to draw.</param>
    /// <param name="context">The render data used for drawing.</param>
    public void DrawLayoutStyled(PointF position, ContentBlock layout, RenderContext2 context) { if (layout == null) { throw new Exception(StringResolver.Decode(-75894504)); } DrawLayoutSizedStyled(position, layout.GetSize(), layout, context); }

    /// <summary>
    /// Draws the layout at the specified position.
    /// </summary>
    /// <param name="position">The position of the element's left upper corner on the current page.</param>
    /// <param name="layout">The fixed element to draw.</param>
    /// <param name="context">The render data used for drawing.</param>
    /// <param name="clip">The separation rectangle.</param>
    public void DrawLayoutStyledClipped(PointF position, ContentBlock layout, RenderContext2 context, RectangleF clip) { if (layout == null) { throw new Exception(StringResolver.Decode(-75894504)); } DrawLayoutAt(position, layout.GetSize(), layout, context, clip); }

    /// <summary>
    /// Draws the layout at the specified position.
    /// </summary>
    /// <param name="position">The position of the element's left upper corner on the current page.</param>
    /// <param name="size">The dimensions of the fixed element to draw.</param>
    /// <param name="layout">The fixed element to draw.</param>
    public void DrawLayoutSized(PointF position, SizeF size, ContentBlock layout) { if (layout == null) { throw new Exception(StringResolver.Decode(-75894504)); } RenderContext2 context = GetTransform(); DrawLayoutSizedStyled(position, size, layout, context); }

    /// <summary>
    /// Draws the layout at the specified position.
    /// </summary>
    /// <param name="position">The position of the element's left upper corner on the current page.</param>
    /// <param name="size">The dimensions of the fixed element to draw.</param>
    /// <param name="layout">The fixed element to draw.</param>
    /// <param name="context">The render data used for drawing.</param>
    public void DrawLayoutSizedStyled(PointF position, SizeF size, ContentBlock layout, RenderContext2 context) { if (layout == null) { throw new Exception(StringResolver.Decode(-75894504)); } RectangleF clip = RectangleF.Empty; DrawLayoutAt(position, size, layout, context, clip); }

    /// <summary>
    /// Draws the layout at the specified position, continuing on the following pages when paging is enabled.
    /// </summary>
    /// <param name="position">The position of the element's left upper corner on the current page.</param>
    /// <param name="size">The dimensions of the area where the element is rendered.</param>
    /// <param name="layout">The fixed layout to draw.</param>
    /// <param name="context">The render data used for drawing.</param>
    /// <param name="clip">The separation rectangle.</param>
    public void DrawLayoutAt(PointF position, SizeF size, ContentBlock layout, RenderContext2 context, RectangleF clip)
    {
        // A null layout throws before anything is measured.
        if (layout == null) { throw new Exception(StringResolver.Decode(-75894504)); }
        float pageSpace, drawn; ILayoutMetrics container; float total; IGraphicsContext target;
        // Continuing onto further containers is possible only when a context is given and it
        // allows paging.
        bool paging = context != null && context.AllowsPaging();
        pageSpace = GetScaleFactorStyled(position.Y, context);
        float frameWidth = this.currentFrame.GetSize().Width;
        // total is the requested height, or the layout's own height when the requested one is not
        // positive. The first write's band is set to it, or to the space left on the current page
        // when paging is allowed and that space is smaller.
        target = this; container = this.currentFrame; drawn = 0; total = size.Height <= 0 ? layout.GetSize().Height : size.Height; pageSpace = (paging && pageSpace < total) ? pageSpace : total;
        // An empty clip takes the current frame's width. The clip is always moved to the draw
        // position and given the current band height.
        clip.Width = clip.IsEmpty ? frameWidth : clip.Width; clip.Height = pageSpace; clip.Location = position;
        while (drawn < total)
        {
            (target as DocumentLayout).WriteImageAt(position, size, layout, context, clip);
            // drawn counts how much of the layout's height has been placed so far.
            drawn += pageSpace;
            // The loop stops after the first write when paging is off, or once the whole height is
            // placed.
            if (!paging || !(drawn < total)) { break; }
            // Each further pass draws on the parent container of the previous one, through that
            // container's renderer.
            container = this.GetParentContainer(container);
            target = container.GetRenderer();
            // Moving the layout up by the height already drawn makes the next slice start at the
            // new container's top: after 800 drawn, position.Y is -800.
            position.Y = -drawn;
            // The slice height is the new container's available height measured from its top, and
            // the clip covers exactly that band.
            pageSpace = container.GetRenderer().GetScaleFactorStyled(0, context);
            clip.Height = pageSpace;
            clip.Y = 0;
        }
    }

    /// <summary>
    /// Draws the image from the path provided at the specified position with its natural width and height.
    /// </summary>
    /// <param name="position">The position of the image's left upper corner on the current page.</param>
    /// <param name="imagePath">The path to the image to draw.</param>
    /// <param name="maskPath">The path to the mask image.</param>
    public ImageSource DrawTextPair(PointF position, string imagePath, string maskPath)
    {
        // Null checks run before the empty-string checks, and the image and mask paths share the
        // same messages.
        if (imagePath == null) { throw new Exception(StringResolver.Decode(-75894287)); }
        if (maskPath == null) { throw new Exception(StringResolver.Decode(-75894287)); }
        if (imagePath == string.Empty) { throw new Exception(StringResolver.Decode(-75894371)); }
        if (maskPath == string.Empty) { throw new Exception(StringResolver.Decode(-75894371)); }
        // SizeF.Empty asks for natural size, and the context is null; DrawTextPairSizedStyled
        // repeats these checks.
        return DrawTextPairSizedStyled(position, SizeF.Empty, imagePath, maskPath, null);
    }

    /// <summary>
    /// Draws the image from the path provided at the specified position with its natural width and height.
    /// </summary>
    /// <param name="position">The position of the image's left upper corner on the current page.</param>
    /// <param name="imagePath">The path to the image to draw.</param>
    /// <param name="maskPath">The path to the mask image.</param>
    /// <param name="context">The render data used for drawing.</param>
    public ImageSource DrawTextPairStyled(PointF position, string imagePath, string maskPath, RenderContext2 context)
    {
        if (imagePath == null) { throw new Exception(StringResolver.Decode(-75894287)); }
        if (maskPath == null) { throw new Exception(StringResolver.Decode(-75894287)); }
        if (imagePath == string.Empty) { throw new Exception(StringResolver.Decode(-75894371)); }
        if (maskPath == string.Empty) { throw new Exception(StringResolver.Decode(-75894371)); }
        // Same as DrawTextPair, except that the given context is passed through.
        return DrawTextPairSizedStyled(position, SizeF.Empty, imagePath, maskPath, context);
    }

    /// <summary>
    /// Draws the image from the path provided at the specified position, fitted in the provided size.
    /// </summary>
    /// <param name="position">The position of the image's left upper corner on the current page.</param>
    /// <param name="size">The bounds to fit the image.</param>
    /// <param name="imagePath">The path to the image to draw.</param>
    /// <param name="maskPath">The path to the mask image.</param>
    public ImageSource DrawTextPairSized(PointF position, SizeF size, string imagePath, string maskPath)
    {
        if (imagePath == null) { throw new Exception(StringResolver.Decode(-75894287)); }
        if (maskPath == null) { throw new Exception(StringResolver.Decode(-75894287)); }
        if (imagePath == string.Empty) { throw new Exception(StringResolver.Decode(-75894371)); }
        if (maskPath == string.Empty) { throw new Exception(StringResolver.Decode(-75894371)); }
        // Same checks again, with the requested size and no context.
        return DrawTextPairSizedStyled(position, size, imagePath, maskPath, null);
    }

    /// <summary>
    /// Draws the image from the path provided at the specified position, fitted in the provided size.
    /// </summary>
    /// <param name="position">The position of the image's left upper corner on the current page.</param>
    /// <param name="size">The bounds to fit the image.</param>
    /// <param name="imagePath">The path to the image to draw.</param>
    /// <param name="maskPath">The path to the mask image.</param>
    /// <param name="context">The render data used for drawing.</param>
    public ImageSource DrawTextPairSizedStyled(PointF position, SizeF size, string imagePath, string maskPath, RenderContext2 context)
    {
        // This is the last stage of the path overloads and is public itself, so it repeats the
        // checks for direct callers.
        if (imagePath == null) { throw new Exception(StringResolver.Decode(-75894287)); }
        if (maskPath == null) { throw new Exception(StringResolver.Decode(-75894287)); }
        if (imagePath == string.Empty) { throw new Exception(StringResolver.Decode(-75894371)); }
        if (maskPath == string.Empty) { throw new Exception(StringResolver.Decode(-75894371)); }
        // Both paths become ImageSource objects through ImageSourceFactory and are drawn by the
        // ImageSource overload, so file and in-memory sources share one drawing path.
        ImageSource image = ImageSourceFactory.FromPath(imagePath);
        ImageSource mask = ImageSourceFactory.FromPath(maskPath);
        return DrawBitmapPairSizedStyled(position, size, image, mask, context);
    }

    /// <summary>
    /// Draws the image at the specified position with its natural width and height.
    /// </summary>
    /// <param name="position">The position of the image's left upper corner on the current page.</param>
    /// <param name="image">The image to draw.</param>
    /// <param name="mask">The image used as a mask for the drawn image.</param>
    public ImageSource DrawImagePairAt(PointF position, Image image, Image mask) { if (image == null) { throw new Exception(StringResolver.Decode(-75894604)); } if (mask == null) { throw new Exception(StringResolver.Decode(-75894466)); } ImageSource result = DrawImagePairSizedStyled(position, SizeF.Empty, image, mask, null); return result; }

    /// <summary>
    /// Draws the image at the specified position with its natural width and height.
    /// </summary>
    /// <param name="position">The position of the image's left upper corner on the current page.</param>
    /// <param name="image">The image to draw.</param>
    /// <param name="mask">The image used as a mask for the drawn image.</param>
    /// <param name="context">The render data used for drawing.</param>
    public ImageSource DrawImagePairAtStyled(PointF position, Image image, Image mask, RenderContext2 context) { if (image == null) { throw new Exception(StringResolver.Decode(-75894604)); } if (mask == null) { throw new Exception(StringResolver.Decode(-75894466)); } ImageSource result = DrawImagePairSizedStyled(position, SizeF.Empty, image, mask, context); return result; }

    /// <summary>
    /// Draws the image at the specified position, fitted in the provided size.
    /// </summary>
    /// <param name="position">The position of the image's left upper corner on the current page.</param>
    /// <param name="size">The bounds to fit the image.</param>
    /// <param name="image">The image to draw.</param>
    /// <param name="mask">The image used as a mask for the drawn image.</param>
    public ImageSource DrawImagePairSized(PointF position, SizeF size, Image image, Image mask) { if (image == null) { throw new Exception(StringResolver.Decode(-75894604)); } if (mask == null) { throw new Exception(StringResolver.Decode(-75894466)); } ImageSource result = DrawImagePairSizedStyled(position, size, image, mask, null); return result; }

    /// <summary>
    /// Draws the image at the specified position with its natural width and height.
    /// </summary>
    /// <param name="position">The position of the image's left upper corner on the current page.</param>
    /// <param name="image">The image to draw.</param>
    /// <param name="mask">The image used as a mask for the drawn image.</param>
    public ImageSource DrawBitmapPair(PointF position, ImageSource image, ImageSource mask) { if (image == null) { throw new Exception(StringResolver.Decode(-75894604)); } if (mask == null) { throw new Exception(StringResolver.Decode(-75894466)); } ImageSource result = DrawBitmapPairSizedStyled(position, SizeF.Empty, image, mask, null); return result; }

    /// <summary>
    /// Draws the image at the specified position, fitted in the provided size.
    /// </summary>
    /// <param name="position">The position of the image's left upper corner on the current page.</param>
    /// <param name="size">The bounds to fit the image.</param>
    /// <param name="image">The image to draw.</param>
    /// <param name="mask">The image used as a mask for the drawn image.</param>
    public ImageSource DrawBitmapPairSized(PointF position, SizeF size, ImageSource image, ImageSource mask) { if (image == null) { throw new Exception(StringResolver.Decode(-75894604)); } if (mask == null) { throw new Exception(StringResolver.Decode(-75894466)); } ImageSource result = DrawBitmapPairSizedStyled(position, size, image, mask, null); return result; }

    /// <summary>
    /// Draws the image at the specified position, fitted in the provided size.
    /// </summary>
    /// <param name="position">The position of the image's left upper corner on the current page.</param>
    /// <param name="size">The bounds to fit the image.</param>
    /// <param name="image">The image to draw.</param>
    /// <param name="mask">The image used as a mask for the drawn image.</param>
    /// <param name="context">The render data used for drawing.</param>
    public ImageSource DrawImagePairSizedStyled(PointF position, SizeF size, Image image, Image mask, RenderContext2 context) { if (image == null) { throw new Exception(StringResolver.Decode(-75894604)); } if (mask == null) { throw new Exception(StringResolver.Decode(-75894466)); } ImageSource result = DrawImagePairSizedClipped(position, size, image, mask, context, RectangleF.Empty); return result; }

    /// <summary>
    /// Draws the image at the specified position, fitted in the provided size.
    /// </summary>
    /// <param name="position">The position of the image's left upper corner on the current page.</param>
    /// <param name="size">The bounds to fit the image.</param>
    /// <param name="image">The image to draw.</param>
    /// <param name="mask">The image used as a mask for the drawn image.</param>
    /// <param name="context">The render data used for drawing.</param>
    /// <param name="clip">The separation rectangle.</param>
    public ImageSource DrawImagePairSizedClipped(PointF position, SizeF size, Image image, Image mask, RenderContext2 context, RectangleF clip)
    {
        Image imageCopy, maskCopy;
        if (image == null) { throw new Exception(StringResolver.Decode(-75894604)); }
        if (mask == null) { throw new Exception(StringResolver.Decode(-75894466)); }
        // Both images are cloned before wrapping, so the sources hold their own copies rather than
        // the caller's Image instances.
        imageCopy = image.Clone() as Image; maskCopy = mask.Clone() as Image; ImageSource imageSource = ImageSourceFactory.FromImage(imageCopy); ImageSource maskSource = ImageSourceFactory.FromImage(maskCopy);
        // An empty clip coming from DrawImagePairSizedStyled reaches DrawImagePair unchanged.
        ImageSource result = DrawImagePair(position, size, imageSource, maskSource, context, clip);
        return result;
    }

}
