/*
 * Flatten runs one fixed sequence of passes over the page given to the constructor, and the cover
 * rectangles are copied from page.GetObservers() before any pass runs. First, the page is redrawn
 * through ContentInterpreter2 onto a throwaway Bitmap, and the resulting bytes replace the page's
 * content entry. Next, the annotation list and the AcroForm fields are scanned, and every item
 * whose bounds, quads, points or line segment meet a cover is removed. Then each image tile
 * returned by BuildSlots is whitened where a cover overlaps it and bound back into the page. Last,
 * each cover is drawn through the page's current record, so it lands in the replaced content
 * stream.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;

internal sealed class PageFlattener
{
    /// <summary>
    /// The page being flattened. Every pass reads from it or writes to it, and it is set once by
    /// the constructor.
    /// </summary>
    private PageElement page = default;

    /// <summary>
    /// Built fresh on each Flatten call from the page. It supplies the page data, resources, boxes,
    /// height, DPI and rotation angle that the interpreter needs.
    /// </summary>
    private PageLayout9 layout;

    private ContentInterpreter2 interpreter;

    /// <summary>
    /// A snapshot of the cover bounds, taken by the constructor. All annotation and field
    /// intersection tests read this list. The image pass and the painting pass call
    /// page.GetObservers() again, so covers added after construction are whitened and painted but
    /// play no part in removal or clipping.
    /// </summary>
    private List<System.Drawing.RectangleF> regions = new List<System.Drawing.RectangleF>();
    /// <summary>
    /// A factor applied to both the tile bounds and the cover bounds in the image pass. Both sides
    /// are scaled by the same amount, so their overlap is found in one common space before it is
    /// converted to pixels.
    /// </summary>
    private float scale = 1.3333f;

    /// <summary>
    /// The covers are captured here, before Flatten runs, so that every removal test in Flatten
    /// sees the same fixed set.
    /// </summary>
    internal PageFlattener(PageElement target) { page = target; CollectRegions(); }

    internal void Flatten()
    {
        page.GetCurrentRecord();

        NoOpHelper settings = new NoOpHelper();
        layout = new PageLayout9(page);
        layout.LoadPageContent(page, true);

        DpiConverter converter = new DpiConverter();
        float sx = 1f;
        Bitmap bitmap;
        // The size of the render bitmap is chosen here. When the media box is set and differs from
        // the crop box, its width minus X and its height minus Y are converted by
        // DpiConverter.ToBase from points. Otherwise the page bounds are used. sx is 1, so neither
        // size is scaled further.
        if (layout.GetMediaBox() != System.Drawing.RectangleF.Empty && layout.GetMediaBox() != layout.GetCropBox())
        {
            bitmap = new Bitmap(
                (int)(converter.ToBase(layout.GetMediaBox().Width - layout.GetMediaBox().X, MeasureUnit2.Point) * sx),
                (int)(converter.ToBase(layout.GetMediaBox().Height - layout.GetMediaBox().Y, MeasureUnit2.Point) * sx));
        }
        else
        {
            bitmap = new Bitmap((int)(layout.GetPageBounds().Width * sx), (int)(layout.GetPageBounds().Height * sx));
        }

        MemoryStream memoryStream;
        // The bitmap is only a drawing target for the interpreter. The content bytes come back as
        // the MemoryStream from RenderContent.
        using (bitmap)
        using (Graphics g = Graphics.FromImage(bitmap))
        {
            // Setting the invariant culture makes number formatting and parsing on this thread use
            // '.' as the decimal separator. It is not reset here, so it stays in effect for later
            // code on the same thread.
            System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            interpreter = new ContentInterpreter2(layout.GetPageData(), layout.GetResourceMap(), g, false, layout.GetPageHeight(), (float)layout.Dpi, settings);
            interpreter.ScaleX = (float)layout.GetRotationAngle();

            interpreter.Page = page;
            // The interpreter receives the same list instance as regions, so it clips against the
            // snapshot taken at construction.
            interpreter.ClipRects = regions;
            // ForceSmallCaps is switched on only for the duration of RenderContent and is switched
            // off again straight after it.
            interpreter.ForceSmallCaps = true;
            memoryStream = interpreter.RenderContent();
            interpreter.ForceSmallCaps = false;
        }

        // The content is replaced only when the page dictionary has the entry named by the decoded
        // key. Otherwise the rendered bytes are discarded and the old content stays in place.
        if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75671123)))
        {
            // The stream that the current record writes to is reused. It is filled with the
            // rendered bytes and flagged as new.
            PdfStream2 stream = page.GetCurrentRecord().GetOutput().GetContentStream();
            stream.SetBytes(memoryStream.ToArray());
            stream.SetNew(true);
            // ResolveArray follows references until it reaches an array. Clearing that array
            // before the entry is overwritten empties the old list of content streams. When the
            // entry is not an array, nothing is cleared.
            ObjectArray2 contents = ResolveArray(page.GetDocumentNode().GetValue(StringResolver.Decode(-75671123)));
            if (contents != null)
                contents.Clear();

            // The entry now points to the single new stream, and the record's writer is rebuilt
            // over that same stream, so later drawing appends to the rendered content.
            page.GetDocumentNode().SetValue(StringResolver.Decode(-75671123), new ValueReference(stream));
            page.GetCurrentRecord().SetOutput(new PdfContentWriter(stream));
        }

        AnnotationList annotations = page.GetRenderer();
        // GetCount is read again on every pass. When an item is removed, i is decremented so that
        // the item shifted into slot i is examined next and not skipped.
        for (int i = 0; i < annotations.GetCount(); i++)
        {
            PropertyBag3 properties = annotations[i].GetProperties();
            DocumentWriter2 writer = page.GetDocument();
            // The subtype is read from the annotation's properties under the decoded key and then
            // mapped to an AnnotationSubtype. That value picks the case below.
            PdfName subtype = SerializableNode.ResolveValue(properties, writer, StringResolver.Decode(-75527467), true) as PdfName;
            AnnotationSubtype kind = annotations.GetAnnotationType(subtype, properties, writer);
            // These defaults apply to every case. When no cast in a case matches, region stays
            // Empty. IntersectsWith of a cover at non-negative X with the empty rectangle is
            // false, so the annotation is kept.
            RectangleF region = RectangleF.Empty;
            bool result = true;

            switch (kind)
            {
                case AnnotationSubtype.TextWebLinkAnnotation:
                    {
                        if (annotations[i] is ContextBinding3 webLink)
                        {
                            region = webLink.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.DocumentLinkAnnotation:
                    {
                        TextShape documentShape = null;
                        if (annotations[i] is DestinationAnnotation destination)
                        {
                            region = destination.GetRectangle();
                            break;
                        }

                        documentShape = annotations[i] as TextShape;
                        if (documentShape != null)
                        {
                            region = documentShape.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.FileLinkAnnotation:
                case AnnotationSubtype.LnkAnnotation:
                    {
                        if (annotations[i] is LineDashStyle fileLink)
                        {
                            region = fileLink.GetRectangle();
                            break;
                        }

                        var linkShape = annotations[i] as TextShape;
                        if (linkShape != null)
                        {
                            region = linkShape.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.AnnotationStates:
                case AnnotationSubtype.TextAnnotation:
                case AnnotationSubtype.SquareandCircleAnnotation:
                case AnnotationSubtype.PolygonandPolylineAnnotation:
                case AnnotationSubtype.TextMarkupAnnotation:
                case AnnotationSubtype.CaretAnnotation:
                case AnnotationSubtype.MovieAnnotation:
                case AnnotationSubtype.PrinterMarkAnnotation:
                case AnnotationSubtype.TrapNetworkAnnotation:
                case AnnotationSubtype.WatermarkAnnotation:
                    {
                        if (annotations[i] is TextMarkup markup)
                        {
                            region = markup.GetRectangle();
                            if (markup.Bounds() != null && markup.Bounds().Count > 0)
                            {
                                bool found = false;
                                foreach (RectangleF markupBounds in markup.Bounds())
                                {
                                    if (IntersectsRegions(markupBounds))
                                    {
                                        found = true;
                                        break;
                                    }
                                }

                                if (found)
                                {
                                    annotations.RemoveAt4(i);
                                    i--;
                                    continue;
                                }
                            }
                        }
                    }
                    break;
                case AnnotationSubtype.CircleAnnotation:
                    {
                        BorderedShape borderedShape = null;
                        if (annotations[i] is WidgetBorder)
                        {
                            region = (annotations[i] as WidgetBorder).GetRectangle();
                            break;
                        }

                        borderedShape = annotations[i] as BorderedShape;
                        if (borderedShape != null)
                        {
                            region = borderedShape.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.FileAttachmentAnnotation:
                    {
                        TextElement textElement = null;
                        if (annotations[i] is FileAttachmentAnnotation attachment)
                        {
                            region = attachment.GetRectangle();
                            break;
                        }

                        textElement = annotations[i] as TextElement;
                        if (textElement != null)
                        {
                            region = textElement.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.FreeTextAnnotation:
                    {
                        ArrowShape arrow = null;
                        if (annotations[i] is CalloutAnnotation callout)
                        {
                            region = callout.GetRectangle();
                            break;
                        }

                        arrow = annotations[i] as ArrowShape;
                        if (arrow != null)
                        {
                            region = arrow.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.LineAnnotation:
                    {
                        ArrowAnnotation arrowAnnotation = annotations[i] as ArrowAnnotation;
                        ConnectorShape connector = null;
                        // The array starts as four zeros, so when neither cast matches, the
                        // segment is the single point (0, page height).
                        int[] array = new int[4];
                        if (arrowAnnotation != null)
                        {
                            array = arrowAnnotation.DashArray();
                            region = arrowAnnotation.GetRectangle();
                        }
                        else
                        {
                            connector = annotations[i] as ConnectorShape;
                            if (connector != null)
                            {
                                array = connector.Coordinates();
                                region = connector.GetRectangle();
                            }
                        }

                        bool crossed = false;
                        foreach (System.Drawing.RectangleF v in this.regions)
                        {
                            if (this.LineIntersects(v, array[0], page.GetCurrentRecord().GetPageSize().Height - array[1], array[2], page.GetCurrentRecord().GetPageSize().Height - array[3]) == true)
                            {
                                crossed = true;
                                break;
                            }
                        }

                        if (crossed == true)
                        {
                            annotations.RemoveAt4(i);
                            i--;
                            continue;
                        }
                    }
                    break;
                case AnnotationSubtype.EllipseAnnotation:
                    {
                        if (annotations[i] is BorderedShape2)
                        {
                            region = (annotations[i] as BorderedShape2).GetRectangle();
                            break;
                        }

                        CursorHost cursorHost = annotations[i] as CursorHost;
                        if (cursorHost != null)
                        {
                            region = cursorHost.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.SquareAnnotation:
                    {
                        if (annotations[i] is CellBorderElement)
                        {
                            region = (annotations[i] as CellBorderElement).GetRectangle();
                            break;
                        }

                        ShapeElement3 shapeElement = annotations[i] as ShapeElement3;
                        if (shapeElement != null)
                        {
                            region = shapeElement.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.RectangleAnnotation:
                    {
                        if (annotations[i] is ShapeBorderPainter)
                        {
                            region = (annotations[i] as ShapeBorderPainter).GetRectangle();
                            break;
                        }

                        AxisPair axisPair = annotations[i] as AxisPair;
                        if (axisPair != null)
                        {
                            region = axisPair.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.PolygonAnnotation:
                    {
                        // The integer point list is copied into floats, and its bounding box
                        // becomes the region. An empty list sets result to false, so the
                        // annotation is not removed. When the cast fails, result stays true but
                        // region is Empty.
                        BorderRenderer polygon = annotations[i] as BorderRenderer;
                        if (polygon != null)
                        {
                            int[] indices = polygon.GetPointIndices();
                            float[] polygonPoints = new float[indices.Length];
                            int polygonCount = 0;
                            for (int k = 0; k < indices.Length; k++)
                            {
                                int value = indices[k];
                                polygonPoints[polygonCount] = value;
                                polygonCount++;
                            }
                            region = this.GetBoundingRectangle(polygonPoints, out result);
                        }

                        break;
                    }
                case AnnotationSubtype.PolyLineAnnotation:
                    {
                        LineAnnotation polyLine = annotations[i] as LineAnnotation;
                        if (polyLine != null)
                        {
                            int[] integers = polyLine.ReadIntegers();
                            float[] polyLinePoints = new float[integers.Length];
                            int polyLineCount = 0;
                            for (int k = 0; k < integers.Length; k++)
                            {
                                int value2 = integers[k];
                                polyLinePoints[polyLineCount] = value2;
                                polyLineCount++;
                            }
                            region = this.GetBoundingRectangle(polyLinePoints, out result);
                        }
                        break;
                    }
                case AnnotationSubtype.LinkAnnotation:
                    {
                        LineDashStyle link = annotations[i] as LineDashStyle;
                        if (link != null)
                        {
                            region = link.GetRectangle();
                            break;
                        }

                        BoundTextField boundTextField = annotations[i] as BoundTextField;
                        if (boundTextField != null)
                        {
                            region = boundTextField.GetRectangle();
                            break;
                        }

                        TextLabel textLabel = annotations[i] as TextLabel;
                        if (textLabel != null)
                        {
                            region = textLabel.GetRectangle();
                        }
                        break;
                    }
                case AnnotationSubtype.Highlight:
                case AnnotationSubtype.Underline:
                case AnnotationSubtype.StrikeOut:
                case AnnotationSubtype.Squiggly:
                case AnnotationSubtype.ScreenAnnotation:
                    {
                        PdfHighlightAnnotation highlight = annotations[i] as PdfHighlightAnnotation;
                        if (highlight != null)
                        {
                            if (highlight.ReadQuads() != null && highlight.ReadQuads().Count > 0)
                            {
                                var hit = false;
                                foreach (RectangleF quad in highlight.ReadQuads())
                                {
                                    if (IntersectsRegions(quad)) { hit = true; break; }
                                }
                                if (hit) { annotations.RemoveAt4(i); i--; continue; }
                            }

                            region = highlight.GetRectangle();
                        }
                        else
                        {
                            var textMarkup = annotations[i] as TextMarkup;
                            if (textMarkup != null)
                            {
                                region = textMarkup.GetRectangle();
                            }
                        }
                    }
                    break;
                case AnnotationSubtype.PopupAnnotation:
                    {
                        if (annotations[i] is StyledParagraph)
                        {
                            region = (annotations[i] as StyledParagraph).GetRectangle();
                            break;
                        }

                        SelectionOverlay overlay = annotations[i] as SelectionOverlay;
                        if (overlay != null)
                        {
                            region = overlay.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.RubberStampAnnotation:
                    {
                        if (annotations[i] is RubberStampDictionary)
                        {
                            region = (annotations[i] as RubberStampDictionary).GetRectangle();
                            break;
                        }

                        StatusStamp stamp = annotations[i] as StatusStamp;
                        if (stamp != null)
                        {
                            region = stamp.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.SoundAnnotation:
                    {
                        if (annotations[i] is AudioSourceStream)
                        {
                            region = (annotations[i] as AudioSourceStream).GetRectangle();
                            break;
                        }

                        TextShape2 textShape = annotations[i] as TextShape2;
                        if (textShape != null)
                        {
                            region = textShape.GetRectangle();
                        }
                    }
                    break;
                case AnnotationSubtype.InkAnnotation:
                    {
                        CurveElement curveElement = annotations[i] as CurveElement;
                        if (curveElement != null)
                        {
                            var inkPoints = curveElement.GetPoints();
                            // The ink points go through the same bounding-box routine as the
                            // polygon and polyline cases, and the same empty-list rule applies.
                            region = this.GetBoundingRectangle(inkPoints.ToArray(), out result);
                        }
                        else
                        {
                            CurveShape curveShape = annotations[i] as CurveShape;
                            if (curveShape != null)
                            {
                                var curvePoints = curveShape.GetPoints();
                                region = this.GetBoundingRectangle(curvePoints.ToArray(), out result);
                            }
                        }
                    }
                    break;
                // Subtypes that are not listed above set result to false, so they are never
                // removed.
                default:
                    region = RectangleF.Empty;
                    result = false;
                    break;
            }

            // The general test for every case that did not already remove or skip the annotation.
            // It passes only when region meets at least one cover.
            if (result && this.IntersectsRegions(region))
            {
                annotations.RemoveAt4(i);

                i--;
            }
        }

        List<ValueReference> widgetReferences = new List<ValueReference>();
        if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
        {
            ObjectArray2 annotationArray = page.GetDocument().WriteObject(page.GetDocumentNode().GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;

            page.GetHost();
            if (annotationArray != null)
            {
                for (int k = 0; k < annotationArray.GetCount(); k++)
                {
                    PropertyBag3 dict = page.GetDocument().WriteObject(annotationArray[k]) as PropertyBag3;
                    ValueReference reference = annotationArray[k] as ValueReference;
                    if (reference != null && reference.GetKey() != null && dict.ContainsKey2(StringResolver.Decode(-75527467)) &&
                        (dict.GetValue(StringResolver.Decode(-75527467)) as PdfName).GetName() == StringResolver.Decode(-75578022))
                    {
                        widgetReferences.Add(reference);
                    }
                }
            }
        }

        // The host is cast to PdfDocument3 to reach its AcroForm. The field pass runs only when
        // that form exists.
        FormDataManager acroForm = (page.GetHost() as PdfDocument3).GetAcroForm();
        if (acroForm != null)
        {
            FormFieldCollection fields = acroForm.GetFields();
            // removeField is reset to true after each field. It is cleared only when single
            // text-field widgets or radio-button kids have already been removed, so that such a
            // field keeps its remaining widgets and is not removed whole.
            bool removeField = true;

            for (int f = 0; f < fields.GetCount(); f++)
            {
                DocumentNode2 field = fields[f] as DocumentNode2;
                // Only fields that report this page are examined.
                if (field.GetPage() == page)
                {
                    RectangleF bounds = RectangleF.Empty;
                    PropertyBag3 fieldProperties = field.GetProperties();
                    DocumentWriter2 fieldWriter = acroForm.GetDocument();
                    // The field type is read under the decoded key. When it is missing, the type
                    // stays FieldType.Null and the field is treated as a plain annotation.
                    PdfName fieldTypeName = DocumentNode2.FindAttributeOrFallback(fieldProperties, fieldWriter, StringResolver.Decode(-75618882), true) as PdfName;
                    FieldType fieldType = FieldType.Null;
                    if (fieldTypeName != null)
                    {
                        fieldType = acroForm.GetFields().ResolveFieldType(fieldTypeName, fieldProperties, fieldWriter);
                    }

                    switch (fieldType)
                    {
                        case FieldType.PushButton:
                            {
                                var pushButton = field as GroupElement;
                                bounds = pushButton.Bounds();

                                break;
                            }
                        case FieldType.CheckBox:
                            {
                                var checkBox = field as ListBinding;
                                bounds = checkBox.Bounds();

                                break;
                            }
                        case FieldType.RadioButton:
                            {
                                var radioButton = field as ChoiceField;
                                // Each kid that has the decoded rectangle entry is tested on its
                                // own.
                                var kids = radioButton.PathPoints();
                                if (kids.GetCount() > 0)
                                {
                                    for (int k = 0; k < kids.GetCount(); k++)
                                    {
                                        PropertyBag3 kidDict = null;
                                        if (kids[k] is ValueReference kidReference)
                                        {
                                            kidDict = kidReference.GetValue() as PropertyBag3;
                                        }
                                        else if (kids[k] is PropertyBag3)
                                        {
                                            kidDict = (PropertyBag3)kids[k];
                                        }

                                        if (kidDict == null || !kidDict.ContainsKey2(StringResolver.Decode(-75575781)))
                                            continue;

                                        // The rectangle array is converted to a RectangleF, and
                                        // its Y is flipped against the page height. For example,
                                        // with height 792, y = 700 and height 20 give a top of 72.
                                        bounds = (kidDict.GetValue(StringResolver.Decode(-75575781)) as ObjectArray2).GetBounds();
                                        bounds.Y = page.GetCurrentRecord().GetPageSize().Height - (bounds.Y + bounds.Height);
                                        // A kid is removed when its bounds are non-empty and meet
                                        // a cover.
                                        if (!(bounds.IsEmpty || !this.IntersectsRegions(bounds)))
                                        {
                                            // Kids stored directly as dictionaries are wrapped in
                                            // a new ValueReference before they are removed from
                                            // the page's annotation array.
                                            ValueReference kidWidget = (kids[k] is ValueReference) ? (ValueReference)kids[k] : new ValueReference(kids[k]);
                                            if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
                                            {
                                                var pageAnnotations = acroForm.GetDocument().WriteObject(page.GetDocumentNode().GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
                                                pageAnnotations.Remove(kidWidget);
                                                // Marking the arrays and the field properties dirty,
                                                // and writing the annotation array back into the
                                                // page dictionary, records the changes in the
                                                // document.
                                                pageAnnotations.MarkDirty();
                                                page.GetDocumentNode().SetEntry(StringResolver.Decode(-75575491), pageAnnotations);
                                            }
                                            (field as ChoiceField).GetProperties().MarkDirty();
                                            kids.RemoveAt(k);
                                            kids.MarkDirty();
                                            // k is decremented because RemoveAt shifts the next
                                            // kid into slot k.
                                            k--;
                                            removeField = false;
                                        }
                                    }
                                }
                                else
                                {
                                    bounds = (field as ChoiceField).Bounds();
                                }
                                break;
                            }
                        case FieldType.TextField:
                            {
                                var textField = field as TextFieldWidget;
                                // Widgets are tested one by one only when a text field has more
                                // than one of them. A text field with a single widget is tested by
                                // the field's own bounds.
                                if (textField.PathPoints() != null && textField.PathPoints().GetCount() > 1)
                                {
                                    var widgets = textField.PathPoints();
                                    for (int k = 0; k < widgets.GetCount(); k++)
                                    {
                                        PropertyBag3 widgetDict = null;
                                        if (widgets[k] is ValueReference widgetReference)
                                        {
                                            widgetDict = widgetReference.GetValue() as PropertyBag3;
                                        }
                                        else if (widgets[k] is PropertyBag3)
                                        {
                                            widgetDict = (PropertyBag3)widgets[k];
                                        }

                                        if (widgetDict != null && widgetDict.ContainsKey2(StringResolver.Decode(-75575781)))
                                        {
                                            bounds = (widgetDict.GetValue(StringResolver.Decode(-75575781)) as ObjectArray2).GetBounds();
                                            bounds.Y = page.GetCurrentRecord().GetPageSize().Height - (bounds.Y + bounds.Height);
                                            // A widget is removed when its bounds are non-empty,
                                            // meet a cover, and IsOnThisPage confirms that the
                                            // widget belongs to this page. Widgets placed on other
                                            // pages are left alone.
                                            if (!(bounds.IsEmpty || !this.IntersectsRegions(bounds) || !this.IsOnThisPage(widgetDict)))
                                            {
                                                ValueReference textWidget = (widgets[k] is ValueReference) ? (ValueReference)widgets[k] : new ValueReference(widgets[k]);
                                                if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
                                                {
                                                    var pageAnnotations = acroForm.GetDocument().WriteObject(page.GetDocumentNode().GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
                                                    pageAnnotations.Remove(textWidget);
                                                    pageAnnotations.MarkDirty();
                                                    page.GetDocumentNode().SetEntry(StringResolver.Decode(-75575491), pageAnnotations);
                                                }

                                                (field as TextFieldWidget).GetProperties().MarkDirty();
                                                widgets.RemoveAt(k);
                                                widgets.MarkDirty();
                                                k--;
                                                removeField = false;
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    bounds = textField.Bounds();
                                }

                                break;
                            }
                        case FieldType.ComboBox:
                            {
                                var comboBox = field as ContainerElement;
                                bounds = comboBox.Bounds();

                                break;
                            }
                        case FieldType.ListBox:
                            {
                                var listBox = field as ContainerItem;
                                bounds = listBox.Bounds();

                                break;
                            }
                        case FieldType.SignatureField:
                            {
                                var signatureField = field as SignatureFieldValidator;
                                bounds = signatureField.Bounds();

                                break;
                            }
                        case FieldType.Null:
                            {
                                var none = field as PdfAnnotation;
                                bounds = none.Bounds();

                                break;
                            }
                    }

                    // The whole field is removed when its bounds are non-empty and meet a cover. f
                    // is decremented so that the next field, shifted into slot f, is not skipped.
                    if (removeField && !bounds.IsEmpty && this.IntersectsRegions(bounds))
                    {
                        acroForm.GetFields().RemoveAt3(f);
                        f--;
                    }

                    removeField = true;
                }
            }
        }

        widgetReferences = null;
        if (page.ImageEntries != null)
        {
            page.ImageEntries = null;
        }

        // Each tile has page-space bounds and an image. Both the tile bounds and the cover bounds
        // are multiplied by scale before they are compared.
        CaptureTile[] tiles = page.BuildSlots();
        RotationAngle rotation = page.GetRotation();
        foreach (CaptureTile tile in tiles)
        {
            RectangleF rectangle = tile.Bounds();
            rectangle.X *= scale;
            rectangle.Y *= scale;
            rectangle.Width *= scale;
            rectangle.Height *= scale;
            Bitmap tileBitmap = tile.Image() as Bitmap;
            bool converted = false;
            // Graphics.FromImage throws for indexed pixel formats and for some others. For those
            // formats, new Bitmap(Image) makes a 32-bit ARGB copy that can be drawn on.
            if (tileBitmap.PixelFormat == PixelFormat.Undefined || tileBitmap.PixelFormat == PixelFormat.Format1bppIndexed || tileBitmap.PixelFormat == PixelFormat.Format8bppIndexed || tileBitmap.PixelFormat == PixelFormat.Format16bppArgb1555 || tileBitmap.PixelFormat == PixelFormat.DontCare || tileBitmap.PixelFormat == PixelFormat.Format16bppGrayScale || tileBitmap.PixelFormat == PixelFormat.Format4bppIndexed)
            {
                tileBitmap = new Bitmap(tile.Image());
                converted = true;
            }
            bool changed = false;
            using (Graphics graphics = Graphics.FromImage(tileBitmap))
            {
                SizeF pageSize = page.GetSize();
                foreach (ShapeBounds2 shape in page.GetObservers())
                {
                    float left = shape.GetBounds().X * scale;
                    float top = shape.GetBounds().Y * scale;
                    float width = shape.GetBounds().Width * scale;
                    // RectangleF.Intersect returns Empty when the two rectangles do not overlap,
                    // so only covers that overlap this tile change it.
                    RectangleF rect = System.Drawing.RectangleF.Intersect(new RectangleF(left, top, width, shape.GetBounds().Height * scale), rectangle);
                    if (rect != System.Drawing.RectangleF.Empty)
                    {
                        changed = true;
                        RectangleF area;
                        // The overlap is mapped into the pixel space of the image. For example,
                        // with no rotation, tile bounds (100, 100, 200, 100), a 400 x 200 bitmap
                        // and an overlap of (150, 120, 50, 40) give an area of (100, 40, 100, 80)
                        // in pixels.
                        switch (rotation)
                        {
                            // For 90 and 270 degrees, the overlap is rotated against the scaled
                            // page size, and the bitmap's width and height swap roles in the pixel
                            // conversion, because the image axes are turned relative to the page.
                            case RotationAngle.RotateAngle90:
                                rect = new RectangleF(rect.Y, pageSize.Height * scale - rect.X - rect.Width, rect.Height, rect.Width);
                                area = new RectangleF((rect.X - rectangle.X) * tileBitmap.Height / rectangle.Width, (rect.Y - rectangle.Y) * tileBitmap.Width / rectangle.Height, rect.Width * tileBitmap.Height / rectangle.Width, rect.Height * tileBitmap.Width / rectangle.Height);
                                break;
                            case RotationAngle.RotateAngle180:
                                rect = new RectangleF(pageSize.Width * scale - rect.X - rect.Width, pageSize.Height * scale - rect.Y - rect.Height, rect.Width, rect.Height);
                                area = new RectangleF((rect.X - rectangle.X) * tileBitmap.Width / rectangle.Width, (rect.Y - rectangle.Y) * tileBitmap.Height / rectangle.Height, rect.Width * tileBitmap.Width / rectangle.Width, rect.Height * tileBitmap.Height / rectangle.Height);
                                break;
                            case RotationAngle.RotateAngle270:
                                rect = new RectangleF(pageSize.Width * scale - rect.Y - rect.Height, rect.X, rect.Height, rect.Width);
                                area = new RectangleF((rect.X - rectangle.X) * tileBitmap.Height / rectangle.Width, (rect.Y - rectangle.Y) * tileBitmap.Width / rectangle.Height, rect.Width * tileBitmap.Height / rectangle.Width, rect.Height * tileBitmap.Width / rectangle.Height);
                                break;
                            default:
                                area = new RectangleF((rect.X - rectangle.X) * tileBitmap.Width / rectangle.Width, (rect.Y - rectangle.Y) * tileBitmap.Height / rectangle.Height, rect.Width * tileBitmap.Width / rectangle.Width, rect.Height * tileBitmap.Height / rectangle.Height);
                                break;
                        }

                        // The clip limits Clear to the cover area. ResetClip must follow, so that
                        // the next cover on the same tile starts from an unclipped graphics.
                        using (GraphicsPath path = new GraphicsPath())
                        {
                            path.AddRectangle(area);
                            graphics.SetClip(path);
                            graphics.Clear(System.Drawing.Color.White);
                            graphics.ResetClip();
                        }
                    }
                }
            }
            // Only tiles that actually overlapped a cover are bound back into the page. Untouched
            // images keep their original data.
            if (changed)
            {
                page.BindContent(tile.Index(), new FrameImage(tileBitmap));
            }
            else if (converted)
            {
                tileBitmap.Dispose();
            }
        }

        // The covers are painted last so that they sit on top of the replaced content. A cover
        // with a form draws that form at the cover's top-left corner. Otherwise, a non-transparent
        // tint fills the rectangle. A transparent cover with no form paints nothing, but the
        // content under it is still removed.
        foreach (ShapeBounds2 overlay in page.GetObservers())
        {
            if (overlay.HasForm)
            {
                page.GetCurrentRecord().DrawForm(overlay.GetBrush(), overlay.GetBounds().Location);
            }
            else if (overlay.Tint() != System.Drawing.Color.Transparent)
            {
                var overlayPath = new BezierPath();
                overlayPath.AddRectangle(overlay.GetBounds());
                overlayPath.CloseFigures();
                page.GetCurrentRecord().FillPath(new ColorStyle(new DeviceColor(overlay.Tint())), overlayPath);
            }
        }
    }

    private PdfStream2 CreateOpeningStream()
    {
        PdfStream2 myObject = new PdfStream2();
        PdfContentWriter writer = new PdfContentWriter(myObject);
        writer.SetLabel(StringResolver.Decode(-75685716));
        return myObject;
    }

    private PdfStream2 CreateClosingStream()
    {
        PdfStream2 myObject = new PdfStream2();
        PdfContentWriter writer = new PdfContentWriter(myObject);
        writer.SetLabel(StringResolver.Decode(-75685724));
        return myObject;
    }

    /// <summary>
    /// The key of the page dictionary is compared with the key behind the widget's parent
    /// reference, read under the decoded key. The widget matches only when both the object number
    /// and the generation number are equal.
    /// </summary>
    private bool IsOnThisPage(PropertyBag3 widget)
    {
        IKey pageKey = page.GetDocument().GetReference(page.GetDocumentNode());
        IKey parentKey = (widget.GetValue(StringResolver.Decode(-75685735)) as ValueReference).GetKey();
        if (pageKey.ObjectNumber == parentKey.ObjectNumber)
        {
            if (pageKey.GenerationNumber == parentKey.GenerationNumber)
            {
                return true;
            }
        }

        return false;
    }

    /// <summary>
    /// The points are read as interleaved x, y pairs. Even positions update the x range, and odd
    /// positions update the y range after flipping against the page height. For example, [10, 20,
    /// 50, 80] with height 100 gives (10, 20, 40, 60). An empty array returns Empty with found set
    /// to false.
    /// </summary>
    private RectangleF GetBoundingRectangle(float[] points, out bool found)
    {
        RectangleF result;
        if (points.Length == 0)
        {
            found = false;
            result = RectangleF.Empty;
        }
        else
        {
            float minX = points[0];
            float maxX = points[0];
            float minY = page.GetCurrentRecord().GetPageSize().Height - points[1];
            float maxY = page.GetCurrentRecord().GetPageSize().Height - points[1];
            int index = 0;
            for (var i = 0; i < points.Length; i++)
            {
                if (index % 2 == 0)
                {
                    if (minX > points[i])
                    {
                        minX = points[i];
                    }

                    if (maxX < points[i])
                    {
                        maxX = points[i];
                    }
                }
                else
                {
                    if (minY > page.GetCurrentRecord().GetPageSize().Height - points[i])
                    {
                        minY = page.GetCurrentRecord().GetPageSize().Height - points[i];
                    }

                    if (maxY < page.GetCurrentRecord().GetPageSize().Height - points[i])
                    {
                        maxY = page.GetCurrentRecord().GetPageSize().Height - points[i];
                    }
                }

                index++;
            }

            found = true;
            result = new RectangleF(minX, minY, maxX - minX, maxY - minY);
        }

        return result;
    }

    /// <summary>
    /// The covers are copied once into regions, in the order GetObservers returns them.
    /// </summary>
    private void CollectRegions()
    {
        foreach (ShapeBounds2 shape in page.GetObservers())
        {
            regions.Add(shape.GetBounds());
        }
    }

    private PropertyBag3 ResolveDictionary(PdfObject2 value)
    {
        PropertyBag3 result = null;
        if (value is PropertyBag3)
        {
            result = value as PropertyBag3;
            return result;
        }

        if (value is ValueReference)
        {
            result = (value as ValueReference).GetValue() as PropertyBag3;
        }

        return result;
    }

    /// <summary>
    /// The segment's x range is first clipped to the rectangle. The line equation then gives the y
    /// range over that clipped span, and that y range is clipped as well. The segment meets the
    /// rectangle only when both ranges are non-empty.
    /// </summary>
    private bool LineIntersects(RectangleF rect, double x1, double y1, double x2, double y2)
    {
        double minX = x1;
        double maxX = x2;
        if (x1 > x2)
        {
            minX = x2;
            maxX = x1;
        }

        if (maxX > (double)(rect.X + rect.Width))
        {
            maxX = rect.X + rect.Width;
        }

        if (minX < rect.X)
        {
            minX = rect.X;
        }

        if (minX > maxX)
        {
            return false;
        }

        double minY = y1;
        double maxY = y2;
        double dx = x2 - x1;
        // Segments that are almost vertical (|dx| ≤ 1e-7) keep y1 and y2 as they are, which avoids
        // dividing by a near-zero dx.
        if (Math.Abs(dx) > 1E-07)
        {
            double slope = (y2 - y1) / dx;
            double intercept = y1 - slope * x1;
            minY = slope * minX + intercept;
            maxY = slope * maxX + intercept;
        }

        if (minY > maxY)
        {
            double swap = maxY;
            maxY = minY;
            minY = swap;
        }

        if (maxY > (double)(rect.Y + rect.Height))
        {
            maxY = rect.Y + rect.Height;
        }

        if (minY < rect.Y)
        {
            minY = rect.Y;
        }

        // Touching counts as crossing. For example, rectangle (0, 0, 100, 100) and segment (50,
        // -50) to (150, 50) clip to x [50, 100] and y [0, 0], and the method returns true.
        if (minY > maxY)
        {
            return false;
        }

        return true;
    }

    /// <summary>
    /// The method returns true for the first cover that RectangleF.IntersectsWith accepts. That
    /// test uses strict inequalities, so rectangles that share only an edge do not count. An empty
    /// regions list always yields false.
    /// </summary>
    private bool IntersectsRegions(RectangleF area)
    {
        RectangleF rectangleF = default;
        bool result = false;
        foreach (RectangleF item in regions)
        {
            rectangleF = item;
            if (rectangleF.IntersectsWith(area))
            {
                result = true;
                break;
            }
        }

        return result;
    }

    /// <summary>
    /// Nested references are followed recursively until a value that is not a reference is reached.
    /// A value that is not an ObjectArray2 yields null.
    /// </summary>
    private ObjectArray2 ResolveArray(PdfObject2 value)
    {
        if (value is ValueReference)
        {
            var reference = value as ValueReference;
            if (reference.GetValue() is ValueReference)
            {
                return ResolveArray(reference.GetValue());
            }
            else
            {
                return reference.GetValue() as ObjectArray2;
            }
        }

        return value as ObjectArray2;
    }

    private PdfStream2 ResolveStream(PdfObject2 value)
    {
        if (value is ValueReference)
        {
            var reference = value as ValueReference;
            if (reference.GetValue() is ValueReference)
            {
                return ResolveStream(reference.GetValue());
            }
            else
            {
                return reference.GetValue() as PdfStream2;
            }
        }

        return value as PdfStream2;
    }
}
