/*
 * Draws each source page scaled to the width of a target page and returns a PageLayout4 that
 * records where the content went. BuildPage first settles the anchor and the target metadata. In
 * single-page mode it also grows the last target page to fit. It then hands off to one of two
 * layout routines. Each routine draws pages in order and calls CopyPageLinks for every page, which
 * adds to a shared pendingLinks list and LinkContext. Only after the loop are pending links turned
 * into named references and the context applied to layout.items, because both need every page's
 * links first. Named destinations are moved last, through an ItemProvider bound to the loop's
 * state object.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal static partial class PageLayoutBuilder
{
    public static PageLayout4 BuildPage(Document2 target, Document2 source, RenderOptions options)
    {
        // The anchor supplies PageIndex and Position. Layout stops after the anchor's page, and
        // when IsHidden is set that page is clipped from Position.
        ColorSpace anchor = options.Mode;
        if (options.IsReadOnly)
        {
            // When the anchor position is not visible, the source is trimmed instead and the
            // anchor is cleared. Every later anchor check (stopAtAnchor, isAnchorPage, clipOffset)
            // then treats the document as having no anchor.
            if (!PageLayoutHelper.IsPositionVisible(source, anchor, options.Opacity, options.Threshold, options.Tolerance, options.Indices))
            {
                PathBuilder.TrimDocument(source, options.Opacity, options.Threshold, options.Tolerance, options.Indices);
                anchor = null;
            }
        }
        if (options.IsSelected)
        {
            // Metadata is set on the target only when IsSelected, and empty Description or Tag
            // values leave the matching field untouched.
            target.SetEmbedsFiles(true);
            if (!string.IsNullOrEmpty(options.Description))
            {
                target.SetContentKeywords(options.Description);
            }
            if (!string.IsNullOrEmpty(options.Tag))
            {
                target.SetContentAuthor(options.Tag);
            }
        }
        if (options.Source != null)
        {
            // This runs after the metadata is set and before any page height is measured or drawn.
            options.Source.Invoke();
        }
        if (options.IsVisible)
        {
            // Starts from four fixed amounts and adds the content height below.
            float totalHeight = options.Scale + options.Ratio + options.MinHeight + options.MaxHeight;
            bool stopAtAnchor = anchor != null && options.IsHidden;
            float contentHeight;
            if (options.IsReadOnly || stopAtAnchor)
            {
                // Content height is the source pages through the anchor page (or all pages), each
                // scaled to width Padding, minus the clipped part of the anchor page. Example: two
                // 600x800 pages, Padding 300, anchor on page 1 at Position 200 gives 400+400 -
                // 200*300/600 = 700.
                contentHeight = MeasureHeight(source, options.Padding, stopAtAnchor ? anchor.PageIndex + 1 : source.GetPageTree().Count)
                    - (stopAtAnchor ? anchor.Position * options.Padding / source.GetPageTree()[anchor.PageIndex].GetSize().Width : 0f);
            }
            else
            {
                // Without read-only or a stop anchor, each page is counted as a fixed Spacing
                // tall.
                contentHeight = options.Spacing * source.GetPageTree().Count;
            }
            totalHeight = totalHeight + contentHeight;
            // The last target page is only enlarged, never shrunk, and its width is kept.
            if (totalHeight > target.GetLastPage().GetSize().Height)
            {
                target.GetLastPage().SetSize(new SizeF(target.GetLastPage().GetSize().Width, totalHeight));
            }
        }
        PageLayout4 layout = new PageLayout4();
        // These values are read after any resize above, so they reflect the enlarged page.
        layout.scaleY = target.GetLastPage().GetContentHeight();
        layout.scaleX = target.GetLastPage().GetContentWidth();
        // Both collections are filled page by page inside the layout routines and flushed once
        // after their loops.
        List<PendingLink> pendingLinks = new List<PendingLink>();
        LinkContext linkContext = LinkContext.Create(options);
        if (options.IsVisible)
        {
            LayoutOnSinglePage(target, source, options, anchor, layout, pendingLinks, linkContext);
        }
        else
        {
            LayoutOnSeparatePages(target, source, options, anchor, layout, pendingLinks, linkContext);
        }
        return layout;
    }

    /// <summary>
    /// Stacks source pages top to bottom on options.Style, scaling each page to the renderer's
    /// visible width. All of them use target page index 0 for link locations.
    /// </summary>
    private static void LayoutOnSinglePage(Document2 target, Document2 source, RenderOptions options, ColorSpace anchor, PageLayout4 layout, List<PendingLink> pendingLinks, LinkContext linkContext)
    {
        // The state object is captured by the ItemProvider made from GetPageOffset, so destination
        // relocation sees its fields as they stand after the loop.
        RowState state = new RowState();
        state.document = source;
        state.scale = 1f;
        state.template = options.Style;
        // Row spacing uses the first page's height for every page, and is 0 when the source has no
        // pages.
        state.rowHeight = state.document.GetPageTree().Count <= 0 ? 0f : state.document.GetPageTree()[0].GetSize().Height;
        for (int pageIndex = 0; pageIndex < state.document.GetPageTree().Count; pageIndex++)
        {
            float pageHeight = state.document.GetPageTree()[pageIndex].GetSize().Height;
            bool isAnchorPage = anchor != null && pageIndex == anchor.PageIndex;
            float clipOffset = isAnchorPage && options.IsHidden ? anchor.Position : 0f;
            ContentBlock content = state.document.GetPageTree()[pageIndex].CreateContent();
            PageLayoutHelper.ClipSectionToPage(content, clipOffset, pageHeight);
            SizeF contentSize = content.GetSize();
            // The scale is recomputed per page. Example: visible width 600 and content width 800
            // give 0.75. The value left after the loop is the one passed to RelocateDestinations.
            state.scale = state.template.GetRenderer().GetVisibleBounds().Width / contentSize.Width;
            IGraphicsContext graphics = state.template.GetRenderer();
            // The page's top sits at pageIndex rows down, in scaled units.
            PointF location = new PointF(0f, pageIndex * state.rowHeight * state.scale);
            graphics.DrawLayoutSized(location, new SizeF(contentSize.Width * state.scale, contentSize.Height * state.scale), content);
            // This is the scaled top-down y of this page's lower edge, which CopyPageLinks uses to
            // turn bottom-up link coordinates into target space. Example: rowHeight 1000, page 1
            // height 1000, scale 0.5 gives (1000+1000)*0.5 = 1000.
            float bottom = (pageIndex * state.rowHeight + pageHeight) * state.scale;
            CopyPageLinks(state.document, pageIndex, state.template, 0, options, state.scale, bottom, clipOffset, pendingLinks, linkContext);
            if (isAnchorPage)
            {
                // Pages after the anchor page are neither drawn nor scanned for links.
                break;
            }
        }
        // Pending page links are registered only now, after every page has been drawn and scanned.
        AddPendingLinks(target, pendingLinks);
        linkContext.Apply(layout.items);
        if (options.ShowLabel)
        {
            RelocateDestinations(target, state.document, options, state.scale, new ItemProvider(state.GetPageOffset), false);
        }
        // In single-page mode there is one region, the whole visible area, and selectedIndex is
        // taken directly from options.Level.
        layout.regions = new RectangleF[] { state.template.GetRenderer().GetVisibleBounds() };
        layout.selectedIndex = options.Level;
        layout.bounds = state.template.GetRenderer().GetVisibleBounds();
    }

    /// <summary>
    /// Draws each source page on its own target page at the origin, scaling to that page's visible
    /// width. It records one region per drawn page.
    /// </summary>
    private static void LayoutOnSeparatePages(Document2 target, Document2 source, RenderOptions options, ColorSpace anchor, PageLayout4 layout, List<PendingLink> pendingLinks, LinkContext linkContext)
    {
        ColumnState state = new ColumnState();
        state.source = source;
        int pageCount = state.source.GetPageTree().Count;
        // An Order above zero caps how many source pages are laid out. Zero or less means all
        // pages.
        if (options.Order > 0)
        {
            if (pageCount > options.Order)
            {
                pageCount = options.Order;
            }
        }
        RectangleF[] regions = new RectangleF[pageCount];
        state.blocks = new List<PdfPage2>();
        state.zoom = 1f;
        for (int pageIndex = 0; pageIndex < pageCount; pageIndex++)
        {
            float pageHeight = state.source.GetPageTree()[pageIndex].GetSize().Height;
            bool isAnchorPage = anchor != null && pageIndex == anchor.PageIndex;
            float clipOffset = isAnchorPage && options.IsHidden ? anchor.Position : 0f;
            ContentBlock content = state.source.GetPageTree()[pageIndex].CreateContent();
            PageLayoutHelper.ClipSectionToPage(content, clipOffset, pageHeight);
            // Only the first page may reuse options.Style. Every other page, and the first when
            // Style is null, comes from the Kind factory.
            PdfPage2 page = pageIndex == 0 && options.Style != null ? options.Style : options.Kind.Invoke();
            state.blocks.Add(page);
            // Link locations are recorded against options.Level plus the source page index.
            int targetPageIndex = options.Level + pageIndex;
            SizeF contentSize = content.GetSize();
            state.zoom = page.GetRenderer().GetVisibleBounds().Width / contentSize.Width;
            IGraphicsContext graphics = page.GetRenderer();
            SizeF scaledSize = new SizeF(contentSize.Width * state.zoom, contentSize.Height * state.zoom);
            graphics.DrawLayoutSized(new PointF(0f, 0f), scaledSize, content);
            // Each region is the scaled content size at the origin of its own page.
            regions[pageIndex] = new RectangleF(new PointF(0f, 0f), scaledSize);
            // Because each page is drawn at y=0, its scaled height serves as the bottom edge for
            // link conversion.
            CopyPageLinks(state.source, pageIndex, page, targetPageIndex, options, state.zoom, pageHeight * state.zoom, clipOffset, pendingLinks, linkContext);
            if (isAnchorPage)
            {
                break;
            }
        }
        AddPendingLinks(target, pendingLinks);
        linkContext.Apply(layout.items);
        // An early break at the anchor page leaves unused slots, so the array is cut to the number
        // of pages actually drawn.
        if (state.blocks.Count < regions.Length)
        {
            RectangleF[] trimmed = new RectangleF[state.blocks.Count];
            Array.Copy(regions, trimmed, trimmed.Length);
            regions = trimmed;
        }
        layout.regions = regions;
        // selectedIndex points at the last page currently in the target's page tree.
        layout.selectedIndex = target.GetPageTree().Count - 1;
        // Bounds are the last drawn region, or empty when no page was drawn.
        layout.bounds = state.blocks.Count > 0 ? regions[state.blocks.Count - 1] : RectangleF.Empty;
        if (options.ShowLabel)
        {
            // Only this mode passes IsExpanded as the flag that turns on per-destination
            // diagnostic logging.
            RelocateDestinations(target, state.source, options, state.zoom, new ItemProvider(state.GetPageOffset), options.IsExpanded);
        }
    }

    /// <summary>
    /// Copies one source page's annotations onto targetPage with rectangles scaled and shifted into
    /// target space. Page links are deferred into pendingLinks and internal links are recorded in
    /// linkContext. Any exception stops processing of this page's remaining annotations without
    /// reaching the caller.
    /// </summary>
    private static void CopyPageLinks(Document2 source, int pageIndex, PdfPage2 targetPage, int targetPageIndex, RenderOptions options, float scale, float bottom, float clipOffset, List<PendingLink> pendingLinks, LinkContext linkContext)
    {
        try
        {
            PdfArray annotations = ((PdfPage5)source.GetPageTree()[pageIndex]).GetChildElements();
            if (annotations == null)
            {
                return;
            }
            float depth = options.Depth;
            RectangleF targetBounds = targetPage.GetRenderer().GetVisibleBounds();
            // Vertical shift added to scaled bottom-up coordinates. Example: Depth 20, visible
            // height 800, bottom 600 give 220.
            double verticalOffset = depth + targetBounds.Height - bottom;
            for (int index = 0; index < annotations.Count; index++)
            {
                NamedObjectTable annotation = PdfWriter.ResolveIndirect(annotations[index]) as NamedObjectTable;
                if (annotation == null)
                {
                    continue;
                }
                PdfArray rect = annotation.GetItem(StringResolver.Decode(-75575781)) as PdfArray;
                ObjectUri subtype = annotation.GetItem(StringResolver.Decode(-75527467)) as ObjectUri;
                NamedObjectTable action = annotation.GetItem(StringResolver.Decode(-75685348)) as NamedObjectTable;
                TextString actionUri = action == null ? null : action.GetItem(StringResolver.Decode(-75563713)) as TextString;
                // Annotations whose action URI passes this prefix test are skipped before any
                // other check.
                if (actionUri != null && PageLayoutHelper.StartsWithIgnoreCase(actionUri.GetRawText()))
                {
                    continue;
                }
                bool isPageLink = false;
                bool isInternalLink = false;
                string linkTarget = null;
                string destinationName = null;
                if (subtype == null)
                {
                    continue;
                }
                // Only annotations whose subtype path, lowercased, equals this one value are
                // handled.
                if (subtype.GetPath().ToLower() != StringResolver.Decode(-75567634))
                {
                    continue;
                }
                // Each prefix test is independent, so one URI could set both flags.
                if (annotation.ContainsName(StringResolver.Decode(-75685348)))
                {
                    NamedObjectTable linkAction = annotation.GetItem(StringResolver.Decode(-75685348)) as NamedObjectTable;
                    if (linkAction != null)
                    {
                        TextString linkUri = linkAction.GetItem(StringResolver.Decode(-75563713)) as TextString;
                        if (linkUri != null)
                        {
                            string url = linkUri.GetText();
                            Uri parsedUrl;
                            if (options.IsEnabled && url.StartsWith(StringResolver.Decode(-75727317)) && Uri.TryCreate(url, UriKind.Absolute, out parsedUrl))
                            {
                                // The extracted page-link target is cut to options.Index
                                // characters, where 0 or less means no limit.
                                linkTarget = Truncate(GetQueryParam(parsedUrl.Query, StringResolver.Decode(-75665529)), options.Index);
                                isPageLink = true;
                            }
                            if (linkContext.allowInternalLinks && url.StartsWith(StringResolver.Decode(-75726900)) && Uri.TryCreate(url, UriKind.Absolute, out parsedUrl))
                            {
                                destinationName = GetQueryParam(parsedUrl.Query, StringResolver.Decode(-75951662));
                                isInternalLink = true;
                            }
                        }
                    }
                    // An action annotation that is neither kind of link is kept only when
                    // ShowBorder is set.
                    if (!isPageLink && !isInternalLink && !options.ShowBorder)
                    {
                        continue;
                    }
                }
                else if (!options.ShowLabel)
                {
                    continue;
                }
                if (rect == null || rect.Count < 4)
                {
                    continue;
                }
                double left = PdfWriter.GetNumericValue(rect[0]);
                double lower = PdfWriter.GetNumericValue(rect[1]);
                double right = PdfWriter.GetNumericValue(rect[2]);
                double upper = PdfWriter.GetNumericValue(rect[3]);
                // An annotation is dropped when neither vertical coordinate exceeds clipOffset.
                // With no clipping, clipOffset is 0, which drops only rectangles at or below zero.
                if (Math.Max(lower, upper) <= clipOffset)
                {
                    continue;
                }
                if (isInternalLink && !string.IsNullOrEmpty(destinationName))
                {
                    float x = (float)(left * scale);
                    // Converts the rectangle's upper edge to a top-down y inside the drawn page.
                    // Example: bottom 1000, upper 400, scale 0.5 give y 800.
                    float y = (float)(bottom - upper * scale);
                    float width = (float)((right - left) * scale);
                    float height = (float)((upper - lower) * scale);
                    // The location is recorded even when the name does not resolve. In that case
                    // the annotation itself is not attached to the target page.
                    linkContext.AddLocation(destinationName, targetPageIndex, new RectangleF(x, y, width, height));
                    string resolved = linkContext.Resolve(destinationName);
                    if (resolved != null)
                    {
                        // Resolved values with this prefix replace the action with an entry
                        // holding the rest of the string after its first character. Any other
                        // value overwrites the action's URI.
                        if (resolved.StartsWith(StringResolver.Decode(-75684154)))
                        {
                            annotation.RemoveNamed(StringResolver.Decode(-75685348));
                            annotation[StringResolver.Decode(-75576531)] = new ObjectUri(resolved.Substring(1));
                        }
                        else
                        {
                            NamedObjectTable existingAction = annotation.GetItem(StringResolver.Decode(-75685348)) as NamedObjectTable;
                            if (existingAction != null)
                            {
                                existingAction[StringResolver.Decode(-75563713)] = new TextString(resolved);
                            }
                        }
                        // ScaleRectangle writes into the same rect array that was read from the
                        // annotation.
                        ScaleRectangle(annotation, rect, left, lower, right, upper, scale, options.Offset, verticalOffset);
                        ((DocumentPage)targetPage).GetChildElements().AddItem(new WrappedSource(annotation));
                    }
                }
                else
                {
                    ScaleRectangle(annotation, rect, left, lower, right, upper, scale, options.Offset, verticalOffset);
                    if (isPageLink)
                    {
                        // A page link with an empty target is dropped. It is neither deferred nor
                        // attached.
                        if (!string.IsNullOrEmpty(linkTarget))
                        {
                            // The destination y is top-down on the target page, computed the same
                            // way as the internal-link y above.
                            float offsetY = bottom - (float)upper * scale;
                            pendingLinks.Add(new PendingLink(pageIndex, offsetY, linkTarget, targetPage));
                        }
                    }
                    else
                    {
                        ((DocumentPage)targetPage).GetChildElements().AddItem(new WrappedSource(annotation));
                    }
                }
            }
        }
        catch (Exception ex)
        {
            DiagnosticLog.Write(string.Format("Annotations on page {0} could not be copied: {1}", pageIndex, ex.Message));
        }
    }

    /// <summary>
    /// Finds a query parameter by name without caring about case and returns its unescaped value.
    /// It returns an empty string when the key has no '=', and null when the query is null or empty
    /// or the key is absent. The first match wins. Example: "?a=1&amp;B=x%20y" with "b" gives "x
    /// y".
    /// </summary>
    internal static string GetQueryParam(string query, string name)
    {
        if (string.IsNullOrEmpty(query))
        {
            return null;
        }
        if (query[0] == '?')
        {
            query = query.Substring(1);
        }
        foreach (string text in query.Split(new char[]
        {
                '&'
        }))
        {
            int separator = text.IndexOf('=');
            if (string.Equals(UnescapeQueryValue((separator < 0) ? text : text.Substring(0, separator)), name, StringComparison.OrdinalIgnoreCase))
            {
                if (separator >= 0)
                {
                    return UnescapeQueryValue(text.Substring(separator + 1));
                }
                return string.Empty;
            }
        }
        return null;
    }

    private static string UnescapeQueryValue(string value)
    {
        string text = value;
        // '+' becomes a space before percent-decoding, so "a+b%2B" gives "a b+". Doing it in the
        // other order would also turn the decoded '+' into a space.
        return Uri.UnescapeDataString(text.Replace('+', ' '));
    }

    /// <summary>
    /// Maps the bottom-up rectangle into target space: x becomes v*scale + offsetX and y becomes
    /// v*scale + offsetY. Example: lower 100, scale 0.5, offsetY 220 give 270.
    /// </summary>
    private static void ScaleRectangle(NamedObjectTable annotation, PdfArray rect, double left, double lower, double right, double upper, float scale, int offsetX, double offsetY)
    {
        rect[0] = new DoubleOperand(left * scale + offsetX);
        rect[1] = new DoubleOperand(lower * scale + offsetY);
        rect[2] = new DoubleOperand(right * scale + offsetX);
        rect[3] = new DoubleOperand(upper * scale + offsetY);
        annotation[StringResolver.Decode(-75575781)] = rect;
    }

    internal static string Truncate(string value, int maxLength)
    {
        // A null value, or a maxLength of 0 or less, leaves the value unchanged.
        if (value != null && maxLength > 0 && value.Length > maxLength)
        {
            return value.Substring(0, maxLength);
        }
        return value;
    }

    private static void AddPendingLinks(Document2 target, List<PendingLink> links)
    {
        // Links are registered in the order set by PendingLink.Compare, not in the order they were
        // found.
        links.Sort(new Comparison<PendingLink>(PendingLink.Compare));
        foreach (PendingLink link in links)
        {
            // Each link becomes a destination at x 0 and its recorded top-down y on its owner
            // page, registered under its target name.
            ActionTarget destination = target.AddPathPointPair(link.Owner, new PointF(0f, link.OffsetY));
            target.AddNamedReference(link.Target, destination);
        }
    }

    /// <summary>
    /// Copies the source's named destinations into the target. Each one is pointed at the target
    /// page and offset that pageOffsets returns for its source page index. Entries that cannot be
    /// resolved are skipped, and each failure is logged on its own without stopping the others.
    /// </summary>
    private static void RelocateDestinations(Document2 target, Document2 source, RenderOptions options, float scale, ItemProvider pageOffsets, bool logDetails)
    {
        NamedObjectTable destinations = source.GetTrailer().GetDestinations();
        if (destinations == null)
        {
            return;
        }
        foreach (ObjectUri name in destinations.GetKeys())
        {
            try
            {
                PdfArray destination = PdfWriter.ResolveIndirect(destinations[name]) as PdfArray;
                if (destination == null || destination.Count < 2)
                {
                    continue;
                }
                WrappedSource pageReference = destination[0] as WrappedSource;
                if (pageReference == null)
                {
                    continue;
                }
                PdfPage5 sourcePage = pageReference.Inner() as PdfPage5;
                if (sourcePage == null)
                {
                    continue;
                }
                int pageIndex = source.GetPageTree().IndexOf(sourcePage);
                if (pageIndex < 0)
                {
                    continue;
                }
                // The delegate maps a source page index to a target page and a vertical offset. A
                // null page means the source page was not placed.
                KeyValuePair<PdfPage2, float> placement = pageOffsets.Invoke(pageIndex);
                if (placement.Key == null)
                {
                    continue;
                }
                destination[0] = new WrappedSource((DocumentPage)placement.Key);
                ObjectUri fitType = destination[1] as ObjectUri;
                // Only this fit type with at least four entries has its coordinates moved. Every
                // other destination is copied with just its page reference replaced.
                if (fitType != null && fitType.GetPath().ToUpper() == StringResolver.Decode(-75577168) && destination.Count >= 4)
                {
                    float weight = options.Weight;
                    double left = PdfWriter.GetNumericValue(destination[2]);
                    // With weight 1 both branches give left*scale, and Offset is then added.
                    // Example: left 100, scale 0.5, Offset 10 give 60.
                    double newLeft = (weight == 1f ? left * scale : left * weight * scale) + options.Offset;
                    destination[2] = new DoubleOperand(newLeft);
                    double top = PdfWriter.GetNumericValue(destination[3]);
                    double pageHeight = source.GetPageTree()[pageIndex].GetRenderer().GetVisibleBounds().Height;
                    // Blends the top toward the page height by the weight. Example: page height
                    // 800, weight 0.5, top 600 give 400+300 = 700. With scale 0.5, Depth 20 and a
                    // placement offset of 100, the new top is 470.
                    double weightedTop = weight == 1f ? top : pageHeight * (1f - weight) + top * weight;
                    double newTop = weightedTop * scale + options.Depth + placement.Value;
                    destination[3] = new DoubleOperand(newTop);
                    if (logDetails)
                    {
                        DiagnosticLog.Write(string.Format(StringResolver.Decode(-75905353), new object[] { name.GetPath(), pageIndex, left, newLeft, options.Offset, top, weightedTop, newTop, weight, scale, options.Depth, pageHeight }));
                    }
                }
                target.GetTrailer().GetDestinations().AddItem(name, destination);
            }
            catch (Exception ex)
            {
                DiagnosticLog.Write(string.Format(StringResolver.Decode(-75905147), name != null ? name.GetPath() : StringResolver.Decode(-75905102), ex.Message));
            }
        }
        // Outline and link fixups run once, after every destination has been processed.
        DocumentFixups.FixOutlines(target);
        DocumentFixups.FixLinks(target);
    }

    public static float GetTotalHeight(Document2 document, float width)
    {
        return PageLayoutBuilder.MeasureHeight(document, width, document.GetPageTree().Count);
    }

    /// <summary>
    /// Sums the page heights, each scaled so the page is width wide. Example: a 600x800 page at
    /// width 300 adds 400. pageCount is clamped to the page count, zero-width pages add nothing,
    /// and a count of 0 or less returns 0.
    /// </summary>
    public static float MeasureHeight(Document2 document, float width, int pageCount)
    {
        float height = 0f;
        if (pageCount > document.GetPageTree().Count)
        {
            pageCount = document.GetPageTree().Count;
        }
        for (int pageIndex = 0; pageIndex < pageCount; pageIndex++)
        {
            SizeF pageSize = document.GetPageTree()[pageIndex].GetSize();
            if (pageSize.Width > 0f)
            {
                height += pageSize.Height * width / pageSize.Width;
            }
        }
        return height;
    }

    private sealed partial class PendingLink
    {
        /// <summary>
        /// Source page index the link was found on.
        /// </summary>
        public readonly int PageIndex;
        /// <summary>
        /// Top-down y of the link's upper edge on Owner, in target units.
        /// </summary>
        public readonly float OffsetY;
        /// <summary>
        /// Name the destination is registered under.
        /// </summary>
        public readonly string Target;
        public readonly PdfPage2 Owner;
        public PendingLink(int pageIndex, float offsetY, string target, PdfPage2 owner)
        {
            this.PageIndex = pageIndex;
            this.OffsetY = offsetY;
            this.Target = target;
            this.Owner = owner;
        }
    }

    internal sealed partial class LinkContext
    {
        private readonly Dictionary<string, string> _idDictionary = new Dictionary<string, string>();
        /// <summary>
        /// Maps each key to a list of page-index and rectangle pairs, so one key can hold several
        /// entries.
        /// </summary>
        private readonly Dictionary<string, System.Collections.Generic.List<KeyValuePair<int, RectangleF>>> _dictionary = new Dictionary<string, System.Collections.Generic.List<KeyValuePair<int, RectangleF>>>();
        private Newtonsoft.Json.Linq.JArray _boxGeometries;
        /// <summary>
        /// When false, CopyPageLinks never treats a URI as an internal link.
        /// </summary>
        public bool allowInternalLinks;

        public LinkContext()
        {
        }
    }

    private sealed partial class RowState
    {
        /// <summary>
        /// The RowState instance is read by the ItemProvider bound to GetPageOffset during
        /// destination relocation, after the layout loop has finished.
        /// </summary>
        public Document2 document;
        public float scale;
        public PdfPage2 template;
        public float rowHeight;
    }

    private sealed partial class ColumnState
    {
        /// <summary>
        /// Target pages in draw order, one per source page laid out, including the reused Style
        /// page.
        /// </summary>
        public System.Collections.Generic.List<PdfPage2> blocks;
        public Document2 source;
        public float zoom;
    }

    /// <summary>
    /// Returns the target page and vertical offset for a source page index. A null page marks a
    /// page that was not placed.
    /// </summary>
    private delegate KeyValuePair<PdfPage2, float> ItemProvider(int pageIndex);
}
