/*
 * Places images on the current page by funnelling every overload into DrawBitmapScaledClipped:
 * overloads that take a System.Drawing Image clone it and wrap it through ImageSourceFactory,
 * while ImageSource overloads pass the source straight on. DrawImageAt supplies -1 for the height
 * and width overrides, so the given size governs. DrawBitmapScaledClipped draws the image in
 * slices, each as tall as the room left on the current frame, and moves to the parent container's
 * renderer for each further slice. After each slice it records the placed bounds and page index on
 * the context and passes a PageRegion to fragmentHandler. Either that handler or the cache
 * callback can stop placement, and the method then returns null. DrawImageSequence converts an
 * image array the same way and hands the sources to LayoutColumn.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;

internal sealed partial class DocumentLayout : IGraphicsContext, ITextRenderer2
{
    public ImageSource PlaceImage(PointF location, Image image, SizeF size)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return Render(location, image, size, (RenderContext2)null, RectangleF.Empty);
    }

    public ImageSource Render(PointF location, Image image, SizeF size, RectangleF clip)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return Render(location, image, size, (RenderContext2)null, clip);
    }

    public ImageSource Render(PointF location, Image image, SizeF size, RenderContext2 context)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return Render(location, image, size, context, RectangleF.Empty);
    }

    public ImageSource Render(PointF location, Image image, SizeF size, RenderContext2 context, RectangleF clip)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        // The image is cloned before wrapping, so later changes to the caller's Image do not reach
        // the placed source.
        ImageSource source = ImageSourceFactory.FromImage(image.Clone() as Image);
        return DrawImageAt(location, source, size, context, clip);
    }

    public ImageSource PlaceImage(PointF location, Image image, RenderContext2 context)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return Render(location, image, SizeF.Empty, context, RectangleF.Empty);
    }

    public ImageSource DrawBitmap(PointF location, ImageSource source)
    {
        if (source == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return DrawImageAt(location, source, SizeF.Empty, (RenderContext2)null, RectangleF.Empty);
    }

    public ImageSource DrawBitmapAtSized(PointF location, ImageSource source, SizeF size)
    {
        if (source == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return DrawImageAt(location, source, size, (RenderContext2)null, RectangleF.Empty);
    }

    public ImageSource DrawBitmapAtSizedClipped(PointF location, ImageSource source, SizeF size, RectangleF clip)
    {
        if (source == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return DrawImageAt(location, source, size, (RenderContext2)null, clip);
    }

    public ImageSource DrawBitmapAtSizedStyled(PointF location, ImageSource source, SizeF size, RenderContext2 context)
    {
        if (source == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return DrawImageAt(location, source, size, context, RectangleF.Empty);
    }

    /// <summary>
    /// Passing -1 for height and width makes both overrides inactive, because
    /// DrawBitmapScaledClipped only applies them when they are greater than zero.
    /// </summary>
    public ImageSource DrawImageAt(PointF location, ImageSource source, SizeF size, RenderContext2 context, RectangleF clip)
    {
        return DrawBitmapScaledClipped(location, source, size, -1f, -1f, context, clip);
    }

    public ImageSource DrawImageScaledClipped(PointF location, Image image, SizeF size, float height, float width, RenderContext2 context, RectangleF clip)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        ImageSource source = ImageSourceFactory.FromImage(image.Clone() as Image);
        return DrawBitmapScaledClipped(location, source, size, height, width, context, clip);
    }

    public ImageSource DrawBitmapScaledClipped(PointF location, ImageSource source, SizeF size, float height, float width, RenderContext2 context, RectangleF clip)
    {
        if (source == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        // When IsEnabled3 is true nothing is drawn and the caller gets null instead of the source.
        if (source.IsEnabled3())
        {
            return null;
        }

        bool splitAcrossPages = context != null && context.__ne4411c95a47051642a5a1e72();
        // The room left on the current frame below location.Y; it caps the height of the first
        // slice.
        float availableHeight = GetScaleFactorStyled(location.Y, context);
        IGraphicsContext target = this;
        ILayoutMetrics frame = currentFrame;
        float drawnHeight = 0f;
        // With no positive size.Height, the height comes from the source's pixel count converted
        // through GetBrush; a positive height argument overrides both.
        float totalHeight = size.Height <= 0f
            ? DrawingHelpers.ConvertUnits((float)source.GetCount2(), MeasureUnit.Pixel, GetBrush())
            : size.Height;
        if (height > 0f)
        {
            totalHeight = height;
        }

        // When the wrapper's order is above 1, a cloned source is drawn and returned, while
        // kff(false) is applied to the original wrapper's inner object.
        SourceWrapper wrapper = (object)source as SourceWrapper;
        if (wrapper.GetOrder() > 1)
        {
            source = ImageSourceFactory.CloneSource(source);
            wrapper.GetInnerVp().kff(false);
        }

        // Placement stops after the first slice unless the context allows continuing; a true
        // __nbd951a15415ff836f76be66d also disables it.
        bool continueOnNextPage = true;
        if (context != null)
        {
            continueOnNextPage = context.__n81da62e3594cc8345df11f48();
            if (context.__nbd951a15415ff836f76be66d())
            {
                continueOnNextPage = false;
            }
        }

        int pageIndex = -1;
        RectangleF placedBounds = RectangleF.Empty;
        bool firstSlice = true;
        while (drawnHeight < totalHeight)
        {
            DocumentLayout layout = (object)target as DocumentLayout;
            // Example: totalHeight 900 with 600 free gives a 600 slice at location; the next frame
            // with 800 free gives min(800, 300) = 300 at (X, 0).
            float sliceHeight = Math.Min(availableHeight, totalHeight - drawnHeight);
            RectangleF sliceBounds = new RectangleF(
                firstSlice ? location : new PointF(location.X, 0f),
                new SizeF(width > 0f ? width : size.Width, sliceHeight));
            if (context != null && context.__n16dad4ad5f8ef4f5b7636174() && !context.__nbd951a15415ff836f76be66d())
            {
                // With this flag the clip is reset to the current slice each pass, so each page
                // shows only its own part of the image.
                clip = sliceBounds;
            }
            if (context != null && context.__n173931e611f75f941ca1175d() || GetAntiAlias() && IsClipped())
            {
                source.SetSource(aswd);
            }
            // EmitBlock always gets the full size and location; on later pages location.Y is
            // negative, which shifts the already drawn part above the frame.
            layout.EmitBlock(location, source, size, context, clip);
            placedBounds = sliceBounds;
            if (frame is PdfPage2)
            {
                // pageIndex keeps -1 unless the frame is a PdfPage2, and the context and
                // PageRegion receive that value.
                pageIndex = aswd.GetPageTree().__nc12d598cbf82fa0769adc1ca(frame as PdfPage2);
            }
            if (context != null)
            {
                context.__n8d1df3847bd84dd5784ded8e(placedBounds);
                context.__nada73f94f59e20098064ee22(pageIndex);
            }

            PageRegion region = new PageRegion(pageIndex, placedBounds);
            if (fragmentHandler != null)
            {
                fragmentHandler.Invoke(region);
            }
            // A handler that selects the region ends placement at once and the method returns
            // null, even if slices were already emitted.
            if (region.IsSelected())
            {
                return null;
            }
            if (!continueOnNextPage || !(currentFrame is PdfPage2))
            {
                break;
            }

            // Adding the full available height rather than the slice height is enough here,
            // because the loop ends once drawnHeight reaches totalHeight.
            drawnHeight += availableHeight;
            if (!splitAcrossPages || !(drawnHeight < totalHeight))
            {
                break;
            }

            // The cache callback can cancel before a new page is started; cancelling returns null.
            FlagHolder2 cancel = new FlagHolder2();
            if (cache != null)
            {
                cache.Invoke(cancel);
            }
            if (cancel.Enabled())
            {
                return null;
            }

            frame = GetParentContainer(frame);
            // Example: after 600 drawn, the next slice is emitted at Y = -600, so the image row
            // 600 lands at the top of the new frame.
            location.Y = -drawnHeight;
            availableHeight = frame.GetRenderer().GetScaleFactorStyled(0f, context);
            target = frame.GetRenderer();
            firstSlice = false;
        }
        return source;
    }

    public ImageSource DrawBitmapAtStyled(PointF location, ImageSource source, RenderContext2 context)
    {
        if (source == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return DrawImageAt(location, source, SizeF.Empty, context, RectangleF.Empty);
    }

    public ImageSource Render(PointF location, Image image, RenderContext2 context, RectangleF clip)
    {
        if (image == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return Render(location, image, SizeF.Empty, context, clip);
    }

    public ImageSource DrawBitmapAtStyledClipped(PointF location, ImageSource source, RenderContext2 context, RectangleF clip)
    {
        if (source == null)
        {
            throw new Exception(StringResolver.Decode(-75894604));
        }
        return DrawImageAt(location, source, SizeF.Empty, context, clip);
    }

    public ImageSource DrawImageSequence(PointF location, Image[] images, float spacing, float height, float width, RenderContext2 context, RectangleF clip, out int pageIndex, out RectangleF lastBounds, out RectangleF[] bounds)
    {
        // A null or empty array is rejected before any source is created.
        if (images == null || images.Length == 0)
        {
            throw new Exception(StringResolver.Decode(-75894338));
        }
        ImageSource[] sources = new ImageSource[images.Length];
        for (int index = 0; index < images.Length; index++)
        {
            Image image = images[index];
            // Metafiles are wrapped as given, while raster images are cloned first.
            if (!(image is Metafile))
            {
                image = image.Clone() as Image;
            }
            ImageSource source = ImageSourceFactory.FromImage(image);
            sources[index] = source;
        }
        // LayoutColumn fills pageIndex, lastBounds and bounds for the caller.
        return LayoutColumn(location, sources, spacing, height, width, context, clip, out pageIndex, out lastBounds, out bounds);
    }
}
