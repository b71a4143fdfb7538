/*
 * Builds and maintains the drawing surface for an annotation's appearance on a page or page
 * element. On first use, GetAppearance creates a PageCanvas over the annotation's own content
 * stream, sized from the source's media or crop box, then pushes a graphics state and applies the
 * origin, rotation and clipping. Every step except creating the canvas runs again after the
 * content stream signals a change, because OnStreamChanging restores the pushed state and marks
 * the canvas invalid. Visibility and print settings go into the annotation's dictionaries, and a
 * visibility change also moves the action reference between the shown and hidden optional-content
 * arrays.
 */
using System;
using System.Drawing;
using System.Text;
public sealed class Annotation2 : ISource
{
    private DocumentCanvas source;

    /// <summary>
    /// The public constructor sets this to true, while the stream constructor leaves it false. The
    /// flag decides whether Initialize sets a page clip rectangle or draws a margin frame.
    /// </summary>
    private bool clipToPage;

    /// <summary>
    /// Set by OnStreamChanging and cleared at the end of Initialize. While it is true,
    /// GetAppearance repeats the page setup before returning the canvas.
    /// </summary>
    private bool invalidated;

    private string contents;

    private string fieldName;

    private AnnotationList2 formEditor;

    private ColorSpace3 border;

    /// <summary>
    /// Starts as true, and GetVisible replaces it from the dictionary whenever the dictionary holds
    /// the entry.
    /// </summary>
    internal bool visible = true;

    internal PageCanvas canvas;

    internal PdfStream2 contentStream;

    /// <summary>
    /// State pushed by Initialize and restored once by OnStreamChanging. Null means there is
    /// nothing left to restore.
    /// </summary>
    private RenderContext savedState;

    internal bool isHidden;

    internal long objectOffset;

    internal PropertyBag3 annotationDictionary;

    internal PropertyBag3 appearanceDictionary;

    private PrintMode printPolicy;

    private PropertyBag3 dictionary = new PropertyBag3();

    /// <summary>
    /// True while the marked-content opening written through the canvas output still needs its
    /// closing. OnStreamChanging writes that closing before it restores state.
    /// </summary>
    private bool markedContentOpen;

    /// <summary>
    /// Reference that UpdateOptionalContent moves between the shown and hidden arrays. While it is
    /// null, visibility changes leave those arrays untouched.
    /// </summary>
    private ValueReference action;

    public Annotation2(DocumentCanvas source)
    {
        if (source == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75595290));
        }
        this.source = source;
        clipToPage = true;
        contentStream = new PdfStream2();
    }

    /// <summary>
    /// Wraps an existing stream instead of creating a new one. Here clipToPage keeps its default of
    /// false.
    /// </summary>
    internal Annotation2(DocumentCanvas source, PdfStream2 stream)
    {
        if (source == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75595267));
        }
        if (stream == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75595384));
        }
        this.source = source;
        contentStream = stream;
    }

    internal Annotation2(DocumentCanvas source, bool clipToPage)
        : this(source)
    {
        this.clipToPage = clipToPage;
    }

    internal ValueReference GetAction()
    {
        return action;
    }

    internal void SetAction(ValueReference value)
    {
        action = value;
    }

    internal PropertyBag3 GetDictionary()
    {
        return dictionary;
    }

    internal void SetDictionary(PropertyBag3 value)
    {
        dictionary = value;
    }

    internal ColorSpace3 GetBorder()
    {
        return border;
    }

    internal void SetBorder(ColorSpace3 value)
    {
        border = value;
    }

    public DocumentCanvas GetSource()
    {
        return source;
    }

    internal string GetContents()
    {
        return contents;
    }

    internal void SetContents(string value)
    {
        contents = value;
    }

    public string GetFieldName()
    {
        return fieldName;
    }

    public void SetFieldName(string value)
    {
        fieldName = value;
    }

    /// <summary>
    /// When the dictionary holds the entry, the AnnotationItem stored there overrides the cached
    /// field, so the dictionary takes precedence over any earlier field value.
    /// </summary>
    public bool GetVisible()
    {
        if (GetDictionary() != null && GetDictionary().ContainsKey2(StringResolver.Decode(-75594165)))
        {
            visible = ((AnnotationItem)GetDictionary().GetValue(StringResolver.Decode(-75594165))).IsHidden();
        }
        return visible;
    }

    /// <summary>
    /// Updates three places in order: the field, the dictionary entry (only when a dictionary
    /// exists), and the optional-content arrays.
    /// </summary>
    public void SetVisible(bool value)
    {
        visible = value;
        if (GetDictionary() != null)
        {
            GetDictionary().SetEntry(StringResolver.Decode(-75594165), new AnnotationItem(value));
        }
        UpdateOptionalContent(value);
    }

    /// <summary>
    /// Initialize runs on first use and again after each stream change. Later runs reuse the
    /// existing canvas and repeat only the state, marker, origin, rotation and clip steps.
    /// </summary>
    public PageCanvas GetAppearance()
    {
        if (canvas == null || invalidated)
        {
            Initialize(GetSource());
        }
        return canvas;
    }

    public PrintMode GetPrintPolicy()
    {
        return printPolicy;
    }

    /// <summary>
    /// Only AlwaysPrint and NeverPrint write an entry, and any other value leaves the existing
    /// entry as it was. Without an annotation dictionary, only the field is stored.
    /// </summary>
    public void SetPrintPolicy(PrintMode value)
    {
        printPolicy = value;
        if (annotationDictionary != null)
        {
            if (printPolicy.Equals(PrintMode.AlwaysPrint))
            {
                annotationDictionary.SetEntry(StringResolver.Decode(-75593991), new PdfName(StringResolver.Decode(-75593692)));
            }
            else if (GetPrintPolicy().Equals(PrintMode.NeverPrint))
            {
                annotationDictionary.SetEntry(StringResolver.Decode(-75593991), new PdfName(StringResolver.Decode(-75593667)));
            }
        }
    }

    /// <summary>
    /// The copy shares only the source. It gets a fresh content stream, clipping turned on and an
    /// empty field name, and none of this instance's visibility, print, dictionary or action state.
    /// </summary>
    public Annotation2 Clone()
    {
        Annotation2 copy = new Annotation2(source);
        copy.SetFieldName(string.Empty);
        return copy;
    }

    /// <summary>
    /// The editor is created once and then reused, but its hideAnnotations flag is forced to true
    /// on every call.
    /// </summary>
    public AnnotationList2 GetFormEditor()
    {
        if (formEditor == null)
        {
            formEditor = new AnnotationList2(GetSource());
        }
        formEditor.hideAnnotations = true;
        return formEditor;
    }

    /// <summary>
    /// For a box on the negative side: the negative coordinate on each axis is negated, and the
    /// larger value per axis is the size.
    /// </summary>
    private static SizeF MirroredSize(ref float left, ref float bottom, ref float right, ref float top)
    {
        if (left < 0f)
        {
            left = 0f - left;
        }
        else if (right < 0f)
        {
            right = 0f - right;
        }
        if (bottom < 0f)
        {
            bottom = 0f - bottom;
        }
        else if (top < 0f)
        {
            top = 0f - top;
        }
        return new SizeF(Math.Max(left, right), Math.Max(bottom, top));
    }

    /// <summary>
    /// Everything inside the canvas == null block runs once per canvas. The steps after that block
    /// run on every call, and each call pushes a new state that OnStreamChanging later restores.
    /// </summary>
    private void Initialize(DocumentCanvas source)
    {
        PdfPage4 page = source as PdfPage4;
        if (canvas == null)
        {
            PageCanvas.ContextFactory factory = new PageCanvas.ContextFactory(GetSource().__nb507e7ba8e4e38eddee13c9a);
            // Whether the node holds the first box key decides, after sizing, whether a vertical
            // offset is applied.
            bool hasVerticalOffset = false;
            bool mirrored = false;
            if (source.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623370)))
            {
                hasVerticalOffset = true;
            }
            // If the box cannot be read as an array, all four coordinates stay 0, and the canvas
            // then takes the source's own size.
            ObjectArray2 mediaBox = source.GetDocumentNode().ResolveWithFallback(StringResolver.Decode(-75623370), StringResolver.Decode(-75609455)) as ObjectArray2;
            float left = 0f;
            float bottom = 0f;
            float right = 0f;
            float top = 0f;
            if (mediaBox != null)
            {
                left = ((NumericValue)mediaBox[0]).FloatValue();
                bottom = ((NumericValue)mediaBox[1]).FloatValue();
                right = ((NumericValue)mediaBox[2]).FloatValue();
                top = ((NumericValue)mediaBox[3]).FloatValue();
            }
            bool sized = false;
            if (source.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623388)))
            {
                ObjectArray2 cropBox = source.GetDocumentNode().ResolveWithFallback(StringResolver.Decode(-75623388), StringResolver.Decode(-75609455)) as ObjectArray2;
                float cropLeft = ((NumericValue)cropBox[0]).FloatValue();
                float cropBottom = ((NumericValue)cropBox[1]).FloatValue();
                float cropRight = ((NumericValue)cropBox[2]).FloatValue();
                float cropTop = ((NumericValue)cropBox[3]).FloatValue();
                // A box with negative coordinates sets the canvas size only when the floored
                // absolute bottom and left edges equal the floored page height and width.
                // Otherwise the canvas takes the source's size and keeps the crop box array.
                if (cropLeft < 0f || cropBottom < 0f || cropRight < 0f || cropTop < 0f)
                {
                    double boxHeight = Math.Floor(Math.Abs(cropBottom));
                    double pageHeight = Math.Floor(Math.Abs(source.__n2233a72ebfd72adeb1235ea9().Height));
                    if (boxHeight == pageHeight)
                    {
                        double boxWidth = Math.Floor(Math.Abs(cropLeft));
                        double pageWidth = Math.Floor(Math.Abs(source.__n2233a72ebfd72adeb1235ea9().Width));
                        if (boxWidth == pageWidth)
                        {
                            // The third and fourth RectangleF arguments are width and height, so
                            // the size becomes the larger coordinate of each pair rather than
                            // their difference.
                            RectangleF bounds = new RectangleF(Math.Min(cropLeft, cropRight), Math.Min(cropBottom, cropTop), Math.Max(cropLeft, cropRight), Math.Max(cropBottom, cropTop));
                            if (bounds.Width <= 0f || bounds.Height <= 0f)
                            {
                                bounds.Size = MirroredSize(ref cropLeft, ref cropBottom, ref cropRight, ref cropTop);
                            }
                            canvas = new PageCanvas(new SizeF(bounds.Width, bounds.Height), factory, contentStream);
                            sized = true;
                        }
                    }
                }
                if (!sized)
                {
                    canvas = new PageCanvas(source.__n2233a72ebfd72adeb1235ea9(), factory, contentStream);
                    canvas.aome = cropBox;
                }
            }
            else
            {
                // Same test as above, applied to the media box, except that the width is compared
                // with the right edge.
                if (left < 0f || bottom < 0f || right < 0f || top < 0f)
                {
                    double boxHeight = Math.Floor(Math.Abs(bottom));
                    double pageHeight = Math.Floor(Math.Abs(source.__n2233a72ebfd72adeb1235ea9().Height));
                    if (boxHeight == pageHeight)
                    {
                        double boxWidth = Math.Floor(Math.Abs(right));
                        double pageWidth = Math.Floor(source.__n2233a72ebfd72adeb1235ea9().Width);
                        if (boxWidth == pageWidth)
                        {
                            RectangleF bounds = new RectangleF(Math.Min(left, right), Math.Min(bottom, top), Math.Max(left, right), Math.Max(bottom, top));
                            // A non-positive size means the box lies on the negative side. The
                            // negative coordinate on each axis is negated, and the larger value
                            // per axis is taken. For [0, -792, -612, 0] on a 612 x 792 page, the
                            // width is max(0, -612) = 0, so right becomes 612 and bottom becomes
                            // 792, giving a 612 x 792 canvas.
                            if (bounds.Width <= 0f || bounds.Height <= 0f)
                            {
                                mirrored = true;
                                bounds.Size = MirroredSize(ref left, ref bottom, ref right, ref top);
                            }
                            canvas = new PageCanvas(new SizeF(bounds.Width, bounds.Height), factory, contentStream);
                            sized = true;
                        }
                    }
                }
                if (!sized)
                {
                    canvas = new PageCanvas(source.__n2233a72ebfd72adeb1235ea9(), factory, contentStream);
                }
            }
            // The offset always comes from the media box values, even in the crop branch. It is
            // top normally, or the negated bottom when mirrored, which is -792 in the example
            // above.
            if (hasVerticalOffset)
            {
                if (!mirrored)
                {
                    canvas.SetVerticalOffset(top);
                }
                else
                {
                    canvas.SetVerticalOffset(0f - bottom);
                }
            }
            // Only page sources pick up the document's color mode, and that same value also
            // becomes the border.
            if (page != null)
            {
                AnnotationCollection annotations = page.GetDocument().alpq();
                if (annotations != null)
                {
                    canvas.SetColorMode(annotations.GetDocument().myt());
                    SetBorder(annotations.GetDocument().myt());
                }
            }
            // Registered inside the creation block, so the handler is attached once per canvas
            // even though Initialize runs again after each change.
            contentStream.AddChangingHandler(new FrameHandler(OnStreamChanging));
        }
        // Each call pushes a fresh state for OnStreamChanging to restore.
        savedState = canvas.PushState();
        if (!string.IsNullOrEmpty(fieldName))
        {
            // The contents are placed between two fixed strings and ASCII-encoded, so any
            // character outside ASCII becomes '?' in the written bytes.
            byte[] data = Encoding.ASCII.GetBytes(StringResolver.Decode(-75594655) + GetContents() + StringResolver.Decode(-75594627));
            if (GetFieldName() != null && GetFieldName() != string.Empty)
            {
                // Writing through the canvas output means a closing is owed, and OnStreamChanging
                // writes it.
                canvas.GetOutput().__n4ea4e67787733bd9bf0c3f5d(data);
                markedContentOpen = true;
            }
            else
            {
                contentStream.AppendBytes(data);
            }
        }
        // ApplyDocumentState is chosen only when both origin coordinates are negative. Zero and a
        // negative value count as different signs, so an origin of (0, -5) still takes
        // ApplyPageRotation.
        PointF origin = source.GetContentOrigin();
        if ((origin.X >= 0f && origin.Y >= 0f) || Math.Sign(origin.X) != Math.Sign(origin.Y))
        {
            canvas.ApplyPageRotation();
        }
        else
        {
            canvas.ApplyDocumentState(source);
        }
        if (PageCanvas.HasSyncedText())
        {
            canvas.aonl(source);
        }
        // The rotation comes from the node's rotation key when present, read directly or through
        // an indirect reference; otherwise it comes from the element's RotationAngle. Angles other
        // than 90, 180 and 270 leave the canvas unchanged.
        if ((GetSource() is PageElement && source.GetRotation() != 0) || source.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75609468)))
        {
            NumericValue rotation = null;
            if (source.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75609468)))
            {
                rotation = (source.GetDocumentNode().GetValue(StringResolver.Decode(-75609468)) as NumericValue) ?? (DocumentWriter2.UnwrapIndirect(source.GetDocumentNode().GetValue(StringResolver.Decode(-75609468))) as NumericValue);
            }
            else if (source.GetRotation() != 0)
            {
                rotation = new NumericValue(0);
                if (source.GetRotation() == RotationAngle.RotateAngle90)
                {
                    rotation.nqv(90f);
                }
                if (source.GetRotation() == RotationAngle.RotateAngle180)
                {
                    rotation.nqv(180f);
                }
                if (source.GetRotation() == RotationAngle.RotateAngle270)
                {
                    rotation.nqv(270f);
                }
            }
            // For 90 degrees the origin moves to (0, page height), and the clip size swaps width
            // and height because the turned page is as wide as it was tall.
            if (rotation.FloatValue() == 90f)
            {
                canvas.MoveTo(0f, source.__n2233a72ebfd72adeb1235ea9().Height);
                canvas.SetLeading(-90f);
                if (source.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623388)))
                {
                    canvas.MoveTo(source.GetSelectionModel().rwg().GetCropBox().Y, source.GetSelectionModel().rwg().GetCropBox().X);
                    float cropY = source.GetSelectionModel().rwg().GetCropBox().Y;
                    float cropX = source.GetSelectionModel().rwg().GetCropBox().X;
                    // With a crop box, the first clip dimension is the smaller of the page height
                    // and the crop box height, minus the crop box Y.
                    if (source.__n2233a72ebfd72adeb1235ea9().Height < source.GetSelectionModel().rwg().GetCropBox().Height)
                    {
                        canvas.ClipBox.Size = new SizeF(source.__n2233a72ebfd72adeb1235ea9().Height - cropY, source.GetSelectionModel().rwg().GetCropBox().Width - cropX);
                    }
                    else
                    {
                        canvas.ClipBox.Size = new SizeF(source.GetSelectionModel().rwg().GetCropBox().Height - cropY, source.GetSelectionModel().rwg().GetCropBox().Width - cropX);
                    }
                }
                else
                {
                    canvas.ClipBox.Size = new SizeF(source.__n2233a72ebfd72adeb1235ea9().Height, source.__n2233a72ebfd72adeb1235ea9().Width);
                }
            }
            else if (rotation.FloatValue() == 180f)
            {
                // For 180 degrees the origin moves to the opposite corner, and the clip size stays
                // the same because width and height keep their roles.
                canvas.MoveTo(source.__n2233a72ebfd72adeb1235ea9().Width, source.__n2233a72ebfd72adeb1235ea9().Height);
                canvas.SetLeading(-180f);
            }
            else if (rotation.FloatValue() == 270f)
            {
                // For 270 degrees the origin moves to (page width, 0), and the clip dimensions are
                // swapped as for 90 degrees.
                canvas.MoveTo(source.__n2233a72ebfd72adeb1235ea9().Width, 0f);
                canvas.SetLeading(-270f);
                canvas.ClipBox.Size = new SizeF(source.__n2233a72ebfd72adeb1235ea9().Height, source.__n2233a72ebfd72adeb1235ea9().Width);
            }
        }
        if (page != null)
        {
            RectangleF pageBounds = page.GetDocument().alpm(page, true);
            Margins margins = page.GetDocument().alpn().rvk();
            // With clipping on, the page rectangle is set as the clip only when the origin is
            // non-negative. With clipping off, a frame built from the page position and the
            // document margins is drawn instead.
            if (clipToPage)
            {
                if (source.GetContentOrigin().X >= 0f && source.GetContentOrigin().Y >= 0f)
                {
                    canvas.SetClipRect(pageBounds);
                }
            }
            else
            {
                canvas.DrawClipFrame(pageBounds.X, pageBounds.Y, margins.GetLeft(), margins.GetTop(), margins.GetRight(), margins.GetBottom());
            }
        }
        canvas.SetDocumentContext(this);
        invalidated = false;
    }

    /// <summary>
    /// The output call has to come first, because the canvas reference is cleared afterwards.
    /// </summary>
    internal void Release()
    {
        if (canvas != null)
        {
            canvas.GetOutput().ies();
        }
        if (contentStream != null)
        {
            contentStream = null;
        }
        if (canvas != null)
        {
            canvas = null;
        }
    }

    /// <summary>
    /// Looks up the optional-content properties on the owning page or element, then the settings
    /// dictionary inside them. If either one is missing, nothing changes.
    /// </summary>
    private void UpdateOptionalContent(bool show)
    {
        PropertyBag3 properties = null;
        AnnotationObject owner = (!(source is PdfPage4)) ? ((PageElement)source).GetHost().apoe() : ((PdfPage4)source).GetRootContent().apoe();
        if (owner.ContainsKey2(StringResolver.Decode(-75567524)))
        {
            if (source is PdfPage4)
            {
                PropertyBag3 pageProperties = DocumentWriter2.UnwrapIndirect(((PdfPage4)source).GetRootContent().apoe().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
                properties = pageProperties;
            }
            else if (source is PageElement)
            {
                PropertyBag3 elementProperties = DocumentWriter2.UnwrapIndirect(((PageElement)source).GetHost().apoe().GetValue(StringResolver.Decode(-75567524))) as PropertyBag3;
                properties = elementProperties;
            }
        }
        if (properties == null)
        {
            return;
        }
        PropertyBag3 settings = properties.GetValue(StringResolver.Decode(-75684883)) as PropertyBag3;
        if (settings != null)
        {
            ObjectArray2 shown = settings.GetValue(StringResolver.Decode(-75593692)) as ObjectArray2;
            ObjectArray2 hidden = settings.GetValue(StringResolver.Decode(-75593667)) as ObjectArray2;
            if (action != null)
            {
                // Hiding removes the action from the shown array and appends it to the hidden
                // array, creating and registering that array the first time. Showing does the
                // reverse.
                if (!show)
                {
                    if (shown != null)
                    {
                        shown.Remove(action);
                    }
                    if (hidden == null)
                    {
                        hidden = new ObjectArray2();
                        settings.GetEntries().Add(new PdfName(StringResolver.Decode(-75593667)), hidden);
                    }
                    hidden.Add(action);
                }
                else if (show)
                {
                    if (hidden != null)
                    {
                        hidden.Remove(action);
                    }
                    if (shown == null)
                    {
                        shown = new ObjectArray2();
                        settings.GetEntries().Add(new PdfName(StringResolver.Decode(-75593692)), shown);
                    }
                    shown.Add(action);
                }
            }
        }
    }

    /// <summary>
    /// Exposes the annotation's content stream as the object this source provides.
    /// </summary>
    PdfObject2 ISource.Provide()
    {
        return contentStream;
    }

    /// <summary>
    /// Runs when the content stream is about to change. It closes any open marked content, restores
    /// the state pushed by Initialize exactly once, and marks the canvas invalid so the next
    /// GetAppearance call sets it up again.
    /// </summary>
    private void OnStreamChanging(object sender, ContextEventArgs2 e)
    {
        if (savedState != null)
        {
            if (markedContentOpen)
            {
                // GetAppearance returns the current canvas here without re-initializing, because
                // invalidated is set only at the end of this handler.
                GetAppearance().GetOutput().__n4ea4e67787733bd9bf0c3f5d(StringResolver.Decode(-75595385));
                markedContentOpen = false;
            }
            GetAppearance().RestoreState(savedState);
            savedState = null;
        }
        invalidated = true;
    }
}
