/*
 * Models one page of a document. It parses the page's content stream into pageData and its
 * resource map on first need, and sizes the page from the canvas dimensions. It then either draws
 * the page onto a Graphics surface or renders it off-screen to collect text elements. Annotation
 * dictionaries from the resource map become scaled, Y-flipped regions, kept both in lists and in
 * dictionaries keyed by rectangle, while TransformBounds places rectangles according to the page
 * rotation and offsets. Rotation, media box and crop box are computed once and cached behind
 * flags, and the region fields are shared scratch state that AddAnnotationRegion and
 * TransformBounds overwrite on every call.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;
using System.Threading;

internal sealed class PageLayout9
{
    /// <summary>
    /// Shared by every instance; DrawPageBorder subtracts its width so the outline stays inside the
    /// page bounds.
    /// </summary>
    private static Pen borderPen = new Pen(Color.Black);

    /// <summary>
    /// Scratch fields holding the most recent region computed by AddAnnotationRegion or
    /// TransformBounds; each call overwrites them.
    /// </summary>
    private float regionX;

    private float regionY;

    private float regionRawHeight;

    private float regionWidth;

    private float regionHeight;

    /// <summary>
    /// Kept across loop passes in LoadAnnotations, so an annotation with no border entries reuses
    /// the previous annotation's width.
    /// </summary>
    private float borderWidth;

    private RectangleF regionBounds;

    private PropertyBag resourceMap;

    /// <summary>
    /// Parsed page content; null until a loader runs with loadContent true, and never parsed again
    /// after that.
    /// </summary>
    private ChildList2 pageData;

    private DocumentCanvas document;

    private int pixelWidth;

    private int pixelHeight;

    /// <summary>
    /// Page position and size: LoadPageContent sets width and height, and SetPageX sets the left
    /// edge.
    /// </summary>
    private RectangleF pageBounds;

    private double rotationAngle;

    /// <summary>
    /// Holds the stack trace of the last exception swallowed by loading or rendering; callers are
    /// not otherwise told of the failure.
    /// </summary>
    private string lastError;

    private Bitmap canvasBitmap;

    private Graphics canvasGraphics;

    private int verticalOffset;

    /// <summary>
    /// Cache flags: once set, the matching getter returns the stored value without reading the
    /// document again.
    /// </summary>
    private bool rotationResolved;

    private bool mediaBoxResolved;

    private bool cropBoxResolved;

    internal string searchText;

    /// <summary>
    /// Horizontal shift that TransformBounds adds to X whenever rotation is applied.
    /// </summary>
    public int pageOffsetX;

    private bool renderHighlights;

    private bool renderAnnotations;

    private int zoomLevel;

    private int scrollOffset;

    internal List<RectangleF> highlightRects = new List<RectangleF>();
    internal int selectedIndex = -1;

    private string annotationContents = string.Empty;

    private string annotationName = string.Empty;

    /// <summary>
    /// Rectangle-keyed lookups: an entry whose rectangle equals an existing key is not added,
    /// though the matching list still receives every item.
    /// </summary>
    internal Dictionary<RectangleF, string> annotationBounds = new Dictionary<RectangleF, string>();

    internal List<TextSpan> annotations = new List<TextSpan>();

    internal Dictionary<RectangleF, string> linkedAnnotationBounds = new Dictionary<RectangleF, string>();

    internal List<TextSpan> linkedAnnotations = new List<TextSpan>();

    internal Dictionary<RectangleF, string> formFieldBounds = new Dictionary<RectangleF, string>();

    internal List<TextLayout2> formFields = new List<TextLayout2>();

    private DpiConverter dpiConverter = new DpiConverter();

    private float widthScale = 1f;

    private NoOpHelper noOpHelper = new NoOpHelper();

    /// <summary>
    /// Taken only by LoadPageContentScaled; LoadPageContent, Render and ExtractText do not lock.
    /// </summary>
    private object syncRoot = new object();

    /// <summary>
    /// Stays empty if the document node lacks the key or its value is not an array.
    /// </summary>
    private RectangleF mediaBox = RectangleF.Empty;

    private RectangleF cropBox = RectangleF.Empty;

    public PageLayout9(DocumentCanvas document)
    {
        this.document = document;
    }

    public int GetPixelWidth()
    {
        return pixelWidth;
    }

    public int GetVerticalOffset()
    {
        return verticalOffset;
    }

    public void SetVerticalOffset(int value)
    {
        verticalOffset = value;
    }

    public int GetPixelHeight()
    {
        return pixelHeight;
    }

    /// <summary>
    /// The bitmap size truncates the page width and height to int, so it only reflects the page
    /// once a load has set them; a zero size makes the Bitmap constructor throw.
    /// </summary>
    public Graphics CreateCanvas()
    {
        canvasBitmap = new Bitmap((int)GetPageWidth(), (int)GetPageHeight());
        canvasGraphics = Graphics.FromImage(canvasBitmap);
        return canvasGraphics;
    }

    public RectangleF GetPageBounds()
    {
        return pageBounds;
    }

    public void SetPageBounds(RectangleF value)
    {
        pageBounds = value;
    }

    public float GetPageWidth()
    {
        return pageBounds.Width;
    }

    public void SetPageWidth(float value)
    {
        pageBounds.Width = value;
    }

    public float GetPageHeight()
    {
        return pageBounds.Height;
    }

    public void SetPageHeight(float value)
    {
        pageBounds.Height = value;
    }

    /// <summary>
    /// Maps the document's rotation value to degrees, leaving 0 for any other value or a null
    /// document. The result is cached, so later rotation changes are not seen.
    /// </summary>
    internal double GetRotationAngle()
    {
        if (rotationResolved)
        {
            return rotationAngle;
        }
        if (document != null)
        {
            if (document.GetRotation() == RotationAngle.RotateAngle90)
            {
                rotationAngle = 90.0;
            }
            else if (document.GetRotation() == RotationAngle.RotateAngle180)
            {
                rotationAngle = 180.0;
            }
            else if (document.GetRotation() == RotationAngle.RotateAngle270)
            {
                rotationAngle = 270.0;
            }
        }
        rotationResolved = true;
        return rotationAngle;
    }

    internal PropertyBag GetResourceMap()
    {
        return resourceMap;
    }

    internal ChildList2 GetPageData()
    {
        return pageData;
    }

    /// <summary>
    /// Builds the rectangle from a four-number array: X and Y from entries 0 and 1, width from
    /// entry 2, height from entry 3 unless that is zero, in which case entry 1 is used. For [0, 0,
    /// 612, 792] this gives (0, 0, 612, 792); for [0, 50, 612, 0] the height becomes 50.
    /// </summary>
    internal RectangleF GetMediaBox()
    {
        if (mediaBoxResolved)
        {
            return mediaBox;
        }
        PropertyBag3 node = document.GetDocumentNode();
        if (node.ContainsKey2(StringResolver.Decode(-75623388)))
        {
            ObjectArray2 box = node.Resolve(document.GetDocumentNode().GetSource(), StringResolver.Decode(-75623388), StringResolver.Decode(-75609455)) as ObjectArray2;
            if (box != null)
            {
                float width = (box[2] as NumericValue).FloatValue();
                float height = ((box[3] as NumericValue).FloatValue() != 0f) ? ((box[3] as NumericValue).FloatValue()) : (box[1] as NumericValue).FloatValue();
                float x = (box[0] as NumericValue).FloatValue();
                float y = (box[1] as NumericValue).FloatValue();
                mediaBox = new RectangleF(new PointF(x, y), new SizeF(width, height));
            }
        }
        mediaBoxResolved = true;
        return mediaBox;
    }

    /// <summary>
    /// Same array layout and zero-height fallback as GetMediaBox, but read straight from the node
    /// with GetValue instead of Resolve.
    /// </summary>
    internal RectangleF GetCropBox()
    {
        if (cropBoxResolved)
        {
            return cropBox;
        }
        PropertyBag3 node = document.GetDocumentNode();
        if (node.ContainsKey2(StringResolver.Decode(-75623370)))
        {
            ObjectArray2 box = node.GetValue(StringResolver.Decode(-75623370)) as ObjectArray2;
            if (box != null)
            {
                float width = (box[2] as NumericValue).FloatValue();
                float height = ((box[3] as NumericValue).FloatValue() != 0f) ? ((box[3] as NumericValue).FloatValue()) : (box[1] as NumericValue).FloatValue();
                float x = (box[0] as NumericValue).FloatValue();
                float y = (box[1] as NumericValue).FloatValue();
                cropBox = new RectangleF(new PointF(x, y), new SizeF(width, height));
            }
        }
        cropBoxResolved = true;
        return cropBox;
    }

    internal bool GetRenderHighlights()
    {
        return renderHighlights;
    }

    internal void SetRenderHighlights(bool value)
    {
        renderHighlights = value;
    }

    internal bool GetRenderAnnotations()
    {
        return renderAnnotations;
    }

    internal void SetRenderAnnotations(bool value)
    {
        renderAnnotations = value;
    }

    internal int GetZoomLevel()
    {
        return zoomLevel;
    }

    internal void SetZoomLevel(int value)
    {
        zoomLevel = value;
    }

    internal int GetScrollOffset()
    {
        return scrollOffset;
    }

    internal void SetScrollOffset(int value)
    {
        scrollOffset = value;
    }

    /// <summary>
    /// Parses content only when asked and not yet parsed; the page size is refreshed on every call.
    /// </summary>
    internal void LoadPageContent(DocumentCanvas page, bool loadContent)
    {
        try
        {
            if (loadContent && pageData == null)
            {
                resourceMap = PageMetadataReader.GetInstance().BuildPageData(page);
                // The page list is written into a memory buffer, rewound, and the whole buffer is
                // handed to ContentParser.
                using (MemoryStream memoryStream = new MemoryStream())
                {
                    page.GetPageList().akvu(memoryStream);
                    memoryStream.Position = 0L;
                    ContentParser parser = new ContentParser(memoryStream.ToArray());
                    pageData = parser.Parse();
                }
            }
            // Canvas width and height are converted from points to the base unit, and the pixel
            // sizes are those values truncated to int.
            SizeF pageSize = new SizeF(dpiConverter.ToBase(page.__n2233a72ebfd72adeb1235ea9().Width, MeasureUnit2.Point), dpiConverter.ToBase(page.__n2233a72ebfd72adeb1235ea9().Height, MeasureUnit2.Point));
            SetPageWidth(pageSize.Width);
            SetPageHeight(pageSize.Height);
            pixelWidth = (int)GetPageWidth();
            pixelHeight = (int)GetPageHeight();
        }
        catch (Exception ex)
        {
            lastError = ex.StackTrace;
        }
    }

    /// <summary>
    /// Same loading as LoadPageContent, done under syncRoot, and also turns the resource map's
    /// annotation array into regions at the given scale.
    /// </summary>
    internal void LoadPageContentScaled(DocumentCanvas page, bool loadContent, float scale)
    {
        lock (syncRoot)
        {
            try
            {
                if (loadContent && pageData == null)
                {
                    resourceMap = PageMetadataReader.GetInstance().BuildPageData(page);
                    using (MemoryStream memoryStream = new MemoryStream())
                    {
                        page.GetPageList().akvu(memoryStream);
                        memoryStream.Position = 0L;
                        ContentParser parser = new ContentParser(memoryStream.ToArray());
                        pageData = parser.Parse();
                    }
                }
                // If resourceMap is still null here, the exception is caught below and the page
                // size is not updated.
                if (resourceMap.Contains(StringResolver.Decode(-75567098)))
                {
                    ObjectArray2 annotationArray = resourceMap[StringResolver.Decode(-75567098)] as ObjectArray2;
                    if (annotationArray != null)
                    {
                        LoadAnnotations(annotationArray, page, scale);
                    }
                }
                SizeF pageSize = new SizeF(dpiConverter.ToBase(page.__n2233a72ebfd72adeb1235ea9().Width, MeasureUnit2.Point), dpiConverter.ToBase(page.__n2233a72ebfd72adeb1235ea9().Height, MeasureUnit2.Point));
                SetPageWidth(pageSize.Width);
                SetPageHeight(pageSize.Height);
                pixelWidth = (int)GetPageWidth();
                pixelHeight = (int)GetPageHeight();
            }
            catch (Exception ex)
            {
                lastError = ex.StackTrace;
            }
        }
    }

    /// <summary>
    /// Resolves each array entry either directly or through a ValueReference, reads its name,
    /// contents, value array, rectangle and border width, then adds a scaled region. Values not
    /// found on an entry keep what the previous entry set, because they live in fields and in
    /// locals declared outside the loop.
    /// </summary>
    private void LoadAnnotations(ObjectArray2 annotationArray, DocumentCanvas page, float scale)
    {
        RectangleF rect = RectangleF.Empty;
        ObjectArray2 valueArray = new ObjectArray2();
        annotationBounds.Clear();
        annotations.Clear();
        for (int i = 0; i < annotationArray.GetCount(); i++)
        {
            PropertyBag3 annotation;
            // Exact type check: an entry of any other type is treated as a ValueReference.
            if (annotationArray[i].GetType() == typeof(PropertyBag3))
            {
                annotation = annotationArray[i] as PropertyBag3;
            }
            else
            {
                annotation = (annotationArray[i] as ValueReference).GetValue() as PropertyBag3;
            }
            if (annotation.ContainsKey2(StringResolver.Decode(-75527467)))
            {
                PdfName name = annotation.GetValue(StringResolver.Decode(-75527467)) as PdfName;
                if (name == null)
                {
                    name = ((annotation.GetValue(StringResolver.Decode(-75527467)) as ValueReference).GetValue() as PdfName);
                }
                annotationName = name.GetName();
            }
            if (annotation.ContainsKey2(StringResolver.Decode(-75685348)))
            {
                PropertyBag3 childDictionary = annotation.GetValue(StringResolver.Decode(-75685348)) as PropertyBag3;
                if (childDictionary == null)
                {
                    childDictionary = ((annotation.GetValue(StringResolver.Decode(-75685348)) as ValueReference).GetValue() as PropertyBag3);
                }
                if (childDictionary.ContainsKey2(StringResolver.Decode(-75563713)))
                {
                    annotationContents = ((childDictionary.GetValue(StringResolver.Decode(-75563713)) as TextValue).acky());
                }
                if (childDictionary.ContainsKey2(StringResolver.Decode(-75684883)))
                {
                    valueArray = (childDictionary.GetValue(StringResolver.Decode(-75684883)) as ObjectArray2);
                    if (valueArray == null)
                    {
                        ValueReference reference = childDictionary.GetValue(StringResolver.Decode(-75684883)) as ValueReference;
                        if (reference != null)
                        {
                            valueArray = (reference.GetValue() as ObjectArray2);
                        }
                    }
                    // Last fallback: the entry is read as text and converted through the host
                    // document's advu.
                    if (valueArray == null)
                    {
                        valueArray = ((document as PageElement).GetHost() as PdfDocument3).advu(childDictionary.GetValue(StringResolver.Decode(-75684883)) as TextValue);
                    }
                }
            }
            if (annotation.ContainsKey2(StringResolver.Decode(-75575781)))
            {
                rect = (annotation.GetValue(StringResolver.Decode(-75575781)) as ObjectArray2).GetBounds();
            }
            if (annotation.ContainsKey2(StringResolver.Decode(-75576531)))
            {
                valueArray = (annotation.GetValue(StringResolver.Decode(-75576531)) as ObjectArray2);
                if (valueArray == null)
                {
                    ValueReference reference = annotation.GetValue(StringResolver.Decode(-75576531)) as ValueReference;
                    if (reference != null)
                    {
                        valueArray = (reference.GetValue() as ObjectArray2);
                    }
                }
                if (valueArray == null)
                {
                    valueArray = ((document as PageElement).GetHost() as PdfDocument3).advu(annotation.GetValue(StringResolver.Decode(-75576531)) as TextValue);
                }
            }
            if (annotation.ContainsKey2(StringResolver.Decode(-75574190)))
            {
                ObjectArray2 border = annotation.GetValue(StringResolver.Decode(-75574190)) as ObjectArray2;
                borderWidth = border[2].__n3a777cb96aae22283de3ab97();
            }
            // Checked after the border array, so a width from this dictionary wins when both are
            // present.
            if (annotation.ContainsKey2(StringResolver.Decode(-75575025)))
            {
                PropertyBag3 borderStyle = annotation.GetValue(StringResolver.Decode(-75575025)) as PropertyBag3;
                if (borderStyle != null && borderStyle.ContainsKey2(StringResolver.Decode(-75685414)))
                {
                    borderWidth = (borderStyle.GetValue(StringResolver.Decode(-75685414)) as NumericValue).FloatValue();
                }
            }
            // The duplicate check uses the unscaled rectangle.
            if (!annotationBounds.ContainsKey(rect))
            {
                AddAnnotationRegion(page, rect, annotationContents, scale, borderWidth, annotationName, valueArray);
            }
        }
    }

    /// <summary>
    /// Scales the rectangle and flips its Y axis so the region is measured from the page top:
    /// regionY = scaledHeight - Y*scale - Height*scale. With scaledHeight 800, Y 100, Height 50 and
    /// scale 1, regionY is 650.
    /// </summary>
    private void AddAnnotationRegion(DocumentCanvas page, RectangleF rect, string contents, float scale, float width, string name, ObjectArray2 values)
    {
        float scaledHeight = dpiConverter.FromBase(pixelHeight * scale, MeasureUnit2.Point);
        regionX = rect.X * scale;
        regionRawHeight = rect.Height;
        regionY = scaledHeight - rect.Y * scale - regionRawHeight * scale;
        regionWidth = rect.Width * scale;
        regionHeight = rect.Height * scale;
        regionBounds = new RectangleF(regionX, regionY, regionWidth, regionHeight);
        TextSpan item = new TextSpan(regionBounds, contents, width, name, values);
        annotations.Add(item);
        if (!annotationBounds.ContainsKey(regionBounds))
        {
            annotationBounds.Add(regionBounds, contents);
        }
    }

    /// <summary>
    /// span.nee() is the dictionary key and span.nef() its value; when the key is already present,
    /// the first value is kept.
    /// </summary>
    internal void AddAnnotation(PageLayout9 layout, TextSpan span)
    {
        linkedAnnotations.Add(span);
        if (!linkedAnnotationBounds.ContainsKey(span.nee()))
        {
            linkedAnnotationBounds.Add(span.nee(), span.nef());
        }
    }

    internal void AddFormField(PageLayout9 layout, TextLayout2 field)
    {
        formFields.Add(field);
        if (!formFieldBounds.ContainsKey(field.GetBounds()))
        {
            formFieldBounds.Add(field.GetBounds(), field.GetText());
        }
    }

    /// <summary>
    /// Maps a rectangle into display coordinates. All sizes are multiplied by scale, and the given
    /// layout's rotation decides how X and Y are placed using its pageOffsetX and vertical offset.
    /// Without rotation, Y is only shifted by the scaled page height.
    /// </summary>
    internal RectangleF TransformBounds(PageLayout9 layout, RectangleF rect, float scale, bool applyRotation)
    {
        float scaledWidth = dpiConverter.FromBase(layout.GetPageWidth() * scale, MeasureUnit2.Point);
        float scaledHeight = dpiConverter.FromBase(pixelHeight * scale, MeasureUnit2.Point);
        regionX = rect.X * scale;
        regionRawHeight = rect.Height;
        regionWidth = rect.Width * scale;
        regionHeight = rect.Height * scale;
        if (!applyRotation)
        {
            regionY = scaledHeight + rect.Y * scale;
        }
        else if (layout.GetRotationAngle() == 90.0)
        {
            // At 90 degrees X is mirrored against the scaled height: with scaledHeight 600 and a
            // scaled X of 100, regionX is 500 plus pageOffsetX.
            float previousX = regionX;
            regionX = scaledHeight - previousX;
            regionX += layout.pageOffsetX;
            regionY = rect.Y * scale + layout.GetVerticalOffset();
        }
        else if (layout.GetRotationAngle() == 180.0)
        {
            // At 180 degrees X is mirrored against the scaled width, and Y is measured down from
            // the scaled height, less the region height and a constant 9.
            float previousX = regionX;
            regionX = scaledWidth - previousX;
            regionX += layout.pageOffsetX;
            regionY = scaledHeight - rect.Y * scale + layout.GetVerticalOffset() - regionHeight - 9f;
        }
        else if (layout.GetRotationAngle() == 270.0)
        {
            // At 270 degrees X is only shifted, and Y is measured from the scaled width instead of
            // the height.
            regionX += layout.pageOffsetX;
            regionY = scaledWidth - rect.Y * scale + layout.GetVerticalOffset() - regionHeight - 9f;
        }
        else
        {
            // 0 degrees and any unlisted angle: both coordinates are only shifted by the layout's
            // offsets.
            regionX += layout.pageOffsetX;
            regionY = rect.Y * scale + layout.GetVerticalOffset();
        }
        regionBounds = new RectangleF(regionX, regionY, regionWidth, regionHeight);
        return regionBounds;
    }

    /// <summary>
    /// Forces the invariant culture while drawing and puts the old one back afterwards. offsetByOne
    /// translates before the state is saved, so that one-unit shift remains on the caller's
    /// Graphics after Restore.
    /// </summary>
    public void Render(Graphics graphics, bool offsetByOne)
    {
        try
        {
            CultureInfo currentCulture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            if (offsetByOne)
            {
                graphics.TranslateTransform(1f, 1f);
            }
            GraphicsState gstate = graphics.Save();
            // Moves the origin to the page's left edge; DrawPageBorder relies on this and
            // subtracts Left from the width.
            graphics.TranslateTransform(GetPageBounds().Left, 0f);
            DrawPageBorder(graphics);
            new DpiConverter(graphics);
            // Clipping keeps drawing inside the page, and the clip's visible height is what
            // PageRenderer4 receives.
            graphics.SetClip(GetPageBounds(), CombineMode.Replace);
            if (pageData == null)
            {
                // Content is parsed on first draw if no load has run yet.
                LoadPageContent(document, true);
            }
            new PageRenderer4(pageData, resourceMap, graphics, true, noOpHelper, graphics.VisibleClipBounds.Height).Render();
            graphics.Restore(gstate);
            Thread.CurrentThread.CurrentCulture = currentCulture;
        }
        catch (Exception ex)
        {
            lastError = ex.StackTrace;
        }
    }

    /// <summary>
    /// Shrinks the width by the pen width plus Left, and the height by the pen width, so the right
    /// and bottom edges of the outline stay inside. With Left 10, width 600 and pen width 1, the
    /// drawn width is 589.
    /// </summary>
    private void DrawPageBorder(Graphics graphics)
    {
        RectangleF bounds = GetPageBounds();
        bounds.Width -= (int)borderPen.Width + bounds.Left;
        bounds.Height -= (int)borderPen.Width;
        bounds.Width = (int)(bounds.Width * widthScale);
        graphics.FillRectangle(Brushes.White, bounds);
        graphics.DrawRectangle(borderPen, bounds.X, bounds.Y, bounds.Width, bounds.Height);
    }

    /// <summary>
    /// Moves the page horizontally while keeping its top, width and height.
    /// </summary>
    public void SetPageX(int x)
    {
        float left = x;
        RectangleF topBounds = GetPageBounds();
        float top = topBounds.Top;
        RectangleF widthBounds = GetPageBounds();
        float width = widthBounds.Width;
        RectangleF heightBounds = GetPageBounds();
        SetPageBounds(new RectangleF(left, top, width, heightBounds.Height));
    }

    /// <summary>
    /// Disposes the drawing surface and empties every collected list, lookup and resource-map
    /// entry. pageData is kept, so a later Render does not parse again.
    /// </summary>
    internal void ReleaseResources()
    {
        if (canvasGraphics != null)
        {
            canvasGraphics.Dispose();
        }
        highlightRects.Clear();
        if (GetResourceMap() != null)
        {
            if (GetResourceMap().GetEntries() != null)
            {
                GetResourceMap().GetEntries().Clear();
            }
        }
        annotationBounds.Clear();
        annotations.Clear();
        linkedAnnotationBounds.Clear();
        linkedAnnotations.Clear();
        formFieldBounds.Clear();
        formFields.Clear();
    }

    /// <summary>
    /// Renders the page off-screen onto a white bitmap, swapping width and height at 90 and 270
    /// degrees, and copies the renderer's collected assp items into elements.
    /// PageRenderer4.Commands is static and is cleared first, so commands from earlier renders do
    /// not carry over.
    /// </summary>
    internal bool ExtractText(int pageIndex, string text, out List<TextElement4> elements)
    {
        searchText = text;
        elements = new List<TextElement4>();
        bool result = false;
        PageRenderer4.Commands.Clear();
        double height = GetPageHeight();
        double width = GetPageWidth();
        if (GetRotationAngle() == 90.0 || GetRotationAngle() == 270.0)
        {
            width = GetPageHeight();
            height = GetPageWidth();
        }
        using (Bitmap bitmap = new Bitmap((int)width, (int)height))
        {
            using (Graphics graphics = Graphics.FromImage(bitmap))
            {
                graphics.TranslateTransform(0f, 0f);
                graphics.FillRectangle(Brushes.White, new Rectangle(0, 0, (int)width, (int)height));
                if (pageData == null)
                {
                    LoadPageContent(document, true);
                }
                PageRenderer4 renderer = new PageRenderer4(pageData, resourceMap, graphics, true, new NoOpHelper(), (float)height);
                CultureInfo currentCulture = Thread.CurrentThread.CurrentCulture;
                Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
                renderer.Render();
                Thread.CurrentThread.CurrentCulture = currentCulture;
                elements.AddRange(renderer.assp);
            }
        }
        return result;
    }
}
