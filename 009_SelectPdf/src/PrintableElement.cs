/*
 * Keeps one layer's drawing stream and its entries in the document's shared catalog dictionaries.
 * RenderNode picks or builds a PageCanvas for a page node, sizes it from the page box or crop box,
 * applies rotation and clipping, and registers the layer under its Path in that page's resources.
 * When a registered stream changes, OnStreamChanging closes one pending canvas and calls
 * BindCanvas, which writes the layer's marker bytes. Visible, ApplyHidden and PrintPolicy edit
 * arrays and usage dictionaries found through the catalog. SourceNode and Path are resolved lazily
 * by ResolveSource, and many methods read or write parentPage's fields rather than this
 * instance's, so parentPage must be set before any of them runs.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;

/// <summary>
/// Represents an element whose content is drawn into page content streams
/// and whose visibility and print behavior are kept in the document.
/// </summary>
public sealed class PrintableElement : ISource
{
    #region Fields

    /// <summary>
    /// Set by RenderNode and by BindSource. Read through SourceNode, which may first run
    /// ResolveSource.
    /// </summary>
    private DocumentCanvas sourceNode;
    /// <summary>
    /// Current canvas. RenderNode, CreateCanvas, OnStreamChanging and BindCanvas all reassign it,
    /// so it holds whichever canvas was handled last.
    /// </summary>
    private PageCanvas canvas;
    /// <summary>
    /// Created in the constructor and used as the output of the first canvas RenderNode builds.
    /// LoadDrawing may replace parentPage's buffer, and Release sets it to null.
    /// </summary>
    internal PdfStream2 RenderBuffer;
    private RenderContext renderContext;
    /// <summary>
    /// Only the constructor assigns it, to true, so RenderNode takes the SetClipRect branch rather
    /// than DrawClipFrame.
    /// </summary>
    private bool clipToCrop;
    /// <summary>
    /// When true, the Canvas property renders SourceNode again. RenderNode clears it.
    /// </summary>
    private bool dirty;
    private ColorSpace3 layout;
    private string path;
    private string title;
    internal PropertyBag3 PrintSettings;
    internal PropertyBag3 PrintDictionary;
    private PrintMode printPolicy;
    /// <summary>
    /// Set by BindCanvas after it writes this layer's marker bytes to a canvas.
    /// </summary>
    internal bool PrintPending;
    /// <summary>
    /// Reference that identifies this layer. BindSource compares it with group references, and the
    /// visibility methods add it to or remove it from catalog arrays.
    /// </summary>
    private ValueReference content;
    private PrintableElement parentPage;
    private Document3 container;
    private LayerCollection style;
    internal int Depth;
    internal bool HiddenFlag;
    internal ObjectArray2 PrintMarks;
    internal PrintableElement NestedPage;
    /// <summary>
    /// Until BindSource sets this on parentPage, every read of SourceNode or Path runs
    /// ResolveSource again, and that scans all pages.
    /// </summary>
    private bool sourceResolved;
    /// <summary>
    /// Set only when LoadDrawing finds an annotation list. Otherwise each read of Drawing runs
    /// LoadDrawing again.
    /// </summary>
    private bool drawingLoaded;

    internal bool visible = true;
    private PropertyBag3 attributes = new PropertyBag3();
    /// <summary>
    /// Nodes already drawn or bound. RenderNode uses this list to decide whether a node needs a new
    /// canvas on its own stream.
    /// </summary>
    internal List<DocumentCanvas> RenderedNodes = new List<DocumentCanvas>();
    internal ObjectArray2 MarkupTable = new ObjectArray2();
    /// <summary>
    /// BindCanvas writes a marker for each of these before writing this layer's own marker.
    /// </summary>
    internal List<PrintableElement> ChildPages = new List<PrintableElement>();
    internal List<PrintableElement> SiblingPages = new List<PrintableElement>();
    /// <summary>
    /// Used as a set of canvases still waiting to be closed. OnStreamChanging removes one entry per
    /// event.
    /// </summary>
    private Dictionary<PageCanvas, PageCanvas> canvases = new Dictionary<PageCanvas, PageCanvas>();
    /// <summary>
    /// First canvas made for each node. Later RenderNode calls for that node reuse it and return
    /// early.
    /// </summary>
    private Dictionary<DocumentCanvas, PageCanvas> canvasByNode = new Dictionary<DocumentCanvas, PageCanvas>();
    /// <summary>
    /// Trimmed names of resource entries whose nested reference matched, filled by ResolveSource on
    /// parentPage.
    /// </summary>
    internal List<string> SourcePaths = new List<string>();

    #endregion



    #region Contructor

    /// <summary>
    /// Creates the element with its own empty stream and crop clipping on. No canvas exists until
    /// RenderNode runs.
    /// </summary>
    internal PrintableElement()
    {
        clipToCrop = true;
        RenderBuffer = new PdfStream2();
    }

    #endregion



    #region Properties

    internal ValueReference Content
    {
        get { return content; }
        set { content = value; }
    }

    internal PropertyBag3 Attributes
    {
        get { return attributes; }
        set { attributes = value; }
    }

    internal ColorSpace3 Layout
    {
        get { return layout; }
        set { layout = value; }
    }

    /// <summary>
    /// Reading this may run ResolveSource, which can set sourceNode on parentPage as a side effect.
    /// </summary>
    internal DocumentCanvas SourceNode
    {
        get
        {
            if (!sourceResolved)
                ResolveSource();
            return sourceNode;
        }
        set { sourceNode = value; }
    }

    internal Document3 Container
    {
        get { return container; }
        set { container = value; }
    }

    /// <summary>
    /// Like SourceNode, reading this may first scan every page through ResolveSource.
    /// </summary>
    internal string Path
    {
        get
        {
            if (!sourceResolved)
                ResolveSource();
            return path;
        }
        set { path = value; }
    }

    internal PrintableElement ParentPage
    {
        get { return parentPage; }
        set { parentPage = value; }
    }

    public string Title
    {
        get { return title; }
    }

    /// <summary>
    /// The title is always stored, but the attribute entry is written only for a non-empty title,
    /// so passing null or an empty string leaves any earlier entry in Attributes unchanged.
    /// </summary>
    public void ApplyTitle(string value)
    {
        title = value;
        if (Attributes != null)
        {
            if (title != null && Title != string.Empty)
            {
                Attributes.SetEntry(StringResolver.Decode(-75528125), new TextValue(title));
            }
        }
    }

    /// <summary>
    /// When Attributes holds the entry, the getter overwrites the cached field with the stored
    /// item's IsHidden result on every read. The setter stores a new AnnotationItem and then moves
    /// Content between the catalog's arrays.
    /// </summary>
    public bool Visible
    {
        get
        {
            if (Attributes != null && Attributes.ContainsKey2(StringResolver.Decode(-75594165)))
            {
                visible = (Attributes.GetValue(StringResolver.Decode(-75594165)) as AnnotationItem).IsHidden();
            }
            return visible;
        }
        set
        {
            visible = value;
            if (Attributes != null)
            {
                Attributes.SetEntry(StringResolver.Decode(-75594165), new AnnotationItem(value));
            }
            UpdateVisibilityState(value);
        }
    }

    /// <summary>
    /// Renders SourceNode on first use, or again when dirty is set.
    /// </summary>
    private PageCanvas Canvas
    {
        get
        {
            if (canvas == null || dirty)
                RenderNode(SourceNode);
            return canvas;
        }
    }

    /// <summary>
    /// With PrintSettings present, only AlwaysPrint and NeverPrint write a name, and any other mode
    /// leaves the existing entry. With PrintSettings null, CreatePrintDictionary builds it and
    /// chooses the name from parentPage.PrintPolicy, not from this field.
    /// </summary>
    public PrintMode PrintPolicy
    {
        get { return printPolicy; }
        set
        {
            printPolicy = value;
            if (PrintSettings != null)
            {
                if (printPolicy.Equals(PrintMode.AlwaysPrint))
                {
                    PrintSettings.SetEntry(StringResolver.Decode(-75593991), new PdfName(StringResolver.Decode(-75593692)));
                    return;
                }
                if (PrintPolicy.Equals(PrintMode.NeverPrint))
                {
                    PrintSettings.SetEntry(StringResolver.Decode(-75593991), new PdfName(StringResolver.Decode(-75593667)));
                    return;
                }
            }
            else
            {
                CreatePrintDictionary();
            }
        }
    }

    /// <summary>
    /// Built once, on the first read, from container and parentPage as they are at that moment.
    /// Later changes to either field do not reach an existing collection.
    /// </summary>
    public LayerCollection Style
    {
        get
        {
            if (style == null)
            {
                style = new LayerCollection(container, parentPage);
                style.UseLegacyOrder = true;
            }
            return style;
        }
    }

    internal bool Hidden
    {
        get { return HiddenFlag; }
    }

    /// <summary>
    /// Stores the flag and then updates the matching array in the catalog through
    /// UpdateHiddenState.
    /// </summary>
    internal void ApplyHidden(bool value)
    {
        HiddenFlag = value;
        UpdateHiddenState(value);
    }

    /// <summary>
    /// LoadDrawing may swap parentPage's buffer, while this getter returns this instance's
    /// RenderBuffer.
    /// </summary>
    internal PdfStream2 Drawing
    {
        get
        {
            if (!drawingLoaded)
                LoadDrawing();
            return RenderBuffer;
        }
    }

    #endregion

    /// <summary>
    /// Returns the canvas to draw this layer on for the given node. Each call that does not return
    /// early pushes a new graphics state and re-applies rotation and clipping.
    /// </summary>
    public PageCanvas RenderNode(DocumentCanvas node)
    {
        PdfPage4 page = node as PdfPage4;

        sourceNode = node;
        if (canvas == null)
        {
            // Runs only on the first call, so parentPage is added to the node's container once.
            node.GetOrCreateContainer().Add(new ValueReference(parentPage));
        }

        // Registers parentPage.Content under Path with all leading slashes trimmed: "//L1" becomes
        // "L1". The key goes in the nested dictionary when one exists, and otherwise goes directly
        // in the resources.
        ImageResourceCache resources = node.__nb507e7ba8e4e38eddee13c9a();
        if (resources != null && resources.ContainsKey2(StringResolver.Decode(-75593715)))
        {
            PropertyBag3 properties = resources.GetValue(StringResolver.Decode(-75593715)) as PropertyBag3;
            if (properties != null)
            {
                properties[parentPage.Path.TrimStart(new char[] { '/' })] = parentPage.Content;
            }
            else
            {
                resources.SetEntry(parentPage.Path.TrimStart(new char[] { '/' }), parentPage.Content);
            }
        }
        else if (resources != null)
        {
            resources.SetEntry(parentPage.Path.TrimStart(new char[] { '/' }), parentPage.Content);
        }

        if (canvas == null)
        {
            // First-canvas path. The canvas size comes from the crop box if the node has one, and
            // otherwise from the box found by the fallback lookup.
            PageCanvas.ContextFactory factory = new PageCanvas.ContextFactory(SourceNode.__nb507e7ba8e4e38eddee13c9a);

            // True only when the first box key is present directly. ResolveWithFallback may still
            // find a box through the second key, but the vertical offset is then not applied.
            bool hasOffset = false;

            if (node.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623370)))
            {
                hasOffset = true;
            }

            ObjectArray2 box = node.GetDocumentNode().ResolveWithFallback(StringResolver.Decode(-75623370), StringResolver.Decode(-75609455)) as ObjectArray2;
            float leftUpperX = 0f;
            float leftUpperY = 0f;
            float rightLowerX = 0f;
            float rightLowerY = 0f;
            // Reads the box as four numbers in order. When no box is found, all four stay zero.
            if (box != null)
            {
                leftUpperX = (box[0] as NumericValue).FloatValue();
                leftUpperY = (box[1] as NumericValue).FloatValue();
                rightLowerX = (box[2] as NumericValue).FloatValue();
                rightLowerY = (box[3] as NumericValue).FloatValue();
            }

            ObjectArray2 cropBox = null;
            if (node.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623388)))
            {
                cropBox = node.GetDocumentNode().ResolveWithFallback(StringResolver.Decode(-75623388), StringResolver.Decode(-75609455)) as ObjectArray2;
                float cropLeft = (cropBox[0] as NumericValue).FloatValue();
                float cropTop = (cropBox[1] as NumericValue).FloatValue();
                float cropRight = (cropBox[2] as NumericValue).FloatValue();
                float cropBottom = (cropBox[3] as NumericValue).FloatValue();
                // Handles a crop box with negative coordinates whose magnitudes match the page.
                // Example: crop [-612, -792, 612, 792] on a 612x792 page gives Floor(Abs(-792)) =
                // 792 for the height and 612 for the width, and the canvas size becomes (612, 792)
                // from the larger corner.
                if ((cropLeft < 0 || cropTop < 0 || cropRight < 0 || cropBottom < 0)
                    && Math.Floor(Math.Abs(cropTop)) == Math.Floor(Math.Abs(node.__n2233a72ebfd72adeb1235ea9().Height))
                    && Math.Floor(Math.Abs(cropLeft)) == Math.Floor(Math.Abs(node.__n2233a72ebfd72adeb1235ea9().Width)))
                {
                    RectangleF bounds = new RectangleF(Math.Min(cropLeft, cropRight), Math.Min(cropTop, cropBottom), Math.Max(cropLeft, cropRight), Math.Max(cropTop, cropBottom));
                    canvas = new PageCanvas(new SizeF(bounds.Width, bounds.Height), factory, RenderBuffer);
                }
                else
                {
                    // Any other crop box keeps the page size, and the crop array is stored on the
                    // canvas's aome field.
                    canvas = new PageCanvas(node.__n2233a72ebfd72adeb1235ea9(), factory, RenderBuffer);
                    canvas.aome = cropBox;
                }
            }
            else
            {
                // Same negative-box test as above, applied to the page box when there is no crop
                // box.
                if ((leftUpperX < 0 || leftUpperY < 0 || rightLowerX < 0 || rightLowerY < 0)
                    && Math.Floor(Math.Abs(leftUpperY)) == Math.Floor(Math.Abs(node.__n2233a72ebfd72adeb1235ea9().Height))
                    && Math.Floor(Math.Abs(rightLowerX)) == Math.Floor(node.__n2233a72ebfd72adeb1235ea9().Width))
                {
                    RectangleF bounds = new RectangleF(Math.Min(leftUpperX, rightLowerX), Math.Min(leftUpperY, rightLowerY), Math.Max(leftUpperX, rightLowerX), Math.Max(leftUpperY, rightLowerY));
                    canvas = new PageCanvas(new SizeF(bounds.Width, bounds.Height), factory, RenderBuffer);
                }
                else
                {
                    canvas = new PageCanvas(node.__n2233a72ebfd72adeb1235ea9(), factory, RenderBuffer);
                }
            }

            // Uses the fourth box value as the vertical offset.
            if (hasOffset) canvas.SetVerticalOffset(rightLowerY);


            if (page != null)
            {
                // For a PdfPage4 node, the document's color mode is applied to the canvas and also
                // kept in Layout.
                AnnotationCollection annotations = page.GetDocument().alpq();
                if (annotations != null)
                {
                    canvas.SetColorMode(annotations.GetDocument().myt());
                    Layout = annotations.GetDocument().myt();
                }
            }

            // Registers the new canvas as pending, so OnStreamChanging will close it, and as this
            // node's canvas.
            if (!canvases.ContainsKey(canvas))
            {
                canvases[canvas] = canvas;
            }

            if (!canvasByNode.ContainsKey(node))
            {
                canvasByNode[node] = canvas;
            }

            // From now on, changes to RenderBuffer call OnStreamChanging.
            RenderBuffer.AddChangingHandler(new FrameHandler(OnStreamChanging));
        }
        else if (!RenderedNodes.Contains(node))
        {
            CreateCanvas(node);
        }
        else if (node is PageElement && !canvases.ContainsKey(canvas))
        {
            CreateCanvas(node);
        }
        else if (canvasByNode.ContainsKey(node))
        {
            canvas = canvasByNode[node];
            return canvas;
        }

        // Writes a newline first so the state operators below begin on a line of their own.
        canvas.GetOutput().__n4ea4e67787733bd9bf0c3f5d(Environment.NewLine);

        renderContext = canvas.PushState();

        PointF origin = node.GetContentOrigin();
        // A content origin that is negative on both axes takes the document-state path. Otherwise
        // page rotation is applied.
        if (origin.X < 0f && origin.Y < 0f)
        {
            canvas.ApplyDocumentState(node);
        }
        else
        {
            canvas.ApplyPageRotation();
        }

        if (PageCanvas.HasSyncedText())
        {
            canvas.aonl(node);
        }

        // && binds tighter than ||. The branch therefore runs for a PageElement source with
        // non-zero rotation, or for any node whose dictionary has the rotation key.
        if (SourceNode is PageElement && node.GetRotation() != 0 || node.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75609468)))
        {
            NumericValue rotation = null;
            // An explicit dictionary entry, direct or indirect, takes precedence over the node's
            // RotationAngle.
            if (node.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75609468)))
            {
                rotation = node.GetDocumentNode().GetValue(StringResolver.Decode(-75609468)) as NumericValue;
                if (rotation == null)
                {
                    rotation = DocumentWriter2.UnwrapIndirect(node.GetDocumentNode().GetValue(StringResolver.Decode(-75609468))) as NumericValue;
                }
            }
            else if (node.GetRotation() != 0)
            {
                rotation = new NumericValue(0);
                if (node.GetRotation() == RotationAngle.RotateAngle90) rotation.nqv(90f);
                if (node.GetRotation() == RotationAngle.RotateAngle180) rotation.nqv(180f);
                if (node.GetRotation() == RotationAngle.RotateAngle270) rotation.nqv(270f);
            }
            // For 90 degrees the origin moves to (0, height) and the clip size is swapped: a
            // 612x792 page gets a 792x612 clip. With a crop box, the crop origin is subtracted.
            // For example, crop Y=10, X=20, Height=700, Width=500 on a page of height 792 gives
            // (690, 480).
            if (rotation.FloatValue() == 90f)
            {
                SizeF pageSize = node.__n2233a72ebfd72adeb1235ea9();
                canvas.MoveTo(0f, pageSize.Height);
                canvas.SetLeading(-90f);
                if (node.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623388)))
                {
                    RectangleF crop = node.GetSelectionModel().rwg().GetCropBox();
                    canvas.MoveTo(crop.Y, crop.X);
                    float cropTop = crop.Y;
                    float cropLeft = crop.X;
                    if (pageSize.Height < crop.Height)
                        canvas.ClipBox.Size = new SizeF(pageSize.Height - cropTop, crop.Width - cropLeft);
                    else
                        canvas.ClipBox.Size = new SizeF(crop.Height - cropTop, crop.Width - cropLeft);
                }
                else
                {
                    canvas.ClipBox.Size = new SizeF(pageSize.Height, pageSize.Width);
                }
            }
            else if (rotation.FloatValue() == 180f)
            {
                // For 180 degrees only the origin moves, to the opposite corner, and the clip
                // keeps its size.
                SizeF pageSize = node.__n2233a72ebfd72adeb1235ea9();
                canvas.MoveTo(pageSize.Width, pageSize.Height);
                canvas.SetLeading(-180f);
            }
            else if (rotation.FloatValue() == 270f)
            {
                // For 270 degrees the origin moves to (width, 0) and the clip size is swapped, as
                // for 90.
                SizeF pageSize = node.__n2233a72ebfd72adeb1235ea9();
                canvas.MoveTo(pageSize.Width, 0f);
                canvas.SetLeading(-270f);
                canvas.ClipBox.Size = new SizeF(pageSize.Height, pageSize.Width);
            }
        }

        if (page != null)
        {
            RectangleF translateBy = page.GetDocument().alpm(page, true);
            Margins margins = page.GetDocument().alpn().rvk();

            // The clip rectangle is applied only when the content origin is non-negative on both
            // axes, which mirrors the test used for ApplyDocumentState above.
            if (clipToCrop)
            {
                PointF contentOrigin = node.GetContentOrigin();
                if (contentOrigin.X >= 0f && contentOrigin.Y >= 0f)
                {
                    canvas.SetClipRect(translateBy);
                }
            }
            else
            {
                canvas.DrawClipFrame(translateBy.X, translateBy.Y, margins.GetLeft(),
                    margins.GetTop(), margins.GetRight(), margins.GetBottom());
            }
        }

        // Recording the node sends the next call for it to the canvasByNode reuse branch.
        if (!RenderedNodes.Contains(node))
        {
            RenderedNodes.Add(node);
        }

        // Registers this element with the canvas as its annotation collector and clears dirty, so
        // the Canvas getter stops re-rendering.
        canvas.SetAnnotationCollector(this);
        dirty = false;

        return canvas;
    }

    /// <summary>
    /// Finishes the canvas output and drops both the canvas and the buffer. After this,
    /// ISource.Provide returns null.
    /// </summary>
    internal void Release()
    {
        if (canvas != null)
        {
            canvas.GetOutput().ies();
        }
        if (RenderBuffer != null)
        {
            RenderBuffer = null;
        }
        if (canvas != null)
        {
            canvas = null;
        }
    }

    /// <summary>
    /// Moves Content between the two arrays held in the config dictionary. The properties and
    /// config dictionaries may each be stored directly or by reference. Nothing changes when the
    /// catalog entry, the config dictionary or Content is missing.
    /// </summary>
    private void UpdateVisibilityState(bool visible)
    {
        PropertyBag3 catalog = container.apoe();
        PropertyBag3 properties = null;
        if (catalog.ContainsKey2(StringResolver.Decode(-75567524)))
        {
            properties = catalog.GetValue(StringResolver.Decode(-75567524)) as PropertyBag3;
            if (properties == null)
            {
                properties = (container.apoe().GetValue(StringResolver.Decode(-75567524)) as ValueReference).GetValue() as PropertyBag3;
            }
        }
        if (properties != null)
        {
            ObjectArray2 offList = null;
            ObjectArray2 onList = null;
            PropertyBag3 config = properties.GetValue(StringResolver.Decode(-75684883)) as PropertyBag3;
            if (config == null)
            {
                config = (properties.GetValue(StringResolver.Decode(-75684883)) as ValueReference).GetValue() as PropertyBag3;
            }
            if (config != null)
            {
                if (config.ContainsKey2(StringResolver.Decode(-75593692)))
                {
                    onList = config.GetValue(StringResolver.Decode(-75593692)) as ObjectArray2;
                    if (onList == null)
                    {
                        onList = (config.GetValue(StringResolver.Decode(-75593692)) as ValueReference).GetValue() as ObjectArray2;
                    }
                }
                if (config.ContainsKey2(StringResolver.Decode(-75593667)))
                {
                    offList = config.GetValue(StringResolver.Decode(-75593667)) as ObjectArray2;
                    if (offList == null)
                    {
                        offList = (config.GetValue(StringResolver.Decode(-75593667)) as ValueReference).GetValue() as ObjectArray2;
                    }
                }

                if (content != null)
                {
                    // Hiding removes Content from the first array, creates the second array if it
                    // is absent, and then removes and re-adds Content so it appears there exactly
                    // once. Example: on [A], off [] becomes on [], off [A].
                    if (!visible)
                    {
                        if (onList != null)
                        {
                            onList.Remove(content);
                        }
                        if (offList == null)
                        {
                            offList = new ObjectArray2();
                            config.GetEntries().Add(new PdfName(StringResolver.Decode(-75593667)), offList);
                        }
                        if (offList != null)
                        {
                            offList.Remove(content);
                        }
                        offList.Add(content);
                        return;
                    }

                    // Showing mirrors the hide step: Content leaves the second array and appears
                    // once at the end of the first.
                    if (visible)
                    {
                        if (offList != null)
                        {
                            offList.Remove(content);
                        }
                        if (onList == null)
                        {
                            onList = new ObjectArray2();
                            config.GetEntries().Add(new PdfName(StringResolver.Decode(-75593692)), onList);
                        }
                        if (onList != null)
                        {
                            onList.Remove(content);
                        }
                        onList.Add(content);
                    }
                }
            }
        }
    }

    /// <summary>
    /// Adds Content to, or removes it from, a single array in the config dictionary. That array is
    /// read directly and never through a reference.
    /// </summary>
    private void UpdateHiddenState(bool hidden)
    {
        PropertyBag3 catalog = container.apoe();
        PropertyBag3 properties = null;
        if (catalog.ContainsKey2(StringResolver.Decode(-75567524)))
        {
            properties = catalog.GetValue(StringResolver.Decode(-75567524)) as PropertyBag3;
            if (properties == null)
            {
                properties = (container.apoe().GetValue(StringResolver.Decode(-75567524)) as ValueReference).GetValue() as PropertyBag3;
            }
        }
        if (properties != null)
        {
            PropertyBag3 config = properties.GetValue(StringResolver.Decode(-75684883)) as PropertyBag3;
            if (config == null)
            {
                config = (properties.GetValue(StringResolver.Decode(-75684883)) as ValueReference).GetValue() as PropertyBag3;
            }
            if (config != null)
            {
                ObjectArray2 lockedList = config.GetValue(StringResolver.Decode(-75682659)) as ObjectArray2;
                if (content != null)
                {
                    if (hidden)
                    {
                        // Adding is skipped when Content is already present, so calling this
                        // repeatedly does not create duplicates.
                        if (lockedList != null)
                        {
                            if (!lockedList.Contains(content))
                            {
                                lockedList.Add(content);
                            }
                            return;
                        }
                        // With no array yet, a new one holding only Content is created, stored in
                        // the config and kept in PrintMarks.
                        PrintMarks = new ObjectArray2();
                        PrintMarks.Add(content);
                        config.GetEntries().Add(new PdfName(StringResolver.Decode(-75682659)), PrintMarks);
                        return;
                    }
                    else if (!hidden && lockedList != null)
                    {
                        lockedList.Remove(content);
                        return;
                    }
                }
            }
        }
    }

    /// <summary>
    /// Builds parentPage's PrintSettings and usage dictionaries and publishes an application array
    /// in the config dictionary. It reads the properties dictionary from the catalog and then the
    /// groups array from it, directly or by reference.
    /// </summary>
    private void CreatePrintDictionary()
    {
        PropertyBag3 catalog = container.apoe();
        PropertyBag3 properties = null;
        PropertyBag3 usage = null;
        if (catalog.ContainsKey2(StringResolver.Decode(-75567524)))
        {
            properties = catalog.GetValue(StringResolver.Decode(-75567524)) as PropertyBag3;
            if (properties == null)
            {
                properties = (container.apoe().GetValue(StringResolver.Decode(-75567524)) as ValueReference).GetValue() as PropertyBag3;
            }
        }
        ObjectArray2 groups = properties.GetValue(StringResolver.Decode(-75593269)) as ObjectArray2;
        if (groups == null)
        {
            groups = (properties.GetValue(StringResolver.Decode(-75593269)) as ValueReference).GetValue() as ObjectArray2;
        }


        // Reuses the usage dictionary already in Attributes, unwrapping a reference if needed, or
        // starts a new one.
        if (!Attributes.ContainsKey2(StringResolver.Decode(-75594026)))
        {
            usage = new PropertyBag3();
        }
        else
        {
            usage = DocumentWriter2.UnwrapIndirect(Attributes.GetValue(StringResolver.Decode(-75594026))) as PropertyBag3;
        }
        parentPage.PrintSettings = new PropertyBag3();
        parentPage.PrintSettings.SetEntry(StringResolver.Decode(-75527467), new PdfName(StringResolver.Decode(-75683468)));
        // Only NeverPrint and AlwaysPrint add a name. Any other mode leaves PrintSettings holding
        // just its first entry.
        if (parentPage.PrintPolicy.Equals(PrintMode.NeverPrint))
        {
            parentPage.PrintSettings.SetEntry(StringResolver.Decode(-75593991), new PdfName(StringResolver.Decode(-75593667)));

        }
        else if (parentPage.PrintPolicy.Equals(PrintMode.AlwaysPrint))
        {
            parentPage.PrintSettings.SetEntry(StringResolver.Decode(-75593991), new PdfName(StringResolver.Decode(-75593692)));
        }

        // The usage dictionary holds PrintSettings by indirect reference and is stored both as
        // parentPage.PrintDictionary and in Attributes.
        usage.SetEntry(StringResolver.Decode(-75683468), new ValueReference((PdfObject2)parentPage.PrintSettings));
        parentPage.PrintDictionary = usage;
        Attributes.SetEntry(StringResolver.Decode(-75594026), parentPage.PrintDictionary);
        ObjectArray2 categories = new ObjectArray2();
        categories.Add(new PdfName(StringResolver.Decode(-75683468)));
        // The application dictionary combines a one-name category array, the shared groups array
        // and a name. It is wrapped by reference in a one-element array.
        PropertyBag3 usageApplication = new PropertyBag3();
        usageApplication.SetEntry(StringResolver.Decode(-75593614), categories);
        usageApplication.SetEntry(StringResolver.Decode(-75593269), groups);
        usageApplication.SetEntry(StringResolver.Decode(-75593643), new PdfName(StringResolver.Decode(-75683468)));
        ObjectArray2 applications = new ObjectArray2();
        applications.Add(new ValueReference((PdfObject2)usageApplication));

        PropertyBag3 config = properties.GetValue(StringResolver.Decode(-75684883)) as PropertyBag3;
        if (config == null)
        {
            config = (properties.GetValue(StringResolver.Decode(-75684883)) as ValueReference).GetValue() as PropertyBag3;
        }
        // The indexer replaces any earlier value, so after each call the config holds only this
        // layer's application entry.
        config[StringResolver.Decode(-75564402)] = applications;
    }


    /// <summary>
    /// Supplies this layer's drawing stream as the object to write for this source.
    /// </summary>
    PdfObject2 ISource.Provide()
    {
        return RenderBuffer;
    }


    /// <summary>
    /// Handles one pending canvas per event. It binds and flushes the canvas unless BindCanvas
    /// already marked it as drawing, writes the closing marker and a newline, and removes the
    /// canvas. The immediate return also stops the foreach after Remove, since continuing to
    /// enumerate a modified Dictionary would throw.
    /// </summary>
    private void OnStreamChanging(object sender, ContextEventArgs2 e)
    {
        if (parentPage.canvases != null)
        {
            foreach (KeyValuePair<PageCanvas, PageCanvas> keyValuePair in canvases)
            {
                canvas = keyValuePair.Key;
                if (!canvas.IsDrawing)
                {
                    BindCanvas(canvas);
                    canvas.FlushMarkedContent();
                }
                canvas.GetOutput().__n4ea4e67787733bd9bf0c3f5d(StringResolver.Decode(-75685724) + Environment.NewLine);
                canvases.Remove(keyValuePair.Key);
                return;
            }
        }
    }

    /// <summary>
    /// Makes the stored canvas for target, or else target itself, the current canvas. When a title
    /// is set, it writes the marker bytes for the child layers first and then this layer's own.
    /// </summary>
    internal void BindCanvas(PageCanvas target)
    {
        if (canvases != null)
        {
            if (canvases.ContainsKey(target))
            {
                canvas = canvases[target];
            }
            else
            {
                canvas = target;
            }

        }

        if (canvas != null && !String.IsNullOrEmpty(title))
        {
            // Marking the canvas as drawing makes OnStreamChanging skip binding it a second time.
            canvas.IsDrawing = true;
            byte[] bytes;

            if (ChildPages.Count != 0)
            {
                for (int i = 0; i < ChildPages.Count; i++)
                {
                    // Each marker is a decoded prefix, the trimmed Path and a decoded suffix,
                    // encoded with Encoding.ASCII, so any non-ASCII character in a Path is written
                    // as '?'.
                    byte[] childBytes = Encoding.ASCII.GetBytes(StringResolver.Decode(-75594655) + ChildPages[i].Path.TrimStart(new char[] { '/' }) + StringResolver.Decode(-75594627));
                    canvas.GetOutput().__n4ea4e67787733bd9bf0c3f5d(childBytes);
                }
            }

            bytes = Encoding.ASCII.GetBytes(StringResolver.Decode(-75594655) + Path.TrimStart(new char[] { '/' }) + StringResolver.Decode(-75594627));

            if (Title != null && Title != String.Empty)
            {
                canvas.GetOutput().__n4ea4e67787733bd9bf0c3f5d(bytes);
                PrintPending = true;
                return;
            }

            RenderBuffer.AppendBytes(bytes);
        }
    }


    /// <summary>
    /// Gives a node its own new stream of page size. The stream is added to the node's container by
    /// reference and watched by the same handler, and the canvas is registered both as pending and
    /// for the node.
    /// </summary>
    private void CreateCanvas(DocumentCanvas node)
    {
        PageCanvas.ContextFactory factory = new PageCanvas.ContextFactory(node.__nb507e7ba8e4e38eddee13c9a);
        PdfStream2 stream = new PdfStream2();
        canvas = new PageCanvas(node.__n2233a72ebfd72adeb1235ea9(), factory, stream);
        node.GetOrCreateContainer().Add(new ValueReference((PdfObject2)stream));
        stream.AddChangingHandler(new FrameHandler(OnStreamChanging));
        if (!canvases.ContainsKey(canvas))
        {
            canvases[canvas] = canvas;
        }
        if (!canvasByNode.ContainsKey(node))
        {
            canvasByNode[node] = canvas;
        }
    }


    /// <summary>
    /// Searches parentPage's source page list for the first annotation with a non-empty field name
    /// whose action equals parentPage.Content. Its stream becomes parentPage's buffer, and a new
    /// canvas is built over it.
    /// </summary>
    private void LoadDrawing()
    {
        if (parentPage.SourceNode != null && parentPage.SourceNode is PageElement)
        {
            AnnotationList2 annotations = parentPage.SourceNode.GetPageList();
            if (annotations != null)
            {
                for (int i = 0; i < annotations.GetCount(); i++)
                {
                    Annotation2 annotation = annotations[i];
                    if (annotation.GetFieldName() != null)
                    {
                        if (annotation.GetFieldName() != string.Empty && annotation.GetAction() == parentPage.Content && annotation != null)
                        {
                            parentPage.RenderBuffer = annotation.aede;
                            PageCanvas.ContextFactory factory = new PageCanvas.ContextFactory(parentPage.SourceNode.__nb507e7ba8e4e38eddee13c9a);
                            parentPage.canvas = new PageCanvas(parentPage.SourceNode.__n2233a72ebfd72adeb1235ea9(), factory, parentPage.RenderBuffer);
                            break;
                        }
                    }
                }
                // Set whether or not a match was found, but only when the page list exists.
                drawingLoaded = true;
            }
        }
    }

    /// <summary>
    /// Scans every page's resources, which may be stored directly or by reference, for a group
    /// whose reference equals parentPage.Content. Matching happens in BindSource. Each inner loop
    /// stops at its first match, but the page loop keeps going, so a match on a later page
    /// overwrites Path and SourceNode. If nothing matches, the scan runs again on the next read.
    /// </summary>
    private void ResolveSource()
    {
        PropertyBag3 resources = null;
        PropertyBag3 groups = null;
        if (container != null && container is PdfDocument3)
        {
            for (int i = 0; i < container.GetPdfaValidationCount(); i++)
            {
                PropertyBag3 pageNode = (container as PdfDocument3).GetPages()[i].GetDocumentNode();
                DocumentCanvas page = (container as PdfDocument3).GetPages()[i];
                if (pageNode.ContainsKey2(StringResolver.Decode(-75517609)))
                {
                    resources = DocumentWriter2.UnwrapIndirect(pageNode.GetValue(StringResolver.Decode(-75517609))) as PropertyBag3;
                    if (resources != null && (resources.ContainsKey2(StringResolver.Decode(-75593715)) || resources.ContainsKey2(StringResolver.Decode(-75517593))))
                    {
                        groups = DocumentWriter2.UnwrapIndirect(resources.GetValue(StringResolver.Decode(-75593715))) as PropertyBag3;
                        PropertyBag3 xObjects = DocumentWriter2.UnwrapIndirect(resources.GetValue(StringResolver.Decode(-75517593))) as PropertyBag3;
                        if (groups != null)
                        {
                            // Only entries held by reference are checked, since BindSource
                            // compares references.
                            foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair in groups.GetEntries())
                            {
                                if (keyValuePair.Value is ValueReference)
                                {
                                    ValueReference reference = keyValuePair.Value as ValueReference;
                                    PropertyBag3 group = reference.GetValue() as PropertyBag3;
                                    PdfName key = keyValuePair.Key;
                                    if (MatchSource(group, reference, page, key))
                                    {
                                        break;
                                    }
                                }
                            }
                        }
                        // These entries are checked through the reference stored under a key
                        // inside each dictionary. Any match also records the entry's trimmed name
                        // in SourcePaths.
                        if (xObjects != null)
                        {
                            foreach (KeyValuePair<PdfName, PdfObject2> keyValuePair in xObjects.GetEntries())
                            {
                                ValueReference reference = keyValuePair.Value as ValueReference;
                                PropertyBag3 xObject = reference.GetValue() as PropertyBag3;
                                if (xObject.ContainsKey2(StringResolver.Decode(-75575330)))
                                {
                                    PdfName key = keyValuePair.Key;
                                    reference = xObject.GetValue(StringResolver.Decode(-75575330)) as ValueReference;
                                    xObject = DocumentWriter2.UnwrapIndirect(xObject.GetValue(StringResolver.Decode(-75575330))) as PropertyBag3;
                                    if (MatchSource(xObject, reference, page, key))
                                    {
                                        parentPage.SourcePaths.Add(key.GetName().TrimStart(new char[] { '/' }));
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// A group without the first key but with the second is followed through that second value. For
    /// an array, every reference member is bound and the result is the last member's: with [R1, R2]
    /// and only R1 equal to Content, parentPage is updated but false is returned. A single value is
    /// bound only if its target has the first key.
    /// </summary>
    private bool MatchSource(PropertyBag3 group, ValueReference groupReference, DocumentCanvas node, PdfName name)
    {
        ObjectArray2 members = null;
        bool result = false;
        if (!group.ContainsKey2(StringResolver.Decode(-75528125)))
        {
            if (group.ContainsKey2(StringResolver.Decode(-75593269)))
            {
                members = DocumentWriter2.UnwrapIndirect(group.GetValue(StringResolver.Decode(-75593269))) as ObjectArray2;
                if (members != null)
                {
                    for (int i = 0; i < members.GetCount(); i++)
                    {
                        if (members[i] is ValueReference)
                        {
                            groupReference = members[i] as ValueReference;
                            result = BindSource(groupReference, node, name);
                        }
                    }
                    return result;
                }
                groupReference = group.GetValue(StringResolver.Decode(-75593269)) as ValueReference;
                group = DocumentWriter2.UnwrapIndirect(group.GetValue(StringResolver.Decode(-75593269))) as PropertyBag3;
                if (group != null && group.ContainsKey2(StringResolver.Decode(-75528125)))
                {
                    result = BindSource(groupReference, node, name);
                }
                return result;
            }
        }
        // A group holding the first key is bound through its own reference. A group with neither
        // key returns false.
        if (group.ContainsKey2(StringResolver.Decode(-75528125)))
        {
            result = BindSource(groupReference, node, name);
        }
        return result;
    }

    /// <summary>
    /// On an equal reference, sets parentPage's resolved flag first so later reads of Path and
    /// SourceNode do not rescan. It then stores the name without leading slashes ("/L2" becomes
    /// "L2"), the node, and the node in RenderedNodes.
    /// </summary>
    private bool BindSource(ValueReference groupReference, DocumentCanvas node, PdfName name)
    {
        bool result = false;
        if (parentPage.Content != null)
        {
            if (parentPage.Content.Equals(groupReference))
            {
                parentPage.sourceResolved = true;
                result = true;
                parentPage.Path = name.GetName().TrimStart(new char[] { '/' });
                parentPage.SourceNode = node;
                if (!parentPage.RenderedNodes.Contains(node))
                {
                    parentPage.RenderedNodes.Add(node);
                }
            }
        }
        return result;
    }
}
