/*
 * Turns one page of a loaded document into a bitmap or an EMF+ metafile, and finds text on pages
 * as highlight rectangles. Every render path builds a fresh PageLayout9 for the page and sizes its
 * surface from the media box when it differs from the crop box, otherwise from the page bounds. It
 * then paints white, shifts and scales the Graphics, runs PageRenderer4 under the invariant
 * culture, and turns the finished bitmap by the page rotation. Search runs in two stages:
 * SearchPageRange or SearchTermRange first screen each page's cached plain text, then
 * FindHighlightsOnPage re-renders the matching pages to get per-element positions. The hits pile
 * up in the shared matches list until a CollectResults overload drops overlapping rectangles and
 * clears both matches and pageTextCache, so every public search call pairs one range search with
 * one collection.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;

/// <summary>
/// Instances hold state across calls: the zoom factor, the helper passed to each renderer, the
/// pending search matches and the per-page text cache. Parallel search tasks started by one call
/// all write to that same state.
/// </summary>
internal sealed class PageSearcher
{
    /// <summary>
    /// FindHighlightsOnPage locks this object around ExtractPageText. That method clears the static
    /// PageRenderer4.Commands collection and overwrites searchText, so concurrent page searches
    /// take turns there.
    /// </summary>
    private object syncRoot = new object();

    /// <summary>
    /// Converts media-box extents given in MeasureUnit2.Point through ToBase before they are
    /// multiplied by zoom, scale or a DPI ratio to size a bitmap.
    /// </summary>
    private DpiConverter converter = new DpiConverter();
    /// <summary>
    /// The same helper instance is handed to every PageRenderer4 built here. The search paths
    /// create a new NoOpHelper if it has been set to null.
    /// </summary>
    private NoOpHelper helper = new NoOpHelper();
    /// <summary>
    /// Collects the DrawItem hits appended by SearchPageRange and SearchTermRange. It stays filled
    /// until a CollectResults overload reads it and clears it, so a range search followed by
    /// another range search without a collection in between merges their hits.
    /// </summary>
    private MatchList matches = new MatchList();
    /// <summary>
    /// Holds the text argument of the most recent ExtractPageText call.
    /// </summary>
    internal string searchText;
    /// <summary>
    /// Multiplier for the bitmap size and the drawing scale in RenderBitmap, RenderMetafile and the
    /// text-extraction renders. RenderBitmapWithResolution also applies it through ScaleTransform
    /// on top of its DPI sizing. The default of 1 keeps the page at its base size.
    /// </summary>
    internal float zoom = 1;
    /// <summary>
    /// Filled by LoadPageLayouts and walked by FindTextRectanglesInDocument, which uses its count
    /// as the number of pages to search.
    /// </summary>
    List<PageLayout9> pageLayouts;
    // 页面文本缓存：避免在并行/遍历中重复提取整页纯文本
    private Dictionary<int, string> pageTextCache = new Dictionary<int, string>();
    public PageSearcher()
    {

    }

    /// <summary>
    /// Replaces pageLayouts with a new list of layouts, one for each index below
    /// GetPdfaValidationCount(). Each layout is loaded with the false flag, the same first-pass
    /// load the render methods start with.
    /// </summary>
    private void LoadPageLayouts(PdfDocument3 document)
    {
        pageLayouts = new List<PageLayout9>();
        for (int i = 0; i < document.GetPdfaValidationCount(); i++)
        {
            DocumentCanvas page = document.GetPages()[i];
            PageLayout9 layout = new PageLayout9(page);
            layout.LoadPageContent(page, false);
            pageLayouts.Add(layout);
        }
    }

    /// <summary> 获取单页的img </summary>
    /// <param name="page">page</param>
    internal Bitmap RenderBitmap(DocumentCanvas page, PdfDocument3 document)
    {
        // The first load passes false; the page data is checked below and loaded again with true
        // only if it is still null.
        PageLayout9 layout = new PageLayout9(page);
        layout.LoadPageContent(page, false);

        Bitmap bitmap;
        // An empty media box sends sizing to the page bounds. A media box that equals the crop box
        // does the same, so only a distinct media box changes the output size.
        if (layout.GetMediaBox() != System.Drawing.RectangleF.Empty)
        {
            if (layout.GetMediaBox() != layout.GetCropBox())
            {
                // The width is the media box's Width minus its X, converted from points and then
                // multiplied by zoom. The int cast truncates, so 100.9 pixels becomes a
                // 100-pixel-wide bitmap.
                var width = (int)(converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point) * zoom);
                var height = (int)(converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point) * zoom);
                bitmap = new Bitmap(width, height);
            }
            else
            {
                // Page-bounds sizing: with bounds 800 by 1000 and zoom 1.5 the bitmap is 1200 by
                // 1500 pixels.
                var width = (int)(layout.GetPageBounds().Width * zoom);
                var height = (int)(layout.GetPageBounds().Height * zoom);
                bitmap = new Bitmap(width, height);
            }
        }
        else
        {
            var width = (int)(layout.GetPageBounds().Width * zoom);
            bitmap = new Bitmap(width, (int)(layout.GetPageBounds().Height * zoom));//修正为像素个数
        }
        using (Graphics graphics = Graphics.FromImage(bitmap))
        {
            graphics.TranslateTransform(0, 0);
            // The background is painted before any transform is applied, so this rectangle is in
            // plain bitmap pixels and covers the whole bitmap.
            graphics.FillRectangle(Brushes.White, 0, 0, bitmap.Width, bitmap.Height);
            // This uses the same test as the sizing branch: the media box's origin is moved to the
            // top-left when the media box is distinct, otherwise the crop box's origin is. The
            // offset is the box's X and Y times 1.333, negated.
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                graphics.TranslateTransform(-(float)(layout.GetMediaBox().X * 1.333), -(float)(layout.GetMediaBox().Y * 1.333));
            }
            else
            {
                graphics.TranslateTransform(-(float)(layout.GetCropBox().X * 1.333), -(float)(layout.GetCropBox().Y * 1.333));
            }
            // ScaleTransform prepends by default, so drawing coordinates are multiplied by zoom
            // first and the box offset set above is then applied unscaled.
            graphics.ScaleTransform(zoom, zoom);
            // If the first-pass load left no page data, the content is loaded again with true
            // before the renderer is built from it.
            if (layout.GetPageData() == null)
            {
                layout.LoadPageContent(page, true);
            }
            PageRenderer4 renderer;
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                // The media-box height is multiplied by zoom before conversion and divided by zoom
                // again when passed on, so the renderer receives a height without the zoom in it.
                // With zoom 2, the product is divided back by 2.
                float pageHeight = converter.ToBase((layout.GetMediaBox().Height - layout.GetMediaBox().Y) * zoom, MeasureUnit2.Point);
                renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), graphics, true, helper, pageHeight / zoom);
            }
            else
            {
                renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), graphics, true, helper, layout.GetPageHeight());
            }
            // The rotation angle, the zoom and the document's font resources are passed to the
            // renderer through its assr, asss and assn fields before Render is called.
            renderer.assr = (float)layout.GetRotationAngle();
            renderer.asss = zoom;
            renderer.assn = document.FontResources;
            // Render runs under the invariant culture so that any number formatting or parsing
            // inside it does not depend on the thread's regional settings. The previous culture is
            // put back as soon as Render returns.
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
            renderer.Render();
            Thread.CurrentThread.CurrentCulture = culture;
        }
        // The page is drawn unrotated and the finished bitmap is then turned. A 90 or 270 rotation
        // swaps the bitmap's width and height, so a 1200 by 1500 render comes back as 1500 by
        // 1200. Any other angle leaves the bitmap as drawn.
        if (layout.GetRotationAngle() == 90)
        {
            bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone);
        }
        else if (layout.GetRotationAngle() == 180)
        {
            bitmap.RotateFlip(RotateFlipType.Rotate180FlipNone);
        }
        else if (layout.GetRotationAngle() == 270)
        {
            bitmap.RotateFlip(RotateFlipType.Rotate270FlipNone);
        }

        return bitmap;
    }
    /// <summary>
    /// 获取单页的metafile
    /// </summary>
    /// <param name="page">page</param>
    internal Metafile RenderMetafile(DocumentCanvas page)
    {
        PageLayout9 layout = new PageLayout9(page);
        layout.LoadPageContent(page, false);
        Bitmap bitmap = null;
        if (layout.GetMediaBox() != RectangleF.Empty)
        {
            if (layout.GetMediaBox() != layout.GetCropBox())
            {
                bitmap = new Bitmap((int)(converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point) * zoom),
                                (int)(converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point) * zoom));
            }
            else
            {
                bitmap = new Bitmap((int)(layout.GetPageBounds().Width * zoom),
                                (int)(layout.GetPageBounds().Height * zoom));
            }
        }
        else
        {
            bitmap = new Bitmap((int)(layout.GetPageBounds().Width * zoom),
                            (int)(layout.GetPageBounds().Height * zoom));
        }
        // The frame spans the whole reference bitmap in pixels; a 1200 by 1500 bitmap gives a
        // frame of 0, 0, 1200, 1500 with MetafileFrameUnit.Pixel.
        var frame = new RectangleF(0f, 0f, bitmap.Size.Width, bitmap.Size.Height);
        using (bitmap)
        using (var referenceGraphics = Graphics.FromImage(bitmap))
        {
            // GetHdc locks the reference Graphics until ReleaseHdc is called, so the handle is
            // released right after the Metafile constructor has used it to fix the reference
            // resolution.
            IntPtr hdc = referenceGraphics.GetHdc();
            using (var stream = new MemoryStream())
            {
                new DpiConverter().FromBase((float)layout.GetPageHeight(), MeasureUnit2.Point);
                var metafile = new Metafile(stream, hdc, frame, MetafileFrameUnit.Pixel, EmfType.EmfPlusOnly);

                referenceGraphics.ReleaseHdc(hdc);
                // Drawing on a Graphics created from a Metafile records the calls instead of
                // rasterising them. The recording is only complete once this Graphics is disposed,
                // which happens before the metafile is returned.
                using (var graphics = Graphics.FromImage(metafile))
                {
                    graphics.TranslateTransform(0, 0);
                    graphics.FillRectangle(Brushes.White, 0, 0, frame.Width, frame.Height);
                    if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
                    {
                        graphics.TranslateTransform(-(float)(layout.GetMediaBox().X * 1.333), -(float)(layout.GetMediaBox().Y * 1.333));
                    }
                    else
                    {
                        graphics.TranslateTransform(-(float)(layout.GetCropBox().X * 1.333), -(float)(layout.GetCropBox().Y * 1.333));
                    }
                    graphics.ScaleTransform(zoom, zoom);
                    if (layout.GetPageData() == null)
                    {
                        layout.LoadPageContent(page, true);
                    }
                    PageRenderer4 renderer;
                    if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
                    {
                        // Unlike RenderBitmap, this height is converted without any zoom factor,
                        // and it goes to the constructor overload whose height argument comes
                        // before the helper.
                        float pageHeight = converter.ToBase((layout.GetMediaBox().Height - layout.GetMediaBox().Y), MeasureUnit2.Point);
                        renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), graphics, true, pageHeight, helper);
                    }
                    else
                    {
                        renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), graphics, true, layout.GetPageHeight(), helper);
                    }
                    renderer.assr = (float)layout.GetRotationAngle();

                    var culture = Thread.CurrentThread.CurrentCulture;
                    Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
                    renderer.Render();
                    Thread.CurrentThread.CurrentCulture = culture;
                    // Empties the static PageRenderer4.Commands collection so the next render on
                    // any instance starts without this page's commands.
                    PageRenderer4.Commands.Clear();
                }

                return metafile;
            }
        }
    }

    /// <summary>
    /// 获取单页的img
    /// </summary>
    /// <param name="page">page</param>
    internal Bitmap RenderBitmapWithResolution(DocumentCanvas page, float dpiX, float dpiY, PdfDocument3 document)
    {
        PageLayout9 layout = new PageLayout9(page);
        layout.LoadPageContent(page, false);
        // Getting a Graphics for the zero window handle gives the desktop, whose DpiX and DpiY
        // serve as the denominators for the page-bounds sizing, the background rectangle and the
        // renderer height below.
        System.Drawing.Graphics screen = System.Drawing.Graphics.FromHwnd(System.IntPtr.Zero);
        Bitmap bitmap;
        if (layout.GetMediaBox() != RectangleF.Empty)
        {
            if (layout.GetMediaBox() != layout.GetCropBox())
            {
                bitmap = new Bitmap((int)(converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point) * dpiX / 96),
                                (int)(converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point) * dpiY / 96));
            }
            else
            {
                bitmap = new Bitmap((int)(layout.GetPageBounds().Width * dpiX / screen.DpiX),
                                (int)(layout.GetPageBounds().Height * dpiY / screen.DpiY));//修正为像素个数
            }
        }
        else
        {
            bitmap = new Bitmap((int)(layout.GetPageBounds().Width * dpiX / screen.DpiX),
                            (int)(layout.GetPageBounds().Height * dpiY / screen.DpiY));//修正为像素个数
        }

        // SetResolution changes only the bitmap's DPI metadata. The pixel dimensions were already
        // fixed when the bitmap was created.
        bitmap.SetResolution(dpiX, dpiY);
        var graphics = Graphics.FromImage(bitmap);
        try
        {
            graphics.TranslateTransform(0, 0);
            // The background is painted in untransformed bitmap pixels and covers the whole bitmap.
            graphics.FillRectangle(Brushes.White, 0, 0, bitmap.Width, bitmap.Height);
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                graphics.TranslateTransform(-(float)(layout.GetMediaBox().X * 1.333), -(float)(layout.GetMediaBox().Y * 1.333));
            }
            else
            {
                graphics.TranslateTransform(-(float)(layout.GetCropBox().X * 1.333), -(float)(layout.GetCropBox().Y * 1.333));
            }
            // Drawing is scaled by the zoom field here, not by the DPI ratio; the DPI ratio only
            // reaches the renderer through the page height passed to it.
            graphics.ScaleTransform(zoom, zoom);
            if (layout.GetPageData() == null)
            {
                layout.LoadPageContent(page, true);
            }
            PageRenderer4 renderer;
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                // The media-box height is multiplied by zoom, converted, and then scaled by
                // dpiY/96. At dpiY 144 a converted height of 1000 becomes 1500.
                float pageHeight = converter.ToBase((layout.GetMediaBox().Height - layout.GetMediaBox().Y) * zoom, MeasureUnit2.Point);
                renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), graphics, true, helper, pageHeight * dpiY / 96);
            }
            else
            {
                renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), graphics, true, helper, layout.GetPageHeight() * dpiY / screen.DpiY);
            }
            // isHyphenated is true only while Render runs and is set back to false afterwards, so
            // later renders using this renderer object do not carry the flag.
            renderer.isHyphenated = true;
            renderer.assr = (float)layout.GetRotationAngle();
            renderer.asss = zoom;
            renderer.assn = document.FontResources;
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
            renderer.Render();
            renderer.isHyphenated = false;
            Thread.CurrentThread.CurrentCulture = culture;
            // The rotation is applied inside the try block, before the Graphics is disposed in the
            // finally block; the order of angles checked matches RenderBitmap.
            if (layout.GetRotationAngle() == 90)
            {
                bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone);
            }
            else if (layout.GetRotationAngle() == 180)
            {
                bitmap.RotateFlip(RotateFlipType.Rotate180FlipNone);
            }
            else if (layout.GetRotationAngle() == 270)
            {
                bitmap.RotateFlip(RotateFlipType.Rotate270FlipNone);
            }
            // After the bitmap is finished, the method releases the layout and clears its page
            // data through aqeo(). It also calls mrx() on the resource map, disposes the canvas
            // returned by CreateCanvas and resets the renderer, leaving only the bitmap
            // referenced.
            layout.ReleaseResources();
            if (layout.GetPageData() != null) layout.GetPageData().aqeo().Clear();
            if (layout.GetResourceMap() != null) layout.GetResourceMap().mrx();
            if (layout.CreateCanvas() != null) layout.CreateCanvas().Dispose();
            renderer.Reset(false);
            renderer = null;
        }
        finally { if (graphics != null) ((IDisposable)graphics).Dispose(); screen.Dispose(); }
        return bitmap;
    }

    /// <summary>
    /// 获取单页的img
    /// </summary>
    /// <param name="page">Single page</param>
    /// <param name="size">Size of output image</param>
    internal Bitmap RenderBitmapToSize(DocumentCanvas page, SizeF size, bool keepAspectRatio, PdfDocument3 document)
    {
        DocumentCanvas source = page;
        PageLayout9 layout = new PageLayout9(source);
        layout.LoadPageContent(source, false);

        float scaleX = 1f;

        float scaleY = 1f;
        float scale = 1f;
        Bitmap bitmap = null;
        if (!keepAspectRatio)
        {
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                // The divisor is the converted media-box extent cast to int, so a 612.7 extent
                // divides as 612.
                scaleX = size.Width / (int)converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point);
                scaleY = size.Height / (int)converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point);
            }
            else
            {
                scaleX = size.Width / layout.GetPageWidth();
                scaleY = size.Height / layout.GetPageHeight();
            }
        }
        else
        {
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                scaleX = size.Width / (int)converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point);
                scaleY = size.Height / (int)converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point);
            }
            else
            {
                scaleX = size.Width / layout.GetPageWidth();
                scaleY = size.Height / layout.GetPageHeight();
            }
            // Picking the smaller factor keeps the whole page inside the requested box. On a tie,
            // scaleY is used, which has the same value.
            if (scaleX < scaleY)
            {
                scale = scaleX;
            }
            else
            {
                scale = scaleY;
            }
        }
        // The bitmap is sized from the same extents the factors were computed from. Without
        // keepAspectRatio each axis uses its own factor, so the result stretches to the requested
        // width and height.
        if (keepAspectRatio)
        {
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                bitmap = new Bitmap((int)(converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point) * scale),
                                (int)(converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point) * scale));
            }
            else
            {
                bitmap = new Bitmap((int)(layout.GetPageBounds().Width * scale),
                            (int)(layout.GetPageBounds().Height * scale));
            }
        }
        else
        {
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                bitmap = new Bitmap((int)(converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point) * scaleX),
                                (int)(converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point) * scaleY));
            }
            else
            {
                bitmap = new Bitmap((int)(layout.GetPageBounds().Width * scaleX),
                            (int)(layout.GetPageBounds().Height * scaleY));
            }
        }

        Graphics graphics = Graphics.FromImage(bitmap);
        try
        {
            if (keepAspectRatio)
            {
                // The white fill uses the page-bounds extents times the chosen factor, truncated
                // to whole pixels, and is drawn before any transform is set.
                graphics.FillRectangle(Brushes.White, 0, 0, (int)(layout.GetPageBounds().Width * scale), (int)(layout.GetPageBounds().Height * scale));
            }
            else
            {
                graphics.FillRectangle(Brushes.White, 0, 0, (int)(layout.GetPageBounds().Width * scaleX), (int)(layout.GetPageBounds().Height * scaleY));
            }
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                graphics.TranslateTransform(-(float)(layout.GetMediaBox().X * 1.333), -(float)(layout.GetMediaBox().Y * 1.333));
            }
            else
            {
                graphics.TranslateTransform(-(float)(layout.GetCropBox().X * 1.333), -(float)(layout.GetCropBox().Y * 1.333));
            }
            // With keepAspectRatio the drawing is scaled uniformly; otherwise it is stretched
            // independently on each axis to match the bitmap.
            if (!keepAspectRatio)
                graphics.ScaleTransform(scaleX, scaleY);
            else
                graphics.ScaleTransform(scale, scale);
            if (layout.GetPageData() == null)
            {
                layout.LoadPageContent(source, true);
            }
            PageRenderer4 renderer;
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                // The same divide-back pattern as RenderBitmap, using scale instead of zoom. When
                // keepAspectRatio is false, scale stays 1.
                float pageHeight = converter.ToBase((layout.GetMediaBox().Height - layout.GetMediaBox().Y) * scale, MeasureUnit2.Point);
                renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), graphics, true, helper, pageHeight / scale);
            }
            else
            {
                renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), graphics, true, helper, layout.GetPageHeight());
            }
            renderer.assr = (float)layout.GetRotationAngle();
            // asss receives the uniform scale, which stays 1 in the stretched mode even though the
            // Graphics carries scaleX and scaleY.
            renderer.asss = scale;
            renderer.assn = document.FontResources;
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
            renderer.Render();
            Thread.CurrentThread.CurrentCulture = culture;
            graphics.Dispose();
        }
        finally { if (graphics != null) ((IDisposable)graphics).Dispose(); }

        // The rotation happens after the Graphics has been released, with the same effect as the
        // other bitmap paths: 90 and 270 swap width and height.
        if (layout.GetRotationAngle() == 90)
        {
            bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone);
        }
        else if (layout.GetRotationAngle() == 270)
        {
            bitmap.RotateFlip(RotateFlipType.Rotate270FlipNone);
        }
        else if (layout.GetRotationAngle() == 180)
        {
            bitmap.RotateFlip(RotateFlipType.Rotate180FlipNone);
        }
        return bitmap;
    }

    /// <summary>
    /// Combines fitting to a size with an output resolution. The scale factors are computed exactly
    /// as in RenderBitmapToSize, and the pixel size is then multiplied by dpi/96 as well. For an
    /// 800-wide page, a 400-wide target with the smaller ratio on that axis, and dpiX 192, the
    /// width is 800 × 2 × 0.5, which is 800 pixels. The drawing transform uses only the scale
    /// factors; the DPI reaches the renderer through the height argument.
    /// </summary>
    internal Bitmap RenderBitmapToSizeWithDpi(DocumentCanvas page, SizeF size, float dpiX, float dpiY, bool keepAspectRatio, PdfDocument3 document)
    {
        DocumentCanvas source = page;
        PageLayout9 layout = new PageLayout9(source);
        layout.LoadPageContent(source, false);
        float scaleX = 1;
        float scaleY = 1;
        float scale = 1;

        Bitmap bitmap = null;
        if (!keepAspectRatio)
        {
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                scaleX = size.Width / (int)converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point);
                scaleY = size.Height / (int)converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point);
            }
            else
            {
                scaleX = size.Width / layout.GetPageWidth();
                scaleY = size.Height / layout.GetPageHeight();
            }
        }
        else
        {
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                scaleX = size.Width / (int)converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point);
                scaleY = size.Height / (int)converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point);
            }
            else
            {
                scaleX = size.Width / layout.GetPageWidth();
                scaleY = size.Height / layout.GetPageHeight();
            }
            if (scaleX < scaleY)
            {
                scale = scaleX;
            }
            else
            {
                scale = scaleY;
            }
        }
        if (keepAspectRatio)
        {
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                bitmap = new Bitmap((int)(converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point) * dpiX / 96 * scale),
                                (int)(converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point) * dpiY / 96 * scale));
                // Each branch stamps dpiX and dpiY as metadata right after creating the bitmap;
                // the pixel count already includes the dpi/96 factor.
                bitmap.SetResolution(dpiX, dpiY);
            }
            else
            {
                bitmap = new Bitmap((int)(layout.GetPageBounds().Width * dpiX / 96 * scale), (int)(layout.GetPageBounds().Height * dpiY / 96 * scale));
                bitmap.SetResolution(dpiX, dpiY);
            }

        }
        else
        {
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                bitmap = new Bitmap((int)(converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point) * dpiX / 96 * scaleX),
                                (int)(converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point) * dpiY / 96 * scaleY));
                bitmap.SetResolution(dpiX, dpiY);
            }
            else
            {
                bitmap = new Bitmap((int)(layout.GetPageBounds().Width * dpiX / 96 * scaleX), (int)(layout.GetPageBounds().Height * dpiY / 96 * scaleY));
                bitmap.SetResolution(dpiX, dpiY);
            }
        }

        using (Graphics graphics = Graphics.FromImage(bitmap))
        {
          if (keepAspectRatio)
            {
                // The fill rectangle uses floating-point sizes here, with the same dpi/96 and
                // scale factors as the bitmap.
                graphics.FillRectangle(Brushes.White, 0, 0, (layout.GetPageBounds().Width * dpiX / 96 * scale), (layout.GetPageBounds().Height * dpiY / 96 * scale));
            }
            else
            {
                graphics.FillRectangle(Brushes.White, 0, 0, (layout.GetPageBounds().Width * dpiX / 96 * scaleX), (layout.GetPageBounds().Height * dpiY / 96 * scaleY));
            }
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                graphics.TranslateTransform(-(float)(layout.GetMediaBox().X * 1.333), -(float)(layout.GetMediaBox().Y * 1.333));
            }
            else
            {
                graphics.TranslateTransform(-(float)(layout.GetCropBox().X * 1.333), -(float)(layout.GetCropBox().Y * 1.333));
            }
            if (!keepAspectRatio)
                graphics.ScaleTransform(scaleX, scaleY);
            else
                graphics.ScaleTransform(scale, scale);
            if (layout.GetPageData() == null)
            {
                layout.LoadPageContent(source, true);
            }

            PageRenderer4 renderer;
            if (layout.GetMediaBox() != RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
            {
                // Only the media-box height is converted here, with no scale. It is then
                // multiplied by dpiY/96, as is the page height in the other branch.
                float pageHeight = converter.ToBase((layout.GetMediaBox().Height - layout.GetMediaBox().Y), MeasureUnit2.Point);
                renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), graphics, true, helper, pageHeight * dpiY / 96);
            }
            else
            {
                renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), graphics, true, helper, layout.GetPageHeight() * dpiY / 96);
            }

            renderer.assr = (float)layout.GetRotationAngle();
            // As in RenderBitmapToSize, the stretched mode passes a scale of 1 through asss.
            renderer.asss = scale;
            renderer.assn = document.FontResources;
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
            renderer.Render();
            Thread.CurrentThread.CurrentCulture = culture;
            graphics.Dispose();
        }
        if (layout.GetRotationAngle() == 90)
        {
            bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone);
        }
        else if (layout.GetRotationAngle() == 270)
        {
            bitmap.RotateFlip(RotateFlipType.Rotate270FlipNone);
        }
        else if (layout.GetRotationAngle() == 180)
        {
            bitmap.RotateFlip(RotateFlipType.Rotate180FlipNone);
        }
        return bitmap;
    }

    /// <summary>
    /// 获取搜索结果
    /// </summary>
    /// <param name="document">搜索的对象</param>
    /// <param name="terms">搜索词</param>
    /// <param name="pageIndex">页码</param>
    /// <param name="options">搜索选项</param>
    /// <param name="results">搜索结果</param>
    internal bool FindMatches(PdfDocument3 document, List<string> terms, int pageIndex, SearchOptions options, out List<DrawItem> results)
    {
        SearchPageRange(document, terms, options, pageIndex, pageIndex);
        return CollectResults(out results);
    }

    /// <summary>
    /// 获取搜索结果
    /// </summary>
    /// <param name="document">搜索的对象</param>
    /// <param name="terms">搜索词</param>
    /// <param name="options">搜索选项</param>
    /// <param name="results">搜索结果</param>
    /// <param name="parallel">是否并行</param>
    internal bool SearchDocument(PdfDocument3 document, List<string> terms, SearchOptions options, out HitMap results, bool parallel)
    {
        // The value returned by mqo() on the page collection is used as the page count for every
        // range below.
        int pageCount = document.GetPages().mqo();

        if (parallel)
        {
            if (pageCount >= 8)
            {
                int chunkSize = pageCount / 8;
                Task task1 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, 0, chunkSize - 1));
                Task task2 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, chunkSize, 2 * chunkSize - 1));
                Task task3 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, 2 * chunkSize, 3 * chunkSize - 1));
                Task task4 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, 3 * chunkSize, 4 * chunkSize - 1));
                Task task5 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, 4 * chunkSize, 5 * chunkSize - 1));
                Task task6 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, 5 * chunkSize, 6 * chunkSize - 1));
                Task task7 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, 6 * chunkSize, 7 * chunkSize - 1));
                Task task8 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, 7 * chunkSize, pageCount - 1));
                // WaitAll blocks until every chunk has finished. An exception thrown inside a
                // chunk is rethrown here wrapped in an AggregateException.
                Task.WaitAll(new Task[] { task1, task2, task3, task4, task5, task6, task7, task8 });
            }
            else if (pageCount >= 4)
            {
                int chunkSize = pageCount / 4;
                Task task1 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, 0, chunkSize - 1));
                Task task2 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, chunkSize, 2 * chunkSize - 1));
                Task task3 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, 2 * chunkSize, 3 * chunkSize - 1));
                Task task4 = Task.Factory.StartNew(() => SearchPageRange(document, terms, options, 3 * chunkSize, pageCount - 1));
                Task.WaitAll(new Task[] { task1, task2, task3, task4 });
            }
            else if (pageCount >= 2)
            {
                // Two pages split into 0–0 and 1–1; three into 0–0 and 1–2. Parallel.Invoke
                // returns only after both halves are done.
                Parallel.Invoke(() => SearchPageRange(document, terms, options, 0, pageCount / 2 - 1), () => SearchPageRange(document, terms, options, pageCount / 2, pageCount - 1));
            }
            else
            {
                SearchPageRange(document, terms, options, 0, pageCount - 1);
            }
        }
        else
        {
            SearchPageRange(document, terms, options, 0, pageCount - 1);
        }

        // The HitMap overload groups the surviving hits by page index.
        return CollectResults(out results);
    }

    /// <summary>
    /// Sorts all hits by GetCount, which holds the page index set during the search, and then walks
    /// them in order. Each hit is tested against the group built so far for its page: a hit covered
    /// by an existing one is skipped, and existing hits it covers are removed from the group. When
    /// the page index changes, the finished group is stored under its page. List.Sort is not
    /// stable, so hits on one page may come out in a different order than they were found.
    /// </summary>
    private bool CollectResults(out HitMap results)
    {
        int page;
        MatchList group;
        bool found = false;
        results = null;
        // With no hits, results is null, the text cache is still cleared, and false is returned.
        if (matches.Count <= 0)
        {
            results = null;
            pageTextCache.Clear();
            return false;
        }
        matches.Sort((left, right) => left.GetCount().CompareTo(right.GetCount()));
        results = new HitMap();
        // The walk starts on the lowest page present. Hits sorted as pages 0, 0, 2 fill one group
        // for page 0, which is stored when the first page-2 hit arrives.
        page = matches[0].GetCount();
        group = new MatchList();
        foreach (DrawItem item in matches)
        {
            if (group.Count > 0)
            {
                if (IsCovered(item.GetBounds(), item.GetCount(), group))
                {
                    continue;
                }
                else
                {
                    if (page == item.GetCount())
                    {
                        group.Add(item);
                    }
                    else
                    {
                        results.Add(page, group);
                        group = new MatchList();
                        page = item.GetCount();
                        group.Add(item);
                    }
                }
            }
            else
            {
                if (page == item.GetCount())
                {
                    group.Add(item);
                }
                else
                {
                    results.Add(page, group);
                    group = new MatchList();
                    page = item.GetCount();
                    group.Add(item);
                }
            }
        }
        // The last group is stored after the loop, because the loop only stores a group when a new
        // page begins.
        results.Add(page, group);
        // This is always true here, since the empty case has already returned. The matches and the
        // text cache are then cleared for the next search.
        if (matches.Count > 0)
        {
            found = true;
        }
        matches.Clear();
        pageTextCache.Clear();
        return found;
    }

    /// <summary>
    /// Keeps the hits in the order they were appended, without sorting. Each hit is checked against
    /// all hits kept so far; because IsCovered compares only hits with the same page index, hits on
    /// different pages never replace each other. The survivors are copied into a new list, and the
    /// shared state is cleared.
    /// </summary>
    private bool CollectResults(out List<DrawItem> results)
    {
        int page;
        List<DrawItem> kept;
        bool found = false;
        results = null;
        if (matches.Count <= 0)
        {
            results = null;
            pageTextCache.Clear();
            return false;
        }
        results = new List<DrawItem>();
        page = matches[0].GetCount();
        kept = new List<DrawItem>();
        foreach (DrawItem item in matches)
        {
            if (kept.Count > 0)
            {
                if (IsCovered(item.GetBounds(), item.GetCount(), kept))
                {
                    continue;
                }
                else
                {
                    kept.Add(item);
                }
            }
            else
            {
                kept.Add(item);
            }
        }
        for (int index = 0; index < kept.Count; index++)
        {
            results.Add(kept[index]);
        }
        if (matches.Count > 0)
        {
            found = true;
        }
        matches.Clear();
        pageTextCache.Clear();
        return found;
    }

    /// <summary>
    /// Works like FindMatches, but each NamedEntry carries its own search text and options, so
    /// different terms on the same page can differ in case sensitivity.
    /// </summary>
    internal bool FindMatchesForTerms(PdfDocument3 document, List<NamedEntry> entries, int pageIndex, out List<DrawItem> results)
    {
        SearchTermRange(document, entries, pageIndex, pageIndex);
        return CollectResults(out results);
    }

    /// <summary>
    /// The chunking rules are those of SearchDocument, applied to SearchTermRange with per-entry
    /// options. All chunks share matches and pageTextCache.
    /// </summary>
    internal bool SearchTermsInParallel(PdfDocument3 document, List<NamedEntry> entries, out HitMap results, bool parallel)
    {
        int pageCount = document.GetPages().mqo();

        if (parallel)
        {
            if (pageCount >= 8)
            {
                int chunkSize = pageCount / 8;
                Task task1 = Task.Factory.StartNew(() => SearchTermRange(document, entries, 0, chunkSize - 1));
                Task task2 = Task.Factory.StartNew(() => SearchTermRange(document, entries, chunkSize, 2 * chunkSize - 1));
                Task task3 = Task.Factory.StartNew(() => SearchTermRange(document, entries, 2 * chunkSize, 3 * chunkSize - 1));
                Task task4 = Task.Factory.StartNew(() => SearchTermRange(document, entries, 3 * chunkSize, 4 * chunkSize - 1));
                Task task5 = Task.Factory.StartNew(() => SearchTermRange(document, entries, 4 * chunkSize, 5 * chunkSize - 1));
                Task task6 = Task.Factory.StartNew(() => SearchTermRange(document, entries, 5 * chunkSize, 6 * chunkSize - 1));
                Task task7 = Task.Factory.StartNew(() => SearchTermRange(document, entries, 6 * chunkSize, 7 * chunkSize - 1));
                Task task8 = Task.Factory.StartNew(() => SearchTermRange(document, entries, 7 * chunkSize, pageCount - 1));
                Task.WaitAll(new Task[] { task1, task2, task3, task4, task5, task6, task7, task8 });
            }
            else if (pageCount >= 4)
            {
                int chunkSize = pageCount / 4;
                Task task1 = Task.Factory.StartNew(() => SearchTermRange(document, entries, 0, chunkSize - 1));
                Task task2 = Task.Factory.StartNew(() => SearchTermRange(document, entries, chunkSize, 2 * chunkSize - 1));
                Task task3 = Task.Factory.StartNew(() => SearchTermRange(document, entries, 2 * chunkSize, 3 * chunkSize - 1));
                Task task4 = Task.Factory.StartNew(() => SearchTermRange(document, entries, 3 * chunkSize, pageCount - 1));
                Task.WaitAll(new Task[] { task1, task2, task3, task4 });
            }
            else if (pageCount >= 2)
            {
                Parallel.Invoke(() => SearchTermRange(document, entries, 0, pageCount / 2 - 1), () => SearchTermRange(document, entries, pageCount / 2, pageCount - 1));
            }
            else
            {
                SearchTermRange(document, entries, 0, pageCount - 1);
            }
        }
        else
        {
            SearchTermRange(document, entries, 0, pageCount - 1);
        }

        return CollectResults(out results);
    }

    /// <summary>
    /// Queues each action on the thread pool and blocks until all of them have signalled. The loop
    /// index is passed as the work item's state instead of being captured, so each item reads its
    /// own index and not the loop variable's final value. Waiting on the events one by one still
    /// returns only after every event is set, whatever order they finish in.
    /// </summary>
    private void RunAll(System.Action[] actions)
    {
        ManualResetEvent[] events = new ManualResetEvent[actions.Length];
        for (int index = 0; index < actions.Length; index++)
        {
            events[index] = new ManualResetEvent(false);
            ThreadPool.QueueUserWorkItem(state =>
                {
                    var current = (int)state;
                    actions[current]();
                    events[current].Set();
                }, index);
        }
        foreach (var handle in events)
        {
            handle.WaitOne();
        }
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="bounds"></param>
    /// <param name="page">page</param>
    /// <param name="items"></param>
    private bool IsCovered(RectangleF bounds, int page, List<DrawItem> items)
    {
        bool covered = false;
        DrawItem item;
        List<DrawItem> contained = new List<DrawItem>();
        foreach (DrawItem candidate in items)
        {
            item = candidate;
            if (bounds.Top <= item.GetBounds().Bottom && bounds.Bottom >= item.GetBounds().Top && bounds.Left <= item.GetBounds().Right && bounds.Right >= item.GetBounds().Left && bounds.Width <= item.GetBounds().Width && page == item.GetCount())
            {
                covered = true;
                return covered;
            }
            else if (item.GetBounds().Top <= bounds.Bottom && item.GetBounds().Bottom >= bounds.Top && item.GetBounds().Left <= bounds.Right && item.GetBounds().Right >= bounds.Left && item.GetBounds().Width <= bounds.Width && item.GetCount() == page)
            {
                contained.Add(item);
            }
        }
        // The items to remove are collected during the foreach and removed afterwards, because
        // removing from a List while enumerating it would throw InvalidOperationException.
        if (contained.Count > 0)
        {
            for (int index = 0; index < contained.Count; index++)
            {
                items.Remove(contained[index]);
            }
        }
        contained.Clear();
        return covered;
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="bounds"></param>
    /// <param name="page">page</param>
    /// <param name="items"></param>
    private bool IsCovered(RectangleF bounds, int page, MatchList items)
    {
        bool covered = false;
        DrawItem item;
        MatchList contained = new MatchList();
        foreach (DrawItem candidate in items)
        {
            item = candidate;

            if (bounds.Top <= item.GetBounds().Bottom && bounds.Bottom >= item.GetBounds().Top && bounds.Left <= item.GetBounds().Right && bounds.Right >= item.GetBounds().Left && bounds.Width <= item.GetBounds().Width && page == item.GetCount())
            {
                covered = true;
                return covered;
            }
            else if (item.GetBounds().Top <= bounds.Bottom && item.GetBounds().Bottom >= bounds.Top && item.GetBounds().Left <= bounds.Right && item.GetBounds().Right >= bounds.Left && item.GetBounds().Width <= bounds.Width && item.GetCount() == page)
            {
                contained.Add(item);
            }
        }
        if (contained.Count > 0)
        {
            for (int index = 0; index < contained.Count; index++)
            {
                items.Remove(contained[index]);
            }
        }
        contained.Clear();
        return covered;
    }

    /// <summary>
    /// For each page in the inclusive range, the page's plain text is read into the cache first.
    /// Each term is then screened with a cheap substring test, lowercased unless CaseSensitive is
    /// set. Only pages that pass go on to FindHighlightsOnPage, which re-renders the page to locate
    /// rectangles. Each rectangle found becomes a DrawItem carrying the page index, the bounds from
    /// jtn(), the tint from jtm() and the term as label, and is appended to the shared matches
    /// list.
    /// </summary>
    private void SearchPageRange(PdfDocument3 document, List<string> terms, SearchOptions options, int firstPage, int lastPage)
    {
        string term;
        // 每次调用创建新的字典，避免跨调用污染
        Dictionary<int, List<Highlight>> highlights = new Dictionary<int, List<Highlight>>();
        for (int page = firstPage; page <= lastPage; page++)
        {
            // 缓存页面文本，避免重复提取
            // RenderContent(true) may return null, which is cached like any other value so the
            // page is not extracted again; the term loop then skips it.
            string pageContent = GetPageText(document, page);

            foreach (string candidate in terms)
            {
                term = candidate;
                if (pageContent == null)
                {
                    continue;
                }
                // Only the CaseSensitive bit of options is tested here; WholeWords is handled
                // later inside FindHighlightsOnPage.
                if ((options & SearchOptions.CaseSensitive) != SearchOptions.CaseSensitive)
                {
                    if (pageContent.ToLower().Contains(term.ToLower()))
                    {
                        // The out parameter replaces highlights with a fresh dictionary holding
                        // only this page, so the loop below adds nothing left over from an earlier
                        // term.
                        FindHighlightsOnPage(document, term, options, page, out highlights);
                    }
                    else
                    {
                        continue;
                    }
                }
                else
                {
                    if (pageContent.Contains(term))
                    {
                        FindHighlightsOnPage(document, term, options, page, out highlights);
                    }
                    else
                    {
                        continue;
                    }
                }
                foreach (KeyValuePair<int, List<Highlight>> entry in highlights)
                {
                    foreach (Highlight highlight in entry.Value)
                    {
                        DrawItem item = new DrawItem();
                        // The page index goes into SetCount, which is the value CollectResults
                        // sorts and groups by.
                        item.SetCount(entry.Key);
                        item.SetBounds(highlight.jtn());
                        item.SetTint(highlight.jtm());
                        item.SetLabel(term);

                        lock (matches) { matches.Add(item); }
                    }
                }

            }
        }
    }

    /// <summary>
    /// The page's plain text from pageTextCache, extracted and cached on a miss. The page is
    /// extracted outside the lock, so the search chunks extract their pages in parallel; only the
    /// cache is touched under it.
    /// </summary>
    private string GetPageText(PdfDocument3 document, int page)
    {
        string pageContent;
        lock (pageTextCache)
        {
            if (pageTextCache.TryGetValue(page, out pageContent))
            {
                return pageContent;
            }
        }
        pageContent = document.GetPages()[page].RenderContent(true);
        lock (pageTextCache)
        {
            if (!pageTextCache.ContainsKey(page))
            {
                pageTextCache.Add(page, pageContent);
            }
        }
        return pageContent;
    }

    /// <summary>
    /// Same flow as SearchPageRange, but the search text comes from each entry's abjd() and the
    /// options from its abje(). Those per-entry options drive both the screening test and
    /// FindHighlightsOnPage.
    /// </summary>
    private void SearchTermRange(PdfDocument3 document, List<NamedEntry> entries, int firstPage, int lastPage)
    {
        NamedEntry entry;
        // 每次调用创建新的字典，避免跨调用污染
        Dictionary<int, List<Highlight>> highlights = new Dictionary<int, List<Highlight>>();
        for (int page = firstPage; page <= lastPage; page++)
        {
            // 缓存页面文本，避免重复提取
            // The cache entry is shared with SearchPageRange and lives until a CollectResults
            // call clears it.
            string pageContent = GetPageText(document, page);

            foreach (NamedEntry candidate in entries)
            {
                entry = candidate;
                if (pageContent == null)
                {
                    continue;
                }
                if ((entry.abje() & SearchOptions.CaseSensitive) != SearchOptions.CaseSensitive)
                {
                    if (pageContent.ToLower().Contains(entry.abjd().ToLower()))
                    {
                        FindHighlightsOnPage(document, entry.abjd(), entry.abje(), page, out highlights);
                    }
                    else
                    {
                        continue;
                    }
                }
                else
                {
                    if (pageContent.Contains(entry.abjd()))
                    {
                        FindHighlightsOnPage(document, entry.abjd(), entry.abje(), page, out highlights);
                    }
                    else
                    {
                        continue;
                    }
                }
                foreach (KeyValuePair<int, List<Highlight>> pair in highlights)
                {
                    foreach (Highlight highlight in pair.Value)
                    {
                        DrawItem item = new DrawItem();
                        item.SetCount(pair.Key);
                        item.SetBounds(highlight.jtn());
                        item.SetTint(highlight.jtm());
                        // The label is the entry's unmodified abjd() text, not the lowercased form
                        // used for screening.
                        item.SetLabel(entry.abjd());

                        lock (matches) { matches.Add(item); }
                    }
                }

            }
        }
    }
    /// <summary>
    /// Renders the page once into an off-screen bitmap with IsFilled set, only so that the renderer
    /// fills its assp list. Those elements are copied into the out list. The static command list is
    /// cleared first so the render starts from nothing. The bitmap is sized exactly as in
    /// RenderBitmap and is never returned; only the collected elements are used.
    /// </summary>
    internal bool ExtractPageText(PageLayout9 layout, PdfDocument3 document, int pageIndex, string text, out List<TextElement4> elements)
    {
        bool result = false;

        searchText = text;

        elements = new List<TextElement4>();

        // PageRenderer4.Commands is static and shared by every renderer, which is why callers run
        // this method under syncRoot.
        PageRenderer4.Commands.Clear();

        layout.GetPageHeight();
        layout.GetPageWidth();
        if (layout.GetRotationAngle() == 90 || layout.GetRotationAngle() == 270)
        {
            layout.GetPageHeight();
            layout.GetPageWidth();
        }
        PageLayout9 current = layout;
        Bitmap bitmap;
        if (current.GetMediaBox() != RectangleF.Empty)
        {
            if (current.GetMediaBox() != current.GetCropBox())
            {
                bitmap = new Bitmap((int)(converter.ToBase(current.GetMediaBox().Width - current.GetMediaBox().X, MeasureUnit2.Point) * zoom),
                                (int)(converter.ToBase(current.GetMediaBox().Height - current.GetMediaBox().Y, MeasureUnit2.Point) * zoom));
            }
            else
            {
                bitmap = new Bitmap((int)(current.GetPageBounds().Width * zoom), (int)(current.GetPageBounds().Height * zoom));
            }
        }
        else
        {
            bitmap = new Bitmap((int)(current.GetPageBounds().Width * zoom), (int)(current.GetPageBounds().Height * zoom));
        }

        using (bitmap)
        using (Graphics graphics = Graphics.FromImage(bitmap))
        {
            if (helper == null)
            {
                helper = new NoOpHelper();
            }
            // If the first-pass load left no data, the content is loaded with true from the
            // document's page at pageIndex, not from the layout's own page object.
            if (current.GetPageData() == null)
            {
                current.LoadPageContent(document.GetPages()[pageIndex], true);
            }
            // The false flag and the aljr value are passed to this constructor overload together
            // with the unscaled page height; no zoom or scale is applied to the Graphics here.
            PageRenderer4 renderer = new PageRenderer4(current.GetPageData(), current.GetResourceMap(), graphics, false, current.GetPageHeight(), current.aljr, helper);
            var culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;

            renderer.assr = (float)current.GetRotationAngle();
            // IsFilled is true only for this Render call and is set back to false before the
            // elements are read.
            renderer.IsFilled = true;
            renderer.Render();
            renderer.IsFilled = false;

            Thread.CurrentThread.CurrentCulture = culture;
            // FindHighlightsOnPage treats a character index in the joined element titles as an
            // element index. That mapping holds only while each element contributes exactly one
            // character to the joined text.
            elements.AddRange(renderer.assp);
        }
        return result;
    }

    /// <summary>
    /// 
    /// </summary>
    /// <param name="document"></param>
    /// <param name="text">Search string</param>
    /// <param name="options"></param>
    /// <param name="pageIndex">Page</param>
    /// <param name="highlights"></param>
    internal bool FindHighlightsOnPage(PdfDocument3 document, string text, SearchOptions options, int pageIndex, out Dictionary<int, List<Highlight>> highlights)
    {
        bool found = false;

        highlights = new Dictionary<int, List<Highlight>>();
        List<Highlight> pageHighlights = new List<Highlight>();
        PageLayout9 layout = new PageLayout9(document.GetPages()[pageIndex]);
        layout.LoadPageContent(document.GetPages()[pageIndex], false);
        if (pageIndex >= 0)
        {
            string pageText = null;
            List<int> positions = new List<int>();
            if (helper == null)
            {
                helper = new NoOpHelper();
            }
            List<TextElement4> elements;
            // Extraction is serialized across parallel chunk tasks. The string building and
            // matching below run outside the lock on local data.
            lock (syncRoot)
            {
                ExtractPageText(layout, document, pageIndex, text, out elements);
            }
            elements.RemoveAll(candidate => string.IsNullOrEmpty(candidate.GetTitle()));
            foreach (var element in elements)
            {
                // pageText starts as null and concatenating a null string with a title yields the
                // title. If there are no elements it stays null, and the search below is skipped.
                pageText += element.GetTitle();
            }

            // Without CaseSensitive, both the search text and the page text are lowercased, so the
            // comparisons below match regardless of case.
            if ((options & SearchOptions.CaseSensitive) != SearchOptions.CaseSensitive)
            {
                if (!string.IsNullOrEmpty(text)) { text = text.ToLower(); }
                if (!string.IsNullOrEmpty(pageText)) { pageText = pageText.ToLower(); }
            }
            if ((pageText != null) && (text != null && text != string.Empty))
            {
                // Each pass finds the first occurrence in the remaining text, cuts the text just
                // after it, and stores an absolute position. For page text "abcabc" and "bc": the
                // first pass finds 1 and leaves "abc"; the second finds 1 again, stored as 1 + 1 +
                // 2 = 4. The positions are 1 and 4, and the loop ends on the empty remainder.
                while (pageText.Contains(text))
                {
                    var position = pageText.IndexOf(text, StringComparison.Ordinal);
                    // With WholeWords, the position comes from the first \b-bounded match in the
                    // remaining text, with the search text regex-escaped. When no such match
                    // exists the search stops, even if plain substrings remain.
                    if ((options & SearchOptions.WholeWords) == SearchOptions.WholeWords)
                    {
                        if (Regex.IsMatch(pageText, @"\b" + Regex.Escape(text) + @"\b"))
                        {
                            position = Regex.Match(pageText, @"\b" + Regex.Escape(text) + @"\b").Index;
                        }
                        else
                        {
                            break;
                        }
                    }
                    pageText = pageText.Substring(position + text.Length);
                    if (positions.Count == 0)
                    {
                        positions.Add(position);
                    }
                    else
                    {
                        positions.Add(positions[positions.Count - 1] + position + text.Length);
                    }
                }
            }
            if (positions.Count != 0)
            {
                foreach (int start in positions)
                {
                    // The rectangle starts at the first element's segment values: aiky for left,
                    // aikz for top and ailb for height. The width is worked out below from the
                    // last element of the match.
                    var left = elements[start].GetSegment().aiky;
                    var top = elements[start].GetSegment().aikz;
                    var width = (double)0;
                    var height = elements[start].GetSegment().ailb;
                    // Same-line case: the first and last elements have aikz values within 0.001.
                    // The width spans from the first element's aiky to the last's, plus the last
                    // element's aila, in either direction. Example: aiky 100 and 140 with a last
                    // aila of 8 give width 48.
                    if (elements[start].GetSegment().aikz == elements[start + text.Length - 1].GetSegment().aikz || Math.Abs(elements[start].GetSegment().aikz - elements[start + text.Length - 1].GetSegment().aikz) < 0.001)
                    {
                        if (left > elements[start + text.Length - 1].GetSegment().aiky)
                        {
                            width = left - elements[start + text.Length - 1].GetSegment().aiky + elements[start + text.Length - 1].GetSegment().aila;
                        }
                        else
                        {
                            width = elements[start + text.Length - 1].GetSegment().aiky - left + elements[start + text.Length - 1].GetSegment().aila;
                        }
                        RectangleF bounds = new RectangleF((float)left, (float)top, (float)width, (float)height);
                        pageHighlights.Add(new Highlight((elements[start].GetStrokeBrush() as SolidBrush).Color, bounds));
                        found = true;
                    }
                    else if (elements[start].GetSegment().aiky == elements[start + text.Length - 1].GetSegment().aiky || Math.Abs(elements[start].GetSegment().aiky - elements[start + text.Length - 1].GetSegment().aiky) < 0.001)
                    {
                        if (((elements[start].GetSegment().aikz != elements[start + text.Length - 1].GetSegment().aikz) && !(Math.Abs((elements[start].GetSegment().aikz - elements[start + text.Length - 1].GetSegment().aikz)) < 0.001)) || elements[start].GetIsReversed())
                        {
                            height = 0;
                            var maxHeight = (double)0;
                            // At rotation 0 or 180, the height is the sum of each matched
                            // element's aila, and the width is taken from the elements' ailb.
                            // Three elements with aila 10 each give a height of 30, stored as 31
                            // after the +1 below.
                            if (layout.GetRotationAngle() == 0 || layout.GetRotationAngle() == 180)
                            {
                                width = elements[start].GetSegment().ailb;
                                for (int offset = 0; offset < text.Length; offset++)
                                {
                                    height += elements[start + offset].GetSegment().aila;
                                    if (elements[start + offset].GetSegment().ailb > maxHeight)
                                    {
                                        maxHeight = elements[start + offset].GetSegment().ailb;
                                        width = elements[start + offset].GetSegment().ailb;
                                    }
                                }
                            }
                            else
                            {
                                // At other rotations, the height sums each element's ailb, and the
                                // width ends as the last element's aila.
                                width = elements[start].GetSegment().ailq();
                                for (int offset = 0; offset < text.Length; offset++)
                                {
                                    height += elements[start + offset].GetSegment().ailb;
                                    width = elements[start + offset].GetSegment().aila;
                                }
                            }
                            // When the run goes upward (the first aikz is greater than the last)
                            // or the first element's rank is 270, the box is placed above and left
                            // of the first element, offset by its width minus 1 and by its height.
                            // When the run goes downward or the rank is 90, it starts 1 unit left
                            // of the first element at its aikz.
                            if (top > elements[start + text.Length - 1].GetSegment().aikz || elements[start].GetRank() == 270)
                            {
                                left = elements[start].GetSegment().aiky - width + 1;
                                top = elements[start].GetSegment().aikz - height;
                            }
                            else if (top < elements[start + text.Length - 1].GetSegment().aikz || elements[start].GetRank() == 90)
                            {
                                left = elements[start].GetSegment().aiky - 1;
                                top = elements[start].GetSegment().aikz;
                            }
                        }
                        // One extra unit is added to the height of every vertical-run rectangle,
                        // whether or not it was rebuilt above.
                        RectangleF bounds = new RectangleF((float)left, (float)top, (float)width, (float)height + 1);
                        pageHighlights.Add(new Highlight((elements[start].GetStrokeBrush() as SolidBrush).Color, bounds));
                        found = true;
                    }
                }
            }
        }
        // The page key is added even when the list is empty, so callers can read
        // highlights[pageIndex] without checking for the key.
        highlights.Add(pageIndex, pageHighlights);
        return found;
    }

    /// <summary>
    /// Loads a layout for every page when the text is non-empty or no layouts are loaded yet, clears
    /// each layout's alif collection, then calls FindTextRectangles for each page index below the
    /// layout count. Every page gets an entry in the output dictionary, empty or not. The return
    /// value is true if any page produced a rectangle.
    /// </summary>
    internal bool FindTextRectanglesInDocument(PdfDocument3 document, string text, out Dictionary<int, List<RectangleF>> rectangles)
    {
        if (text != string.Empty || pageLayouts == null)
        {
            LoadPageLayouts(document);
        }
        bool found = false;
        int pageIndex = 0;
        rectangles = new Dictionary<int, List<RectangleF>>();
        foreach (PageLayout9 layout in pageLayouts)
        {
            layout.alif.Clear();
        }
        while (pageIndex < pageLayouts.Count)
        {
            if ((pageIndex < pageLayouts.Count) && (pageIndex >= 0))
            {
                if (FindTextRectangles(pageIndex, document, text, out List<RectangleF> pageRectangles))
                {
                    found = true;
                }
                // Each page's list is stored under its index, so the dictionary has one key per
                // loaded layout.
                rectangles.Add(pageIndex, pageRectangles);
                pageIndex++;
            }
        }
        return found;
    }

    /// <summary>
    /// 文本搜索
    /// </summary>
    /// <param name="pageIndex">Page</param>
    /// <param name="document"></param>
    /// <param name="text">Search string</param>
    /// <param name="rectangles"></param>
    internal bool FindTextRectangles(int pageIndex, PdfDocument3 document, string text, out List<RectangleF> rectangles)
    {
        RectangleF bounds;
        PageRenderer4 renderer;
        PageLayout9 current;
        PageLayout9 layout;
        string pageText = null;
        double width = 0;
        double height = 0;
        List<int> positions = new List<int>();
        double left, top;
        int position = 0;
        float maxHeight = 0;
        int elementIndex;
        int offset;
        bool found = false;
        rectangles = new List<RectangleF>();
        if (text != string.Empty)
        {
            int page = pageIndex;
            DocumentCanvas canvas = document.GetPages()[page];
            layout = new PageLayout9(canvas);
            layout.LoadPageContent(canvas, false);
            // The fresh layout's alif collection is cleared before anything is rendered.
            layout.alif.Clear();
            // Page indices at or past the count from mqo(), or below zero, skip rendering and
            // return the empty list.
            if (page < document.GetPages().mqo())
            {
                if ((page >= 0))
                {
                    current = layout;
                    Bitmap bitmap;
                    if (current.GetMediaBox() != RectangleF.Empty)
                    {
                        if (current.GetMediaBox() != current.GetCropBox())
                        {
                            bitmap = new Bitmap((int)(converter.ToBase(current.GetMediaBox().Width - current.GetMediaBox().X, MeasureUnit2.Point) * zoom),
                                            (int)(converter.ToBase(current.GetMediaBox().Height - current.GetMediaBox().Y, MeasureUnit2.Point) * zoom));
                        }
                        else
                        {
                            bounds = current.GetPageBounds();
                            var bitmapWidth = (int)(bounds.Width * zoom);
                            bounds = current.GetPageBounds();
                            bitmap = new Bitmap(bitmapWidth, (int)(bounds.Height * zoom));
                        }
                    }
                    else
                    {
                        bounds = current.GetPageBounds();
                        var bitmapWidth = (int)(bounds.Width * zoom);
                        bounds = current.GetPageBounds();
                        bitmap = new Bitmap(bitmapWidth, (int)(bounds.Height * zoom));//修正为像素个数
                    }

                    using (Graphics graphics = Graphics.FromImage(bitmap))
                    {
                        if (helper == null)
                        {
                            helper = new NoOpHelper();
                        }
                        if (layout.GetPageData() == null)
                        {
                            layout.LoadPageContent(document.GetPages()[page], true);
                        }
                        var culture = Thread.CurrentThread.CurrentCulture;
                        Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
                        renderer = new PageRenderer4(layout.GetPageData(), layout.GetResourceMap(), graphics, false, layout.GetPageHeight(), layout.aljr, helper);
                        // The static command list is cleared after the renderer is built and
                        // before Render is called.
                        PageRenderer4.Commands.Clear();
                        renderer.assr = (float)layout.GetRotationAngle();
                        renderer.IsFilled = true;
                        renderer.Render();
                        renderer.IsFilled = false;
                        Thread.CurrentThread.CurrentCulture = culture;
                        pageText = string.Empty;
                        positions = new List<int>();
                        // Removing an element shifts the later ones down, so the index steps back
                        // to recheck the same slot. Titles "a", "", "b" become two elements and
                        // the page text "ab", in which position 1 maps to "b".
                        for (elementIndex = 0; elementIndex < renderer.assp.Count; elementIndex++)
                        {
                            if (renderer.assp[elementIndex].GetTitle() == string.Empty)
                            {
                                renderer.assp.RemoveAt(elementIndex);
                                elementIndex--;
                                continue;
                            }
                            pageText += renderer.assp[elementIndex].GetTitle();
                        }
                        if (text != string.Empty)
                        {
                            // Both strings are lowercased unconditionally, so this search is
                            // always case-insensitive.
                            text = text.ToLower();
                        }
                        if (!string.IsNullOrEmpty(pageText)) { pageText = pageText.ToLower(); }
                        if (!string.IsNullOrEmpty(pageText) && (text != string.Empty))
                        {
                            while (pageText.Contains(text))
                            {
                                // The same absolute-position arithmetic as FindHighlightsOnPage:
                                // each stored value adds the previous position, the offset found
                                // in the remainder and the search text's length.
                                position = pageText.IndexOf(text);
                                pageText = pageText.Substring(position + text.Length);
                                if (positions.Count == 0)
                                {
                                    positions.Add(position);
                                }
                                else
                                {
                                    positions.Add(positions[positions.Count - 1] + position + text.Length);
                                }
                            }
                        }

                        if (positions.Count != 0)
                        {
                            foreach (int start in positions)
                            {
                                left = renderer.assp[start].GetSegment().aiky;
                                top = renderer.assp[start].GetSegment().aikz;
                                width = 0;
                                height = renderer.assp[start].GetSegment().ailb;
                                // The same-line and vertical-run rules are those of
                                // FindHighlightsOnPage, applied to renderer.assp instead of a
                                // copied list.
                                if (renderer.assp[start].GetSegment().aikz == renderer.assp[start + text.Length - 1].GetSegment().aikz || Math.Abs(renderer.assp[start].GetSegment().aikz - renderer.assp[start + text.Length - 1].GetSegment().aikz) < 0.001)
                                {
                                    if (left > renderer.assp[start + text.Length - 1].GetSegment().aiky)
                                    {
                                        width = left - renderer.assp[start + text.Length - 1].GetSegment().aiky + renderer.assp[start + text.Length - 1].GetSegment().aila;
                                    }
                                    else
                                    {
                                        width = renderer.assp[start + text.Length - 1].GetSegment().aiky - left + renderer.assp[start + text.Length - 1].GetSegment().aila;
                                    }
                                    rectangles.Add(new RectangleF((float)left, (float)top, (float)width, (float)height));
                                    found = true;
                                }
                                else if (renderer.assp[start].GetSegment().aiky == renderer.assp[start + text.Length - 1].GetSegment().aiky || Math.Abs(renderer.assp[start].GetSegment().aiky - renderer.assp[start + text.Length - 1].GetSegment().aiky) < 0.001)
                                {
                                    if (((renderer.assp[start].GetSegment().aikz != renderer.assp[start + text.Length - 1].GetSegment().aikz) && !(Math.Abs((renderer.assp[start].GetSegment().aikz - renderer.assp[start + text.Length - 1].GetSegment().aikz)) < 0.001)) || renderer.assp[start].GetIsReversed())
                                    {
                                        height = 0;
                                        maxHeight = 0;
                                        if (layout.GetRotationAngle() == 0 || layout.GetRotationAngle() == 180)
                                        {
                                            width = renderer.assp[start].GetSegment().ailb;
                                            for (offset = 0; offset < text.Length; offset++)
                                            {
                                                height += renderer.assp[start + offset].GetSegment().aila;
                                                if (renderer.assp[start + offset].GetSegment().ailb > maxHeight)
                                                {
                                                    maxHeight = (float)renderer.assp[start + offset].GetSegment().ailb;
                                                    width = renderer.assp[start + offset].GetSegment().ailb;
                                                }
                                            }
                                        }
                                        else
                                        {
                                            width = renderer.assp[start].GetSegment().ailq();
                                            for (offset = 0; offset < text.Length; offset++)
                                            {
                                                height += renderer.assp[start + offset].GetSegment().ailb;
                                                width = renderer.assp[start + offset].GetSegment().aila;
                                            }
                                        }
                                        if (top > renderer.assp[start + text.Length - 1].GetSegment().aikz || renderer.assp[start].GetRank() == 270)
                                        {
                                            left = renderer.assp[start].GetSegment().aiky - width + 1;
                                            top = renderer.assp[start].GetSegment().aikz - height;
                                        }
                                        else if (top < renderer.assp[start + text.Length - 1].GetSegment().aikz || renderer.assp[start].GetRank() == 90)
                                        {
                                            left = renderer.assp[start].GetSegment().aiky - 1;
                                            top = renderer.assp[start].GetSegment().aikz;
                                        }
                                    }
                                    rectangles.Add(new RectangleF((float)left, (float)top, (float)width, (float)height + 1));
                                    found = true;
                                }
                            }

                        }
                        // Clears the element list, resets the renderer and releases both layout
                        // references. It then runs a full collection and waits for finalizers, so
                        // the page's rendered data is reclaimed before the method returns. The
                        // scratch bitmap is disposed last.
                        renderer.assp.Clear();
                        renderer.Reset(false);
                        renderer = null;
                        layout.ReleaseResources();
                        layout = null;
                        current.ReleaseResources();
                        current = null;
                        GC.Collect();
                        GC.WaitForPendingFinalizers();
                        page++;
                        bitmap.Dispose();
                    }
                }
            }
        }
        return found;
    }
}
