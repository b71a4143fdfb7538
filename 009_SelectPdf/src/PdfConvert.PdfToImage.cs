/*
 * Finds a page's embedded images and where each one sits on the page. RenderImages joins the
 * page's content streams with WriteContentTo, parses them into one command list, and walks it
 * while keeping a stack of graphics states. Matrix operators combine into the transform on top of
 * that stack. ProcessContent walks the stream of each nested form the same way, calling itself for
 * forms inside forms, with activeForms preventing cycles. For each image command the code picks a
 * rectangle according to the page rotation, decodes and may rotate the bitmap, and builds a
 * CaptureTile; both methods append these to the same parallel lists, which RenderImages turns into
 * ImageEntries and its return array at the end.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;
using System.Threading;

public abstract partial class DocumentCanvas : ISource
{
    /// <summary>
    /// Holds the forms being walked right now, across both methods and every level of recursion. A
    /// form is added before its stream is processed and removed in a finally block. A form that
    /// draws itself, directly or through a chain of forms, is therefore skipped instead of
    /// recursing forever. The same form drawn again later in the sequence is still processed.
    /// </summary>
    private readonly HashSet<PdfStream2> activeForms = new HashSet<PdfStream2>();

    /// <summary>
    /// Returns only the decoded bitmaps, in the order they were recorded. Each bitmap's placement,
    /// label, flag and source reader go into ImageEntries, and the dirty entries in ImageEntries
    /// line up with the returned array in the same order.
    /// </summary>
    internal Image[] RenderImages(bool isImage)
    {
        // IsRendering stays true for the whole walk and is set back to false after the result
        // lists have been turned into ImageEntries.
        IsRendering = true;

        Matrix graphcsMATRIX;
        SizeF SinglePageSize;
        RectangleF rectangle;
        CaptureTile sri;
        FaxImageDecoder xo;
        FontMetricsReader pageSource;
        SeekableStreamReader ilib;
        PdfStream2 formPage;
        // This is the quarter-turn in degrees applied to the decoded bitmap. In this method it is
        // set only in the unrotated-page branch, when the combined matrix has a zero diagonal.
        float angle = 0;
        GetOrCreateContainer();
        string pdfRenderingErrorMessage;

        int imageCount;
        pdfRenderingErrorMessage = string.Empty;

        Matrix transformationMatrix;

        // Saves the thread culture and switches to the invariant culture, so float.Parse reads
        // operands with a period as the decimal separator whatever the user's locale.
        // ProcessContent, which is called from inside this walk, parses under the same setting.
        CultureInfo culture = Thread.CurrentThread.CurrentCulture;
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
        try
        {

        rectangle = default(RectangleF);
        transformationMatrix = null;
        // LayoutInfo maps resource names to resource objects. Image and form commands look up
        // their operand in it, so it has to be built before the walk starts.
        LayoutInfo = PageMetadataReader.GetInstance().BuildPageData(this);
        formPage = null;

        // This base state has the identity transform (1,0,0,1,0,0). Peek then has a state to
        // return even if the content opens with a matrix or image operator before any push.
        GraphicsState3 st = new GraphicsState3();
        st.Transform = new Matrix(1, 0, 0, 1, 0, 0);
        GraphicsStack.Push(st);

        ContentParser doc = null;

        // Content is parsed only when the page dictionary has the key checked here. Without it no
        // command is walked, and the result is built from whatever the lists already hold.
        if (GetPageDictionary().ContainsKey2(StringResolver.Decode(-75517593)))
        {
            MemoryStream ms = new MemoryStream();
            try
            {
                // WriteContentTo writes every content stream of the page one after another into
                // ms. They are then parsed as a single command list, and ms is disposed in the
                // finally block even if parsing throws.
                WriteContentTo(ms);
                ms.Position = 0;
                doc = new ContentParser(ms.ToArray());
                LayoutState = doc.Parse();
            }
            finally
            {
                ms.Dispose();
            }

            // Each child is one command, made of an operator string and its operand strings; both
            // are read from the same child at this index.
            for (imageCount = 0; imageCount < LayoutState.GetChildren().Count; imageCount++)
            {
                string elm = LayoutState.GetChildren()[imageCount].GetOperator();

                string[] parms = LayoutState.GetChildren()[imageCount].GetOperands();

                // Every character in delimiters is stripped from the operator and the rest is
                // trimmed. An operator that arrives with stray delimiter characters or spaces
                // still matches the comparisons below.
                foreach (char str in delimiters)
                {
                    if (elm.Contains(str.ToString()))
                    {
                        elm = elm.Replace(str.ToString(), string.Empty);
                    }
                }

                string elType = elm.Trim();

                // Pushes a new state that starts from the current top transform. Later matrix
                // commands change only this new top, and the matching pop brings back the
                // transform as it was before.
                if (elType == StringResolver.Decode(-75685716))
                {
                    GraphicsState3 nState = new GraphicsState3();
                    if (GraphicsStack.Count > 0)
                    {
                        GraphicsState3 cState = GraphicsStack.Peek();
                        nState.Transform = cState.Transform;
                    }
                    GraphicsStack.Push(nState);
                }
                else if (elType == StringResolver.Decode(-75668017))
                {
                    // This branch reads six operands. Fewer than six makes the index throw, and
                    // because this code is outside any try, the exception leaves RenderImages.
                    float x = float.Parse(parms[0]);
                    float y = float.Parse(parms[1]);
                    float width = float.Parse(parms[2]);
                    float height = float.Parse(parms[3]);
                    float dx = float.Parse(parms[4]);
                    float dy = float.Parse(parms[5]);

                    // The six values fill the Matrix in System.Drawing order: m11, m12, m21, m22,
                    // then the x and y offsets.
                    transformationMatrix = new Matrix(x, y, width, height, dx, dy);
                    // The new matrix goes first and the current transform second. Matrix products
                    // do not commute, so swapping them would move or turn every later image
                    // whenever either matrix has rotation or offset. Only the top state receives
                    // the result.
                    GraphicsStack.Peek().Transform = MultiplyMatrix(transformationMatrix, GraphicsStack.Peek().Transform);
                }
                else if (elType == StringResolver.Decode(-75525979))
                {
                    // These are cleared for each image command, so values from an earlier image
                    // never carry over to this one.
                    xo = null;
                    angle = 0;
                    pageSource = null;
                    ilib = null;

                    // Removing every occurrence of the decoded marker from the operand gives the
                    // resource key. The key is kept in pdfRenderingErrorMessage and later searched
                    // for in the raw page content text.
                    pdfRenderingErrorMessage = parms[0].Replace(StringResolver.Decode(-75671065), string.Empty);

                    // Any entry that is not a FaxImageDecoder is handled as a nested form. Its
                    // stream is decoded, its own resources are merged, and ProcessContent walks it
                    // with the current graphics stack, so the form's images are placed through the
                    // transform in force at this command.
                    if (!(LayoutInfo.GetEntries()[parms[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is FaxImageDecoder))
                    {
                        GraphicsRenderer Atype = LayoutInfo[parms[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as GraphicsRenderer;
                        PdfStream2 r = Atype.Content() as PdfStream2;
                        // The form stream has its filter chain applied here, before ProcessContent
                        // reads its bytes through GetStream.
                        r.ApplyFilterChain();

                        PropertyBag3 ResourceObjCollection_res = new PropertyBag3();

                        PropertyBag RM = new PropertyBag();

                        // The form's resource entry can be a reference or a direct dictionary, and
                        // both are turned into a PropertyBag3. If the key is missing, RM stays
                        // empty, and ProcessContent then takes no image from that form because its
                        // lookups require non-empty resources.
                        if (Atype.Content().ContainsKey2(StringResolver.Decode(-75517609)))
                        {
                            if (Atype.Content().GetValue(StringResolver.Decode(-75517609)) is IKey)
                            {
                                ResourceObjCollection_res = (Atype.Content().GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
                            }
                            else if (Atype.Content().GetValue(StringResolver.Decode(-75517609)) is ValueReference)
                            {
                                ResourceObjCollection_res = (Atype.Content().GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
                            }
                            else ResourceObjCollection_res = Atype.Content().GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;

                            Dictionary<string, FontMetricsReader> fonts = new Dictionary<string, FontMetricsReader>();

                            // Six collectors each read one kind of entry from the same resource
                            // dictionary. MergeEntries folds each result into RM in turn, so RM
                            // ends up as the union passed to ProcessContent.
                            RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectFontResources(ResourceObjCollection_res, null, ref fonts));
                            RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectWrappedEntries(ResourceObjCollection_res));
                            RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectDirectEntries(ResourceObjCollection_res));
                            RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectArrayEntries(ResourceObjCollection_res));
                            RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectLinkedEntries(ResourceObjCollection_res));
                            RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectMixedEntries(ResourceObjCollection_res));
                        }

                        // Add returns false when the form is already in activeForms, so a form
                        // reached again while it is still being walked is skipped. A null stream
                        // is skipped before Add is called.
                        if (r != null && activeForms.Add(r))
                        {
                            try
                            {
                                ProcessContent(r, RM);
                            }
                            finally
                            {
                                activeForms.Remove(r);
                            }
                        }
                        // The command is finished whether or not the form was walked. The image
                        // code below runs only for FaxImageDecoder entries.
                        continue;
                    }
                    if (LayoutInfo.GetEntries()[parms[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is FaxImageDecoder)
                    {
                        xo = LayoutInfo.GetEntries()[parms[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as FaxImageDecoder;
                    }

                    // Everything from here to the end of the image branch is inside one try. Any
                    // failure drops only this image, unless its message matches the text checked
                    // in the catch.
                    try
                    {
                        PropertyBag3 dodc = xo.GetPageTags();
                        if (dodc != null)
                        {
                            ObjectArray2 oac = null;
                            ObjectArray2 kvaac = null;

                            if (dodc.GetValue(StringResolver.Decode(-75522340)) is ObjectArray2)
                            {
                                oac = dodc.GetValue(StringResolver.Decode(-75522340)) as ObjectArray2;
                            }
                            if (dodc.GetValue(StringResolver.Decode(-75522340)) is ValueReference)
                            {
                                oac = (dodc.GetValue(StringResolver.Decode(-75522340)) as ValueReference).GetValue() as ObjectArray2;
                            }

                            if (oac != null && oac[1] is ValueReference)
                            {
                                kvaac = (oac[1] as ValueReference).GetValue() as ObjectArray2;
                            }

                            if (kvaac != null && kvaac[1] is ValueReference)
                            {
                                (kvaac[1] as ValueReference).GetValue();
                            }
                        }
                        // formPage is the tag dictionary viewed as a PdfStream2, and its size keys
                        // are read further down.
                        formPage = xo.GetPageTags() as PdfStream2;

                        // pageSource starts as the decoder's own reader. The loop replaces it with
                        // a reader over the first content stream whose text contains the image's
                        // key.
                        pageSource = xo.GetPageSource();
                        for (int pageIndex = 0; pageIndex < GetOrCreateContainer().GetCount(); pageIndex++)
                        {
                            // Each container entry has to be a reference that resolves to a
                            // PdfStream2. Anything else makes this line throw, and the catch drops
                            // the image.
                            PdfStream2 pageContent = (GetOrCreateContainer()[pageIndex] as ValueReference).GetValue() as PdfStream2;
                            pageContent.ApplyFilterChain();
                            MemoryStream stRead = pageContent.GetStream();
                            ilib = new SeekableStreamReader(stRead);

                            // ReadRemaining moves the reader to the end of the stream, so both the
                            // stream and the reader are rewound to 0 before FontMetricsReader
                            // reads from them. The break keeps the first matching stream.
                            if (ilib.ReadRemaining().Contains(pdfRenderingErrorMessage))
                            {
                                stRead.Position = 0;
                                ilib.SetPosition(0);
                                if (GetRotation() == RotationAngle.RotateAngle90)
                                {
                                    pageSource = new FontMetricsReader(ilib, pdfRenderingErrorMessage, __n2233a72ebfd72adeb1235ea9());
                                    break;
                                }
                                pageSource = new FontMetricsReader(ilib, pdfRenderingErrorMessage, __n2233a72ebfd72adeb1235ea9());
                                break;
                            }
                        }

                        // The flag turns true whenever the tag dictionary has the checked key,
                        // whatever its value. It is stored in ImageFlags and later handed to the
                        // entry's IsSelected.
                        bool sharedImageFlipped = false;
                        if (dodc.ContainsKey2(StringResolver.Decode(-75621415)))
                        {
                            sharedImageFlipped = true;
                        }

                        if (formPage.ContainsKey2(StringResolver.Decode(-75600934)))
                        {
                            if (formPage.GetValue(StringResolver.Decode(-75600934)) is NumericValue)
                                (formPage.GetValue(StringResolver.Decode(-75600934)) as NumericValue).IntValue();

                            if (formPage.GetValue(StringResolver.Decode(-75600934)) is ValueReference) ((formPage.GetValue(StringResolver.Decode(-75600934)) as ValueReference).GetValue() as NumericValue).IntValue();

                            if (formPage.GetValue(StringResolver.Decode(-75600938)) is NumericValue)
                                (formPage.GetValue(StringResolver.Decode(-75600938)) as NumericValue).IntValue();
                            if (formPage.GetValue(StringResolver.Decode(-75600938)) is ValueReference) ((formPage.GetValue(StringResolver.Decode(-75600938)) as ValueReference).GetValue() as NumericValue).IntValue();
                        }
                        else if (formPage.ContainsKey2(StringResolver.Decode(-75622485)))
                        {
                            ObjectArray2 arrMediaBox = formPage.GetValue(StringResolver.Decode(-75622485)) as ObjectArray2;
                            (arrMediaBox[2] as NumericValue).IntValue();
                            (arrMediaBox[3] as NumericValue).IntValue();
                        }

                        // m1 is built from graphcsMATRIX, then the current transform, then m2,
                        // joined by MultiplyMatrix in that order. The rectangle offsets are later
                        // divided by 1.3333334, but width and height come straight from the
                        // current transform's elements.
                        graphcsMATRIX = new Matrix(1, 0, 0, -1.01f, 0, 1);

                        Matrix m1 = MultiplyMatrix(graphcsMATRIX, GraphicsStack.Peek().Transform);

                        float SCALE_FACTOR = 1.3333334f;
                        float definationNumber1 = 0;
                        float userspaceUnit = 0;
                        float minusWord = -(float)1.3333334;
                        float lineArtist = 0;

                        SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                        // m2 scales x by 1.3333334 and y by -1.3333334, and shifts y by the page
                        // height times 1.3333334. For a page height of 792, the y shift is about
                        // 1056.
                        Matrix m2 = new Matrix(SCALE_FACTOR, definationNumber1, userspaceUnit, minusWord, lineArtist, SinglePageSize.Height * 1.3333334f);

                        m1 = MultiplyMatrix(m1, m2);
                        // For a page rotated 270, X comes from the y offset and Y from the width
                        // minus the x offset and scaled width. For example, OffsetY/1.3333334 =
                        // 100.6 gives X = 100, and a width of 612 with OffsetX/1.3333334 = 200 and
                        // a/1.3333334 = 150 gives Y = 612 - 350 = 262.
                        if (GetRotation() == RotationAngle.RotateAngle270)
                        {
                            // With a nonzero diagonal, width and height are the transform's d and
                            // a, swapped. Otherwise the absolute values of b and c are used, and
                            // the width and scaled a are floored first.
                            if (m1.Elements[0] != 0 && m1.Elements[3] != 0)
                            {
                                float x1 = (float)Math.Floor(m1.OffsetY / 1.3333334f);
                                SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                rectangle = new RectangleF(
                                x1, SinglePageSize.Width - ((float)Math.Round(m1.OffsetX / 1.3333334f, 5) + m1.Elements[0] / 1.3333334f),
                                GraphicsStack.Peek().Transform.Elements[3], GraphicsStack.Peek().Transform.Elements[0]);
                            }
                            else
                            {
                                float x7 = (float)Math.Floor(m1.OffsetY / 1.3333334f);
                                SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                rectangle = new RectangleF(
                                x7, (float)Math.Floor(SinglePageSize.Width) - ((float)Math.Round(m1.OffsetX / 1.3333334f, 5) + (float)Math.Floor(m1.Elements[0] / 1.3333334f)),
                                Math.Abs(GraphicsStack.Peek().Transform.Elements[1]), Math.Abs(GraphicsStack.Peek().Transform.Elements[2]));
                            }
                        }
                        else if (GetRotation() == RotationAngle.RotateAngle90)
                        {
                            // On a 90-degree page with a zero diagonal, X is the page height minus
                            // the y offset over 1.3333334, and the size is b by -c. Otherwise X
                            // also subtracts d; for example, height 792, OffsetY/1.3333334 = 100
                            // and d = 50 give X = 642.
                            if (m1.Elements[0] == 0 && m1.Elements[3] == 0)
                            {
                                SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                rectangle = new RectangleF(new PointF(SinglePageSize.Height - m1.Elements[5] / 1.3333334f, m1.Elements[4] / 1.3333334f),
                                new SizeF(GraphicsStack.Peek().Transform.Elements[1], -GraphicsStack.Peek().Transform.Elements[2]));
                            }
                            else
                            {
                                SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                rectangle = new RectangleF(new PointF(SinglePageSize.Height - m1.OffsetY / 1.3333334f - GraphicsStack.Peek().Transform.Elements[3], m1.Elements[4] / 1.3333334f),
                                       new SizeF(GraphicsStack.Peek().Transform.Elements[3], GraphicsStack.Peek().Transform.Elements[0]));
                            }
                        }
                        else if (GetRotation() == RotationAngle.RotateAngle180)
                        {
                            // On a 180-degree page both axes are mirrored. For example, width 612,
                            // OffsetX/1.3333334 = 100 and a = 200 give X = 312; Y is the height
                            // minus d minus the rounded y offset.
                            SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                            float x11 = SinglePageSize.Width - m1.OffsetX / 1.3333334f - GraphicsStack.Peek().Transform.Elements[0];
                            SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                            rectangle = new RectangleF(x11,
                            SinglePageSize.Height - GraphicsStack.Peek().Transform.Elements[3] - (float)Math.Round(m1.OffsetY / 1.3333334f, 5),
                            GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);
                        }
                        else
                        {
                            // On an unrotated page, a zero diagonal means the image is turned by a
                            // quarter or half turn. The signs of b and c pick the angle, for
                            // example b < 0 and c > 0 gives 270, and the bitmap is later rotated
                            // by that angle.
                            if (m1.Elements[0] == 0 && m1.Elements[3] == 0)
                            {
                                if (m1.Elements[1] < 0 && m1.Elements[2] > 0)
                                {
                                    angle = 270;
                                    SinglePageSize = __n2233a72ebfd72adeb1235ea9();

                                    rectangle = new RectangleF(SinglePageSize.Height - m1.Elements[5] / 1.3333334f, (float)Math.Round(m1.Elements[4] / 1.3333334f, 5),
                                    -GraphicsStack.Peek().Transform.Elements[2], GraphicsStack.Peek().Transform.Elements[1]);

                                }
                                else if (m1.Elements[1] > 0 && m1.Elements[2] < 0)
                                {
                                    angle = 90;
                                    float x8 = m1.Elements[5] / 1.3333334f;
                                    SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                    rectangle = new RectangleF(
                                    x8, (float)Math.Round(SinglePageSize.Width - m1.Elements[4] / 1.3333334f, 5),
                                    -GraphicsStack.Peek().Transform.Elements[2], -GraphicsStack.Peek().Transform.Elements[1]);

                                }
                                else if (m1.Elements[1] < 0 && m1.Elements[2] < 0)
                                {
                                    angle = 180;

                                    SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                    float x9 = SinglePageSize.Width - m1.OffsetX / 1.3333334f - GraphicsStack.Peek().Transform.Elements[0];

                                    SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                    rectangle = new RectangleF(x9,
                                    SinglePageSize.Height - GraphicsStack.Peek().Transform.Elements[3] - (float)Math.Round(m1.OffsetY / 1.3333334f, 5),
                                    GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);

                                }
                                else
                                {
                                    SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                    float x10 = SinglePageSize.Width - m1.OffsetX / 1.3333334f - GraphicsStack.Peek().Transform.Elements[0];

                                    SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                    rectangle = new RectangleF(
                                    x10, SinglePageSize.Height - GraphicsStack.Peek().Transform.Elements[3] - (float)Math.Round(m1.OffsetY / 1.3333334f, 5),
                                    GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);
                                }
                            }
                            else
                            {
                                // This is the plain case: X and Y are the offsets divided by
                                // 1.3333334, so OffsetX 400 gives X of about 300. The size is a by
                                // d of the current transform, and rounding Y to five decimals lets
                                // repeated computations of one placement give the same value.
                                rectangle = new RectangleF(m1.OffsetX / 1.3333334f, (float)Math.Round(m1.OffsetY / 1.3333334f, 5),
                                GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);
                            }
                        }


                        sri = new CaptureTile();
                        // The label is the resource key, and it is used both for the name check
                        // against ImageNames and as the key passed to ReplaceImage.
                        sri.Label(parms[0].Replace(StringResolver.Decode(-75671065), string.Empty).ToString());
                        sri.IsDirty(true);

                        sri.Origin(ResolveFont(formPage));

                        xo.SetIsReversedOrder(true);

                        Image imgRes = xo.LoadDecodedImage();

                        // These decoder status values are read after LoadDecodedImage, so they
                        // describe this load.
                        sri.OutputChanged = xo.GetOutputChanged();
                        sri.HasSpecialFlag = xo.GetHasSpecialFlag();
                        sri.WasWritten = xo.GetWasWritten();

                        // RotateFlip turns the bitmap in place by the angle chosen above. A null
                        // bitmap throws here and the catch drops it.
                        if (angle == 270) imgRes.RotateFlip(RotateFlipType.Rotate270FlipNone);
                        else if (angle == 90) imgRes.RotateFlip(RotateFlipType.Rotate90FlipNone);
                        else if (angle == 180) imgRes.RotateFlip(RotateFlipType.Rotate180FlipNone);

                        sri.IsDirty(true);

                        // If an image with the same name already sits at an identical rectangle,
                        // ReplaceImage swaps in the new bitmap and no entry is added. The parallel
                        // lists keep one slot per placement.
                        if (HasPlacement(rectangle, sri.Label()))
                        {
                            ReplaceImage(imgRes, sri.Label());
                            continue;
                        }
                        else if (imgRes != null)
                        {
                            // Each of the six lists gets one item at the same index. The final
                            // loop reads Bounds, ImageEntryList, FontList and ImageFlags through
                            // that shared index, so adding to only some of them would misalign
                            // every later image.
                            ImageList.Add(imgRes);
                            Bounds.Add(rectangle);
                            ImageFlags.Add(sharedImageFlipped);
                            FontList.Add(pageSource);
                            ImageEntryList.Add(sri);
                            ImageNames.Add(sri.Label());
                        }
                    }
                    catch (Exception exMsg)
                    {
                        // Only a failure whose message equals the decoded text is rethrown, as a
                        // new Exception that carries just the message. Every other failure is
                        // dropped, and the walk goes on with the next command.
                        if (exMsg.Message.Equals(StringResolver.Decode(-75594758)))
                        {
                            throw new Exception(exMsg.Message);
                        }
                    }
                }
                else if (elType == StringResolver.Decode(-75685724))
                {
                    // Pops the top state, but never the base state pushed before the walk, so an
                    // extra restore leaves Peek a state to return.
                    if (GraphicsStack.Count > 1)
                        GraphicsStack.Pop();
                }
            }
        }

        // ImageEntries is filled from ImageEntryList in recording order, and Bounds is walked in
        // that same order.
        ImageEntries = ImageEntryList.ToArray();

        Image[] imgArr = new Image[ImageList.Count];
        ImageList.CopyTo(imgArr);

        // test indexes every entry, every Bounds item, FontList and ImageFlags. test1 advances
        // only for dirty entries and indexes imgArr, so a non-dirty entry gets a null image
        // without using up a bitmap. For example, entries that are dirty, clean, dirty receive
        // imgArr[0], null, imgArr[1].
        int test = 0;
        int test1 = 0;
        foreach (RectangleF rect in Bounds)
        {
            if (ImageEntries[test].IsDirty() == false)
            {
                ImageEntries[test].Bounds(rect);
                ImageEntries[test].Image((Image)null);
                ImageEntries[test].Index(test);
                ImageEntries[test].Origin(FontList[test]);
                ImageEntries[test].IsSelected(ImageFlags[test]);
                test++;
            }
            else if (ImageEntries[test].IsDirty() == true)
            {
                Image image = imgArr[test1];
                ImageEntries[test].Bounds(rect);
                ImageEntries[test].Image(image);
                ImageEntries[test].Index(test);
                ImageEntries[test].Origin(FontList[test]);
                ImageEntries[test].IsSelected(ImageFlags[test]);
                test++;
                test1++;
            }
        }

        // doc stays null when the page had no content key, so Reset is called only when content
        // was actually parsed.
        if (doc != null)
            doc.Reset();

        ClearCaches();

        return imgArr;
        }
        finally
        {
            // Puts back the culture saved before the walk.
            Thread.CurrentThread.CurrentCulture = culture;

            IsRendering = false;
        }
    }

    /// <summary>
    /// Walks a form stream with the same commands as RenderImages. It shares GraphicsStack,
    /// activeForms and the result lists, but looks up names in resources instead of LayoutInfo.
    /// Failures on an image command are swallowed, and float parsing relies on the culture set by
    /// the caller.
    /// </summary>
    internal void ProcessContent(PdfStream2 formPage11, PropertyBag resources)
    {
        Matrix graphcsMATRIX2;
        int i;
        CaptureTile sri;
        FaxImageDecoder xo;
        FontMetricsReader pageSource;
        SeekableStreamReader ilib;
        PdfStream2 formPage;
        // This angle is local to one call, so each form starts at 0. Here the 90-degree page
        // branch also sets it.
        float angle = 0;
        Matrix transformationMatrix;
        Image imgRes;
        string[] parms;

        string pdfRenderingErrorMessage;
        pdfRenderingErrorMessage = string.Empty;
        RectangleF rectangle = default(RectangleF);
        transformationMatrix = null;
        formPage = null;

        // formPage11's stream is read as it is; the caller applies ApplyFilterChain to it before
        // the call.
        ContentParser docc = new ContentParser(formPage11.GetStream().ToArray());
        ChildList2 _pageCommandList = docc.Parse();

        for (i = 0; i < _pageCommandList.GetChildren().Count; i++)
        {
            string command = _pageCommandList.GetChildren()[i].GetOperator();
            parms = _pageCommandList.GetChildren()[i].GetOperands();

            foreach (char item in delimiters)
            {
                if (command.Contains(item.ToString()))
                {
                    command = command.Replace(item.ToString(), string.Empty);
                }
            }

            string elType = command.Trim();

            // Pushes onto the stack shared with the caller. Pushes and pops inside a form
            // therefore nest within the caller's states.
            if (elType == StringResolver.Decode(-75685716))
            {
                GraphicsState3 nState = new GraphicsState3();
                if (GraphicsStack.Count > 0)
                {
                    GraphicsState3 cState = GraphicsStack.Peek();
                    nState.Transform = cState.Transform;
                }
                GraphicsStack.Push(nState);
            }
            else if (elType == StringResolver.Decode(-75668017))
            {
                // A command with fewer than six operands throws here, outside any try. The
                // exception passes up through every recursive call and out of RenderImages, and
                // the finally blocks on the way remove each form from activeForms.
                float x = float.Parse(parms[0]);
                float y = float.Parse(parms[1]);
                float width = float.Parse(parms[2]);
                float height = float.Parse(parms[3]);
                float dx = float.Parse(parms[4]);
                float dy = float.Parse(parms[5]);

                transformationMatrix = new Matrix(x, y, width, height, dx, dy);
                GraphicsStack.Peek().Transform = MultiplyMatrix(transformationMatrix, GraphicsStack.Peek().Transform);
            }
            else if (elType == StringResolver.Decode(-75525979))
            {
                xo = null;
                angle = 0;
                pageSource = null;
                ilib = null;

                pdfRenderingErrorMessage = parms[0].Replace(StringResolver.Decode(-75671065), string.Empty);

                // The lookup runs only when resources is non-null and non-empty. For a
                // non-FaxImageDecoder entry it walks the nested form just as RenderImages does.
                if (resources != null && resources.GetEntries().Count > 0 && !(resources.GetEntries()[parms[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is FaxImageDecoder))
                {
                    GraphicsRenderer Atype = resources[parms[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as GraphicsRenderer;
                    PdfStream2 r = Atype.Content() as PdfStream2;
                    r.ApplyFilterChain();

                    PropertyBag3 ResourceObjCollection_res = new PropertyBag3();

                    PropertyBag RM = new PropertyBag();

                    if (Atype.Content().ContainsKey2(StringResolver.Decode(-75517609)))
                    {
                        if (Atype.Content().GetValue(StringResolver.Decode(-75517609)) is IKey)
                        {
                            ResourceObjCollection_res = (Atype.Content().GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
                        }
                        else if (Atype.Content().GetValue(StringResolver.Decode(-75517609)) is ValueReference)
                        {
                            ResourceObjCollection_res = (Atype.Content().GetValue(StringResolver.Decode(-75517609)) as ValueReference).GetValue() as PropertyBag3;
                        }
                        else ResourceObjCollection_res = Atype.Content().GetValue(StringResolver.Decode(-75517609)) as PropertyBag3;


                        Dictionary<string, FontMetricsReader> fonts = new Dictionary<string, FontMetricsReader>();

                        RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectFontResources(ResourceObjCollection_res, null, ref fonts));
                        RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectWrappedEntries(ResourceObjCollection_res));
                        RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectDirectEntries(ResourceObjCollection_res));
                        RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectArrayEntries(ResourceObjCollection_res));
                        RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectLinkedEntries(ResourceObjCollection_res));
                        RM = resourceMerger.MergeEntries(RM, resourceMerger.CollectMixedEntries(ResourceObjCollection_res));
                    }

                    // Also skips a form whose stream is formPage11 itself, the stream being walked
                    // at this moment.
                    if (r != null && r != formPage11 && activeForms.Add(r))
                    {
                        try
                        {
                            ProcessContent(r, RM);
                        }
                        finally
                        {
                            activeForms.Remove(r);
                        }
                    }
                    continue;
                }
                // When resources is null or empty, neither lookup runs and xo stays null. The
                // first call inside the try then throws and the catch skips this command.
                if (resources != null && resources.GetEntries().Count > 0 && resources.GetEntries()[parms[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is FaxImageDecoder)
                {
                    xo = resources.GetEntries()[parms[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as FaxImageDecoder;
                }

                try
                {
                    PropertyBag3 dic = xo.GetPageTags();
                    if (dic != null)
                    {
                        ObjectArray2 f = null;
                        ObjectArray2 e6 = null;

                        if (dic.GetValue(StringResolver.Decode(-75522340)) is ObjectArray2)
                        {
                            f = dic.GetValue(StringResolver.Decode(-75522340)) as ObjectArray2;
                        }
                        if (dic.GetValue(StringResolver.Decode(-75522340)) is ValueReference)
                        {
                            f = (dic.GetValue(StringResolver.Decode(-75522340)) as ValueReference).GetValue() as ObjectArray2;
                        }

                        if (f != null && f[1] is ValueReference)
                        {
                            e6 = (f[1] as ValueReference).GetValue() as ObjectArray2;
                        }

                        if (e6 != null && e6[1] is ValueReference)
                        {
                            (e6[1] as ValueReference).GetValue();
                        }
                    }
                    formPage = xo.GetPageTags() as PdfStream2;

                    pageSource = xo.GetPageSource();
                    for (int j = 0; j < GetOrCreateContainer().GetCount(); j++)
                    {
                        // Each container entry has to resolve to a PdfStream2. The stream and the
                        // reader are rewound before reading because ReadRemaining consumes them.
                        PdfStream2 pageContent = (GetOrCreateContainer()[j] as ValueReference).GetValue() as PdfStream2;
                        pageContent.ApplyFilterChain();
                        MemoryStream ms = pageContent.GetStream();
                        ms.Position = 0;
                        ilib = new SeekableStreamReader(ms);
                        ilib.SetPosition(0);

                        if (ilib.ReadRemaining().Contains(pdfRenderingErrorMessage))
                        {
                            ms.Position = 0;
                            ilib.SetPosition(0);
                            if (GetRotation() == RotationAngle.RotateAngle90)
                            {
                                pageSource = new FontMetricsReader(ilib, pdfRenderingErrorMessage, __n2233a72ebfd72adeb1235ea9());
                                break;
                            }
                            pageSource = new FontMetricsReader(ilib, pdfRenderingErrorMessage, __n2233a72ebfd72adeb1235ea9());
                            break;
                        }
                    }

                    // The flag is true whenever the tag dictionary has the checked key, whatever
                    // its value, and it ends up as the entry's IsSelected.
                    bool sharedImageFlipped = false;
                    if (dic.ContainsKey2(StringResolver.Decode(-75621415)))
                    {
                        sharedImageFlipped = true;
                    }

                    if (formPage.ContainsKey2(StringResolver.Decode(-75600934)))
                    {
                        if (formPage.GetValue(StringResolver.Decode(-75600934)) is NumericValue)
                            (formPage.GetValue(StringResolver.Decode(-75600934)) as NumericValue).IntValue();

                        if (formPage.GetValue(StringResolver.Decode(-75600934)) is ValueReference) ((formPage.GetValue(StringResolver.Decode(-75600934)) as ValueReference).GetValue() as NumericValue).IntValue();

                        if (formPage.GetValue(StringResolver.Decode(-75600938)) is NumericValue)
                            (formPage.GetValue(StringResolver.Decode(-75600938)) as NumericValue).IntValue();
                        if (formPage.GetValue(StringResolver.Decode(-75600938)) is ValueReference) ((formPage.GetValue(StringResolver.Decode(-75600938)) as ValueReference).GetValue() as NumericValue).IntValue();
                    }
                    else if (formPage.ContainsKey2(StringResolver.Decode(-75622485)))
                    {
                        ObjectArray2 a1 = formPage.GetValue(StringResolver.Decode(-75622485)) as ObjectArray2;
                        (a1[2] as NumericValue).IntValue();
                        (a1[3] as NumericValue).IntValue();
                    }

                    // m1 is built from the same three matrices in the same order as in
                    // RenderImages, so a form's image is placed through the transform inherited
                    // from the command that drew the form.
                    graphcsMATRIX2 = new Matrix(1, 0, 0, -1.01f, 0, 1);

                    Matrix m1 = MultiplyMatrix(graphcsMATRIX2, GraphicsStack.Peek().Transform);

                    float SCALE_FACTOR = 1.3333334f;
                    float definationNumber1 = 0;
                    float userspaceUnit = 0;

                    float minusWord = -(float)1.3333334;
                    float dl = 0;

                    SizeF SinglePageSize = __n2233a72ebfd72adeb1235ea9();

                    Matrix m2 = new Matrix(SCALE_FACTOR, definationNumber1, userspaceUnit, minusWord, dl, SinglePageSize.Height * 1.3333334f);

                    m1 = MultiplyMatrix(m1, m2);
                    if (GetRotation() == RotationAngle.RotateAngle270)
                    {
                        if (m1.Elements[0] != 0 && m1.Elements[3] != 0)
                        {
                            float x1 = (float)Math.Floor(m1.OffsetY / 1.3333334f);
                            SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                            rectangle = new RectangleF(
                            x1, SinglePageSize.Width - ((float)Math.Round(m1.OffsetX / 1.3333334f, 5) + m1.Elements[0] / 1.3333334f),
                            GraphicsStack.Peek().Transform.Elements[3], GraphicsStack.Peek().Transform.Elements[0]);
                        }
                        else
                        {
                            float x7 = (float)Math.Floor(m1.OffsetY / 1.3333334f);
                            SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                            rectangle = new RectangleF(
                            x7, (float)Math.Floor(SinglePageSize.Width) - ((float)Math.Round(m1.OffsetX / 1.3333334f, 5) + (float)Math.Floor(m1.Elements[0] / 1.3333334f)),
                            Math.Abs(GraphicsStack.Peek().Transform.Elements[1]), Math.Abs(GraphicsStack.Peek().Transform.Elements[2]));
                        }
                    }
                    else if (GetRotation() == RotationAngle.RotateAngle90)
                    {
                        if (m1.Elements[0] == 0 && m1.Elements[3] == 0)
                        {
                            SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                            rectangle = new RectangleF(new PointF(SinglePageSize.Height - m1.Elements[5] / 1.3333334f, m1.Elements[4] / 1.3333334f),
                            new SizeF(GraphicsStack.Peek().Transform.Elements[1], -GraphicsStack.Peek().Transform.Elements[2]));
                        }
                        else
                        {

                            // On a 90-degree page with a nonzero diagonal, this method sets angle
                            // to 90, so the bitmap is turned by a quarter turn before it is
                            // recorded.
                            angle = 90;
                            SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                            rectangle = new RectangleF(new PointF(SinglePageSize.Height - m1.OffsetY / 1.3333334f - GraphicsStack.Peek().Transform.Elements[3], m1.Elements[4] / 1.3333334f),
                                   new SizeF(GraphicsStack.Peek().Transform.Elements[3], GraphicsStack.Peek().Transform.Elements[0]));
                        }
                    }
                    else if (GetRotation() == RotationAngle.RotateAngle180)
                    {
                        SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                        float x11 = SinglePageSize.Width - m1.OffsetX / 1.3333334f - GraphicsStack.Peek().Transform.Elements[0];
                        SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                        rectangle = new RectangleF(x11,
                        SinglePageSize.Height - GraphicsStack.Peek().Transform.Elements[3] - (float)Math.Round(m1.OffsetY / 1.3333334f, 5),
                        GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);
                    }
                    else
                    {
                        // On an unrotated page, a zero diagonal with the signs of b and c chooses
                        // 270, 90 or 180 degrees, using the same formulas as RenderImages.
                        if (m1.Elements[0] == 0 && m1.Elements[3] == 0)
                        {
                            if (m1.Elements[1] < 0 && m1.Elements[2] > 0)
                            {
                                angle = 270;
                                SinglePageSize = __n2233a72ebfd72adeb1235ea9();

                                rectangle = new RectangleF(SinglePageSize.Height - m1.Elements[5] / 1.3333334f, (float)Math.Round(m1.Elements[4] / 1.3333334f, 5),
                                -GraphicsStack.Peek().Transform.Elements[2], GraphicsStack.Peek().Transform.Elements[1]);

                            }
                            else if (m1.Elements[1] > 0 && m1.Elements[2] < 0)
                            {
                                angle = 90;
                                float x8 = m1.Elements[5] / 1.3333334f;
                                SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                rectangle = new RectangleF(
                                x8, (float)Math.Round(SinglePageSize.Width - m1.Elements[4] / 1.3333334f, 5),
                                -GraphicsStack.Peek().Transform.Elements[2], -GraphicsStack.Peek().Transform.Elements[1]);

                            }
                            else if (m1.Elements[1] < 0 && m1.Elements[2] < 0)
                            {
                                angle = 180;

                                SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                float x9 = SinglePageSize.Width - m1.OffsetX / 1.3333334f - GraphicsStack.Peek().Transform.Elements[0];

                                SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                rectangle = new RectangleF(x9,
                                SinglePageSize.Height - GraphicsStack.Peek().Transform.Elements[3] - (float)Math.Round(m1.OffsetY / 1.3333334f, 5),
                                GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);

                            }
                            else
                            {
                                SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                float x10 = SinglePageSize.Width - m1.OffsetX / 1.3333334f - GraphicsStack.Peek().Transform.Elements[0];

                                SinglePageSize = __n2233a72ebfd72adeb1235ea9();
                                rectangle = new RectangleF(x10, SinglePageSize.Height - GraphicsStack.Peek().Transform.Elements[3] - (float)Math.Round(m1.OffsetY / 1.3333334f, 5),
                                GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);
                            }
                        }
                        else
                        {
                            rectangle = new RectangleF(m1.OffsetX / 1.3333334f, (float)Math.Round(m1.OffsetY / 1.3333334f, 5),
                            GraphicsStack.Peek().Transform.Elements[0], GraphicsStack.Peek().Transform.Elements[3]);
                        }
                    }

                    // The tile is labelled with the resource key and marked dirty. The final loop
                    // in RenderImages therefore gives it the next bitmap from imgArr.
                    sri = new CaptureTile();
                    sri.Label(parms[0].Replace(StringResolver.Decode(-75671065), string.Empty).ToString());
                    sri.IsDirty(true);

                    xo.SetIsReversedOrder(true);
                    sri.Origin(ResolveFont(formPage));
                    imgRes = xo.LoadDecodedImage();

                    sri.OutputChanged = xo.GetOutputChanged();
                    sri.HasSpecialFlag = xo.GetHasSpecialFlag();
                    sri.WasWritten = xo.GetWasWritten();

                    if (angle == 270) imgRes.RotateFlip(RotateFlipType.Rotate270FlipNone);
                    else if (angle == 90) imgRes.RotateFlip(RotateFlipType.Rotate90FlipNone);
                    else if (angle == 180) imgRes.RotateFlip(RotateFlipType.Rotate180FlipNone);

                    // The same rectangle and name means ReplaceImage is called and no entry is
                    // added. Otherwise one item goes into each of the six parallel lists.
                    if (HasPlacement(rectangle, sri.Label()))
                    {
                        ReplaceImage(imgRes, sri.Label());
                        continue;
                    }
                    else if (imgRes != null)
                    {
                        ImageList.Add(imgRes);
                        Bounds.Add(rectangle);
                        ImageFlags.Add(sharedImageFlipped);
                        FontList.Add(pageSource);
                        ImageEntryList.Add(sri);
                        ImageNames.Add(sri.Label());
                    }
                }
                catch (Exception)
                {
                }
            }
            else if (elType == StringResolver.Decode(-75685724))
            {
                if (GraphicsStack.Count > 1)
                    GraphicsStack.Pop();
            }
        }

    }

    private bool HasPlacement(RectangleF rect, string label)
    {
        for (int n = 0; n < Bounds.Count && n < ImageNames.Count; n++)
        {
            if (Bounds[n].Equals(rect) && string.Equals(ImageNames[n], label))
                return true;
        }
        return false;
    }

    /// <summary>
    /// Writes the page's raw content to instance. For a PageElement, each content stream's decoded
    /// bytes are written in container order, each followed by the separator. Any other canvas
    /// writes its page list instead.
    /// </summary>
    internal void WriteContentTo(Stream instance)
    {
        PageElement pageElement = null;
        bool check = this is PageElement;

        if (check)
        {
            pageElement = this as PageElement;
        }

        // The separator bytes are written after every stream, the last one included.
        byte[] sentence = TextValue.GetBytes(StringResolver.Decode(-75751888));

        if (pageElement != null)
        {
            // A container entry can be a reference to a stream or a direct stream; entries of any
            // other kind are passed over.
            for (int k = 0; k < pageElement.GetOrCreateContainer().GetCount(); k++)
            {
                PdfStream2 pageCommands = null;

                PdfObject2 hodpt = pageElement.GetOrCreateContainer()[k];

                if (hodpt is ValueReference)
                {
                    pageCommands = (pageElement.GetOrCreateContainer()[k] as ValueReference).GetValue() as PdfStream2;
                }
                else if (hodpt is PdfStream2)
                {
                    pageCommands = hodpt as PdfStream2;
                }
                if (pageCommands != null)
                {
                    byte[] _bytes = pageCommands.GetDecodedBytes();
                    MemoryStream ms = new MemoryStream(_bytes);

                    try
                    {
                        // The bytes are copied in 32-byte chunks, and each write uses only
                        // bytesread, so 70 bytes go out as 32, 32 and 6.
                        byte[] _buffer = new byte[32];
                        ms.Position = 0;
                        int bytesread;
                        while ((bytesread = ms.Read(_buffer, 0, _buffer.Length)) > 0)
                        {
                            instance.Write(_buffer, 0, bytesread);
                        }
                    }
                    finally
                    {
                        ms.Dispose();
                    }

                    // The decoded byte array is zeroed once its content has been written.
                    Array.Clear(_bytes, 0, _bytes.Length);

                    instance.Write(sentence, 0, sentence.Length);
                }
            }
        }
        else
        {
            // For a canvas that is not a PageElement, GetPageList writes its content to the same
            // stream.
            GetPageList().WriteTo(instance);
        }
    }
}
