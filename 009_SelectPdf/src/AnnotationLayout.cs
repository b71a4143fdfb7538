/*
 * Copies the pages of a rendered document onto an output target one after another, scaling each
 * one to the output width and clipping it to a vertical band. It also carries each page's link
 * annotations over. LayoutBlocks decides how many pages to place and where each band starts and
 * ends, then draws the band and records its rectangle. It then calls AddPageLinks with the same
 * scale, offset and band, so that link areas line up with the drawn content. One LinkContext is
 * shared by all pages, and the links it collects are copied into the returned RegionSet.
 */
using System;
using System.Drawing;

internal static class AnnotationLayout
{
    public static RegionSet LayoutBlocks(Document2 document, ObjectBase target, ElementOptions options)
    {
        ColorSpace position = options.Position;
        // When the position is checked and found not visible, that range is removed from the
        // document and the position is dropped, so no page ends the loop early.
        if (options.CheckVisibility)
        {
            if (!PageLayoutHelper.IsPositionVisible(document, position, options.MinimumValue, options.MaximumValue, options.Threshold, options.Indices))
            {
                PathBuilder.RemoveRange(document, options.MinimumValue, options.MaximumValue, options.Threshold, options.Indices);
                position = null;
            }
        }

        // Only the first page is placed unless AllPages is set. With SkipWhenEmpty, an empty page
        // tree gives zero pages and an empty RegionSet.
        int pageCount = options.AllPages ? document.GetPageTree().Count : 1;
        if (options.SkipWhenEmpty && document.GetPageTree().Count == 0)
        {
            pageCount = 0;
        }

        RectangleF[] bounds = new RectangleF[pageCount];
        // Created once for the whole call, so selectors registered while placing one page stay in
        // the context for the pages after it.
        PageLayoutBuilder.LinkContext context = PageLayoutBuilder.LinkContext.Create(options.LinkMode, options.Records, options.Tag);
        int placed = 0;
        float totalHeight = 0f;
        float top = options.Top;

        for (int i = 0; i < pageCount; i++)
        {
            float pageHeight = document.GetPageTree()[i].GetSize().Height;
            // The kept band runs from clipTop up to clipBottom in page units. The first page gives
            // up options.Spacing at its upper end, and later pages keep their full height.
            float clipBottom = i == 0 ? pageHeight - options.Spacing : pageHeight;
            float clipTop = 0f;
            bool atPosition = position != null && i == position.PageIndex;
            // On the page that holds the position, StopAtPosition raises the lower end to the
            // position offset, but never above clipBottom.
            if (atPosition && options.StopAtPosition)
            {
                clipTop = Math.Min(position.Offset, clipBottom);
            }

            bool limitReached = false;
            // LineSpacing caps the total output height. Example: a cap of 1000 with 700 already
            // placed leaves 300. A page 400 wide drawn at Columns 800 has ratio 2, so clipTop
            // becomes clipBottom minus 150 and this page is the last. Less than half a unit left
            // stops the loop at once.
            if (options.LineSpacing > 0f)
            {
                float remaining = options.LineSpacing - totalHeight;
                if (remaining <= 0.5f)
                {
                    break;
                }
                float ratio = options.Columns / document.GetPageTree()[i].GetSize().Width;
                if ((clipBottom - clipTop) * ratio >= remaining - 0.5f)
                {
                    clipTop = Math.Max(clipTop, clipBottom - remaining / ratio);
                    limitReached = true;
                }
            }

            if (i > 0)
            {
                // Every page after the first calls target.Apply and is drawn from offset 0 instead
                // of options.Top.
                target.Apply();
                top = 0f;
            }

            ContentBlock section = document.GetPageTree()[i].CreateContent();
            float scale = options.Columns / section.GetSize().Width;
            // A positive CropHeight replaces any lower end set above. Example: page height 1000,
            // CropHeight 600 and scale 2 give clipTop 700.
            if (options.CropHeight > 0)
            {
                clipTop = Math.Max(0f, pageHeight - options.CropHeight / scale);
            }
            PageLayoutHelper.ClipSectionToPage(section, clipTop, clipBottom);

            PointF location = new PointF(options.Left, top);
            SizeF size = new SizeF(section.GetSize().Width * scale, section.GetSize().Height * scale);
            target.Graphics.DrawLayoutSized(location, size, section);
            bounds[i] = new RectangleF(location, size);
            placed = i + 1;
            totalHeight += size.Height;

            // Links use the same scale, offset and band as the drawn section.
            AddPageLinks(document, i, target, options, scale, top, section.GetSize().Height, clipTop, clipBottom, context);

            if (atPosition | limitReached)
            {
                break;
            }
        }

        // Bounds was sized for every page that could be placed; when the loop stops early it is
        // cut down to the pages actually drawn.
        if (placed < bounds.Length)
        {
            Array.Resize(ref bounds, placed);
        }

        RegionSet result = new RegionSet();
        result.Bounds = bounds;
        context.CopyTo(result.Links);
        return result;
    }

    private static void AddPageLinks(Document2 document, int pageIndex, ObjectBase target, ElementOptions options, float scale, float offsetY, float sectionHeight, float clipTop, float clipBottom, PageLayoutBuilder.LinkContext context)
    {
        // Any exception ends link handling for this page silently, and links added before it are
        // kept.
        try
        {
            PdfArray annotations = ((PdfPage5)(object)document.GetPageTree()[pageIndex]).GetChildElements();
            if (annotations == null)
            {
                return;
            }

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
                TextString uri = action != null ? action.GetItem(StringResolver.Decode(-75563713)) as TextString : null;
                if (uri != null && PageLayoutHelper.StartsWithIgnoreCase(uri.GetDecodedText()))
                {
                    continue;
                }

                bool isInternal = false;
                string anchorName = null;
                string selector = null;
                if (subtype == null)
                {
                    continue;
                }

                // Only annotations of one subtype, compared in lower case, that carry an action
                // entry go further.
                if (subtype.GetPath().ToLower() != StringResolver.Decode(-75567634) || !annotation.ContainsName(StringResolver.Decode(-75685348)))
                {
                    continue;
                }

                if (context.allowInternalLinks)
                {
                    NamedObjectTable linkAction = annotation.GetItem(StringResolver.Decode(-75685348)) as NamedObjectTable;
                    TextString linkTarget = linkAction != null ? linkAction.GetItem(StringResolver.Decode(-75563713)) as TextString : null;
                    // A raw target with the matching prefix yields a selector from its query. A
                    // missing parameter gives an empty string, which still takes the selector
                    // branch below but registers nothing.
                    Uri selectorUrl;
                    if (linkTarget != null && linkTarget.GetRawText().StartsWith(StringResolver.Decode(-75726900)) && Uri.TryCreate(linkTarget.GetRawText(), UriKind.Absolute, out selectorUrl))
                    {
                        selector = PageLayoutBuilder.GetQueryParam(selectorUrl.Query, StringResolver.Decode(-75951662)) ?? string.Empty;
                    }
                }

                if (options.IsItalic)
                {
                    NamedObjectTable anchorAction = annotation.GetItem(StringResolver.Decode(-75685348)) as NamedObjectTable;
                    TextString anchorTarget = anchorAction != null ? anchorAction.GetItem(StringResolver.Decode(-75563713)) as TextString : null;
                    if (anchorTarget != null)
                    {
                        string value = anchorTarget.GetRawText();
                        // A matching target marks the link internal even when the query parameter
                        // is missing. The anchor name is cut to MaxAnchorLength.
                        Uri url;
                        if (value.StartsWith(StringResolver.Decode(-75727317)) && Uri.TryCreate(value, UriKind.Absolute, out url))
                        {
                            anchorName = PageLayoutBuilder.Truncate(PageLayoutBuilder.GetQueryParam(url.Query, StringResolver.Decode(-75665529)), options.MaxAnchorLength);
                            isInternal = true;
                        }
                    }
                }

                // Without AddLinks, an annotation is kept only if it gives an anchor name or a
                // selector.
                if (!options.AddLinks && string.IsNullOrEmpty(anchorName) && selector == null)
                {
                    continue;
                }
                if (rect == null || rect.Count < 4)
                {
                    continue;
                }

                double left = PdfWriter.GetNumericValue(rect[0]);
                double bottom = PdfWriter.GetNumericValue(rect[1]);
                double right = PdfWriter.GetNumericValue(rect[2]);
                double top = PdfWriter.GetNumericValue(rect[3]);

                RectangleF area;
                // The rectangle is clipped to the band and measured down from clipBottom. Example:
                // bottom 100 and top 300 in band 150 to 400 give an area 100 down and 150 high. A
                // rectangle wholly outside the band is skipped.
                if (options.IsUnderlined)
                {
                    double low = Math.Max(Math.Min(bottom, top), (double)clipTop);
                    double high = Math.Min(Math.Max(bottom, top), (double)clipBottom);
                    if (high <= low)
                    {
                        continue;
                    }
                    area = new RectangleF((float)left, (float)(clipBottom - high), (float)(right - left), (float)(high - low));
                }
                else
                {
                    // This rectangle is not clipped; its top edge is measured down from the
                    // section height.
                    area = new RectangleF((float)left, (float)(sectionHeight - top), (float)(right - left), (float)(top - bottom));
                }

                // Maps the area to output coordinates. Example: area (10, 100, 50, 150) with scale
                // 2, Left 20 and offset 0 becomes (40, 200, 100, 300).
                RectangleF bounds = new RectangleF(area.X * scale + options.Left, area.Y * scale + offsetY, area.Width * scale, area.Height * scale);

                if (selector != null)
                {
                    // The region is registered before Resolve is called. A shape is added only
                    // when the resolved value is non-empty and lacks the excluded prefix.
                    if (selector.Length > 0 && target.Page != null)
                    {
                        context.Register(selector, target.PageNumber, bounds);
                    }
                    string resolved = selector.Length > 0 ? context.Resolve(selector) : null;
                    if (options.AddLinks && target.Page != null && !string.IsNullOrEmpty(resolved) && !resolved.StartsWith(StringResolver.Decode(-75684154)))
                    {
                        target.Target.AddShape(target.Page, bounds, resolved);
                    }
                }
                else
                {
                    string link = string.Empty;
                    NamedObjectTable linkAction = annotation.GetItem(StringResolver.Decode(-75685348)) as NamedObjectTable;
                    if (linkAction != null && linkAction.ContainsName(StringResolver.Decode(-75563713)))
                    {
                        link = (linkAction.GetItem(StringResolver.Decode(-75563713)) as TextString).GetDecodedText();
                    }

                    if (!string.IsNullOrEmpty(link))
                    {
                        if (isInternal)
                        {
                            // An internal link becomes a named destination at x 0 and the link's
                            // top y; no clickable shape is added.
                            if (!string.IsNullOrEmpty(anchorName) && target.Page != null)
                            {
                                ActionTarget destination = target.Target.AddPathPointPair(target.Page, new PointF(0f, bounds.Y));
                                target.Target.AddNamedReference(anchorName, destination);
                            }
                        }
                        else if (target.Page != null)
                        {
                            target.Target.AddShape(target.Page, bounds, link);
                        }
                        else
                        {
                            // With no current page, the link is stored as PositionedText on the
                            // layout's host element. If that host is missing, the link is dropped.
                            DocumentLayout layout = target.Graphics as DocumentLayout;
                            DrawingElement host = layout != null ? layout.Host() as DrawingElement : null;
                            if (host != null)
                            {
                                host.GetAnnotations().Add(new PositionedText(bounds, link));
                            }
                        }
                    }
                }
            }
        }
        catch
        {
        }
    }
}
