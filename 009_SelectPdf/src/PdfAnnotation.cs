/*
 * Wraps one field or annotation dictionary and exposes its caption states, rectangle, border,
 * colours, font, visibility and marker shape as get and set pairs that read from and write back
 * into that dictionary. Most members first call ResolveNode on GetProperties() with Resolver() and
 * work on the returned dictionary, and a few fall back to the raw properties when that returns
 * null. A font comes from parsing the DR text for a name and a size before Tf, then looking the
 * name up in the parent's DR resources, in the standard fourteen names, or among the installed
 * System.Drawing families. Setters either mark this node dirty or call akxk(true) on a related
 * object so the change is written out, and several also record the value in the DocumentView
 * context, whose page table and key bindings feed UpdateOutlinePen. FromAnnotation takes a
 * read-only snapshot of the same values, either from an annotation or from an ElementProxy.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Globalization;
using System.Drawing;

using Select.Pdf;

    /// <summary>
    /// Each caption state is cached lazily in its own field. A getter fills the field from the RC
    /// dictionary the first time the key is present and returns the cached object after that. A
    /// setter overwrites both the field and the dictionary. Once SetFont has stored a font in Font,
    /// every later Font2 call returns it directly and skips parsing.
    /// </summary>
    internal class PdfAnnotation : DocumentNode2
    {
        /// <summary>
        /// A new instance is built by every state setter and wrapped into RC before the state
        /// itself is added to RC.
        /// </summary>
        private ParagraphStyle contentStyle;
        /// <summary>
        /// Each of these fields stays null until it is read or set, and each maps to one key inside
        /// RC: appearance to DS, downState to CO, captionState to DA, borderState to IF, fillState
        /// to TF and highlightState to V.
        /// </summary>
        private NodeBase appearance;
        private NodeBase borderState;
        private NodeBase captionState;
        private NodeBase downState;
        private NodeBase fillState;
        private NodeBase highlightState;
        /// <summary>
        /// Rebuilt by UpdateOutlinePen from the context's stroke colour and page-table width
        /// whenever the border style or width is set through the public setters.
        /// </summary>
        private Pen2 outlinePen;
        /// <summary>
        /// The font chosen through SetFont. While it is null, Font2 resolves a font from the DR
        /// text on every call and does not store the result here.
        /// </summary>
        internal MeasuredText Font;
        /// <summary>
        /// Per-annotation view whose PageTable and KeyBindings record border width, border style,
        /// stroke colour and marker caption as they are set. UpdateOutlinePen reads it back, and
        /// Create copies its properties into the new annotation's context.
        /// </summary>
        private DocumentView context = new DocumentView();
        internal ObjectArray2 appearanceCache = new ObjectArray2();
        /// <summary>
        /// When true, ResolveFont skips ApplyEncoding for a standard font even if the parent's
        /// akxf() check passes.
        /// </summary>
        internal bool isRefreshSuspended;
        /// <summary>
        /// Set by ResolveFont when the parsed size was zero and MeasureFontSize had to be
        /// consulted. Nothing in this class clears it again.
        /// </summary>
        internal bool isFontResolved;
        /// <summary>
        /// The target state for ApplyVisibility, which compares it with the value decoded from F.
        /// Visibility() also overwrites it with the value freshly read from the dictionary.
        /// </summary>
        private AnnotationVisibility visibility;

        internal PdfAnnotation(PropertyBag3 properties, DocumentWriter2 writer)
            : base(properties, writer)
        {
        }


        /// <summary>
        /// Reads the Content text of the DS dictionary inside RC into a LabelItem. RC goes through
        /// Resolver().WriteObject, so it may be stored directly or behind a reference. When DS is
        /// absent the field stays null, so the lookup runs again on every call until a value is
        /// found or set.
        /// </summary>
        public NodeBase Appearance()
        {
            if (appearance == null)
            {
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                if (richContent != null && richContent.GetEntries().ContainsKey(new PdfName("DS")))
                {
                    LabelItem label = new LabelItem(((richContent.GetEntries()[new PdfName("DS")] as PropertyBag3).GetEntries()[new PdfName("Content")] as TextValue).acky());
                    appearance = label;
                }
            }
            return appearance;
        }

        /// <summary>
        /// A null value is ignored instead of clearing DS. The order matters. RC is first replaced
        /// by a fresh ParagraphStyle wrapper, then read back as a dictionary. DS is wrapped into
        /// that dictionary, which is stored as RC again, and only then is the node marked dirty so
        /// the change is written.
        /// </summary>
        public void SetAppearance(NodeBase value)
        {
            if (value != null)
            {
                appearance = value;
                contentStyle = new ParagraphStyle(Context().GetOrCreateSpooler());
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                properties.SetWrapped("RC", (ISource)contentStyle);
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                richContent.SetWrapped("DS", (ISource)appearance);
                properties.SetEntry("RC", richContent);
                SetDirty2(true);
            }
        }

        /// <summary>
        /// Same lazy lookup as Appearance, but keyed on CO inside RC and cached in downState.
        /// </summary>
        public NodeBase DownState()
        {
            if (downState == null)
            {
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                if (richContent.GetEntries().ContainsKey(new PdfName("CO")))
                {
                    LabelItem label = new LabelItem(((richContent.GetEntries()[new PdfName("CO")] as PropertyBag3).GetEntries()[new PdfName("Content")] as TextValue).acky());
                    downState = label;
                }
            }
            return downState;
        }

        /// <summary>
        /// Mirrors SetAppearance with the CO key. A null value leaves both the cached field and the
        /// dictionary untouched.
        /// </summary>
        public void SetDownState(NodeBase value)
        {
            if (value != null)
            {
                downState = value;
                contentStyle = new ParagraphStyle(Context().GetOrCreateSpooler());
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                properties.SetWrapped("RC", (ISource)contentStyle);
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                richContent.SetWrapped("CO", (ISource)downState);
                properties.SetEntry("RC", richContent);
                SetDirty2(true);
            }
        }

        /// <summary>
        /// Lazy read of the DA dictionary inside RC. Its Content text becomes a LabelItem cached in
        /// captionState.
        /// </summary>
        public NodeBase CaptionState()
        {
            if (captionState == null)
            {
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                if (richContent.GetEntries().ContainsKey(new PdfName("DA")))
                {
                    LabelItem label = new LabelItem(((richContent.GetEntries()[new PdfName("DA")] as PropertyBag3).GetEntries()[new PdfName("Content")] as TextValue).acky());
                    captionState = label;
                }
            }
            return captionState;
        }

        /// <summary>
        /// Mirrors SetAppearance with the DA key inside RC. A null argument changes nothing.
        /// </summary>
        public void SetCaptionState(NodeBase value)
        {
            if (value != null)
            {
                captionState = value;
                contentStyle = new ParagraphStyle(Context().GetOrCreateSpooler());
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                properties.SetWrapped("RC", (ISource)contentStyle);
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                richContent.SetWrapped("DA", (ISource)captionState);
                properties.SetEntry("RC", richContent);
                SetDirty2(true);
            }
        }

        /// <summary>
        /// Lazy read of the IF dictionary inside RC into borderState. The result is null until IF
        /// is present.
        /// </summary>
        public NodeBase BorderState()
        {
            if (borderState == null)
            {
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                if (richContent.GetEntries().ContainsKey(new PdfName("IF")))
                {
                    LabelItem label = new LabelItem(((richContent.GetEntries()[new PdfName("IF")] as PropertyBag3).GetEntries()[new PdfName("Content")] as TextValue).acky());
                    borderState = label;
                }
            }
            return borderState;
        }

        /// <summary>
        /// Mirrors SetAppearance with the IF key inside RC, then marks the node dirty.
        /// </summary>
        public void SetBorderState(NodeBase value)
        {
            if (value != null)
            {
                borderState = value;
                contentStyle = new ParagraphStyle(Context().GetOrCreateSpooler());
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                properties.SetWrapped("RC", (ISource)contentStyle);
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                richContent.SetWrapped("IF", (ISource)borderState);
                properties.SetEntry("RC", richContent);
                SetDirty2(true);
            }
        }

        /// <summary>
        /// Lazy read of the TF dictionary inside RC into fillState. A missing key means the lookup
        /// repeats on every call.
        /// </summary>
        public NodeBase FillState()
        {
            if (fillState == null)
            {
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                if (richContent.GetEntries().ContainsKey(new PdfName("TF")))
                {
                    LabelItem label = new LabelItem(((richContent.GetEntries()[new PdfName("TF")] as PropertyBag3).GetEntries()[new PdfName("Content")] as TextValue).acky());
                    fillState = label;
                }
            }
            return fillState;
        }

        /// <summary>
        /// Mirrors SetAppearance with the TF key inside RC.
        /// </summary>
        public void SetFillState(NodeBase value)
        {
            if (value != null)
            {
                fillState = value;
                contentStyle = new ParagraphStyle(Context().GetOrCreateSpooler());
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                properties.SetWrapped("RC", (ISource)contentStyle);
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                richContent.SetWrapped("TF", (ISource)fillState);
                properties.SetEntry("RC", richContent);
                SetDirty2(true);
            }
        }

        /// <summary>
        /// Returns the text colour held in the DR string, or black when nothing can be read. A DR
        /// key on the resolved dictionary takes priority and returns at once. Otherwise Resolve is
        /// asked for DR with DA as the alternative key, and ParseColor handles whichever string
        /// comes back. If neither yields text, the initial black stays.
        /// </summary>
        internal DeviceColor Contents()
        {
            PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
            DeviceColor color = new DeviceColor(0, 0, 0);
            if (properties != null)
            {
                if (properties.ContainsKey2("DR"))
                {
                    TextValue appearanceText = Resolver().WriteObject(properties.GetValue("DR")) as TextValue;
                    color = ParseColor(appearanceText.acky());
                    return color;
                }
            }
            if (properties != null)
            {
                TextValue appearanceText = properties.Resolve(Resolver(), "DR", "DA") as TextValue;
                if (appearanceText != null)
                {
                    color = ParseColor(appearanceText.acky());
                }
            }
            return color;
        }

        /// <summary>
        /// Rewrites DR so that the font part stays the same and only the colour changes. The font
        /// name and size come from the resolved DR first, then from the raw properties' DR. If
        /// neither gives a name, the family and base size of Font2() are used instead. The new
        /// TextStyle3 string is always written to the resolved dictionary, and akxk(true) is then
        /// called on the related object.
        /// </summary>
        internal void ApplyColor(DeviceColor color)
        {
            PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
            string fontName = null;
            float size = 0;
            if (properties != null && properties.ContainsKey2("DR"))
            {
                TextValue appearanceText = properties.GetValue("DR") as TextValue;
                // ParseFontSize returns the token before the number that precedes Tf, so the size
                // comes out through the out parameter and the name is the return value.
                fontName = ParseFontSize(appearanceText.acky(), out size);
            }
            else if (properties != null && (GetProperties().ContainsKey2("DR")))
            {
                TextValue appearanceText = GetProperties().GetValue("DR") as TextValue;
                fontName = ParseFontSize(appearanceText.acky(), out size);
            }
            if (fontName != null)
            {
                TextStyle3 style = new TextStyle3();
                style.SetFamily(fontName);
                style.SetSize(size);
                style.SetColor(color);
                properties["DR"] = new TextValue(style.ToString());
            }
            else
            {
                TextStyle3 style = new TextStyle3();
                style.SetFamily(Font2().GetText());
                style.SetSize(Font2().GetBaseSize());
                style.SetColor(color);
                properties["DR"] = new TextValue(style.ToString());
            }
            __n5230b0ab818c1e4beeb5a503().akxk(true);
        }

        /// <summary>
        /// Lazy read of the V dictionary inside RC. Its Content text becomes the cached
        /// highlightState.
        /// </summary>
        public NodeBase HighlightState()
        {
            if (highlightState == null)
            {
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                if (richContent.GetEntries().ContainsKey(new PdfName("V")))
                {
                    LabelItem label = new LabelItem(((richContent.GetEntries()[new PdfName("V")] as PropertyBag3).GetEntries()[new PdfName("Content")] as TextValue).acky());
                    highlightState = label;
                }
            }
            return highlightState;
        }

        /// <summary>
        /// Mirrors SetAppearance with the V key inside RC. The node is marked dirty only when a
        /// non-null value arrives.
        /// </summary>
        public void SetHighlightState(NodeBase value)
        {
            if (value != null)
            {
                highlightState = value;
                contentStyle = new ParagraphStyle(Context().GetOrCreateSpooler());
                PropertyBag3 properties = ResolveNode(GetProperties(), Resolver());
                properties.SetWrapped("RC", (ISource)contentStyle);
                PropertyBag3 richContent = Resolver().WriteObject(properties.GetValue("RC")) as PropertyBag3;
                richContent.SetWrapped("V", (ISource)highlightState);
                properties.SetEntry("RC", richContent);
                SetDirty2(true);
            }
        }

        internal DocumentView Context()
        {
            return context;
        }

        /// <summary>
        /// Turns the stored rectangle, measured upward from the page bottom, into a RectangleF
        /// measured down from the top. For a positive Y the page's MediaBox is consulted first,
        /// then its CropBox, then only its height. With no page, Y is just moved to the rectangle's
        /// far edge. A zero or negative Y takes the last branch instead, and that includes the
        /// empty rectangle ReadRectangle returns when it finds no rectangle.
        /// </summary>
        public System.Drawing.RectangleF Bounds()
        {
            var bounds = ReadRectangle(GetProperties(), Resolver());
            if ((bounds.Y > 0f))
            {
                // MediaBox may be stored inline or behind a reference. Both forms are reduced to
                // the four-number array before it is used.
                if (__nbd3c38190abe05eacd06bcb7() != null && __nbd3c38190abe05eacd06bcb7().GetDocumentNode().ContainsKey2("MediaBox"))
                {
                    ObjectArray2 box = null;
                    if ((__nbd3c38190abe05eacd06bcb7().GetDocumentNode().GetValue("MediaBox") is ObjectArray2))
                    {
                        box = __nbd3c38190abe05eacd06bcb7().GetDocumentNode().GetValue("MediaBox") as ObjectArray2;
                    }
                    else
                    {
                        box = (__nbd3c38190abe05eacd06bcb7().GetDocumentNode().GetValue("MediaBox") as ValueReference).GetValue() as ObjectArray2;
                    }
                    // The box origin is applied when it is offset from zero, or when the box width
                    // or height equals the page size. Otherwise only the page height is used.
                    // Example: box [0 0 612 792] on a 612 by 792 page, with Y 100 and height 20,
                    // leaves X unchanged and gives Y = 792 - (100 + 20) = 672.
                    if ((box[0] as NumericValue).FloatValue() > 0f || (box[1] as NumericValue).FloatValue() > 0f || (__nbd3c38190abe05eacd06bcb7().__n2233a72ebfd72adeb1235ea9().Width == (box[2] as NumericValue).FloatValue() || __nbd3c38190abe05eacd06bcb7().__n2233a72ebfd72adeb1235ea9().Height == (box[3] as NumericValue).FloatValue()))
                    {
                        bounds.X -= (box[0] as NumericValue).FloatValue();
                        bounds.Y = (box[3] as NumericValue).FloatValue() - (bounds.Y + bounds.Height);
                    }
                    else
                    {
                        // A box with a zero origin that matches neither page dimension falls back
                        // to measuring Y from the page height alone.
                        bounds.Y = __nbd3c38190abe05eacd06bcb7().__n2233a72ebfd72adeb1235ea9().Height - (bounds.Y + bounds.Height);
                    }
                }
                else if (__nbd3c38190abe05eacd06bcb7() != null && __nbd3c38190abe05eacd06bcb7().GetDocumentNode().ContainsKey2("CropBox"))
                {
                    // CropBox gets the same treatment as MediaBox, except that it is unwrapped
                    // through DocumentWriter2.UnwrapIndirect.
                    ObjectArray2 box = null;
                    if ((DocumentWriter2.UnwrapIndirect(__nbd3c38190abe05eacd06bcb7().GetDocumentNode().GetValue("CropBox")) is ObjectArray2))
                    {
                        box = DocumentWriter2.UnwrapIndirect(__nbd3c38190abe05eacd06bcb7().GetDocumentNode().GetValue("CropBox")) as ObjectArray2;
                    }
                    if ((box[0] as NumericValue).FloatValue() > 0f || (box[1] as NumericValue).FloatValue() > 0f || (__nbd3c38190abe05eacd06bcb7().__n2233a72ebfd72adeb1235ea9().Width == (box[2] as NumericValue).FloatValue() || __nbd3c38190abe05eacd06bcb7().__n2233a72ebfd72adeb1235ea9().Height == (box[3] as NumericValue).FloatValue()))
                    {
                        bounds.X -= (box[0] as NumericValue).FloatValue();
                        bounds.Y = (box[3] as NumericValue).FloatValue() - (bounds.Y + bounds.Height);
                    }
                    else
                    {
                        bounds.Y = __nbd3c38190abe05eacd06bcb7().__n2233a72ebfd72adeb1235ea9().Height - (bounds.Y + bounds.Height);
                    }
                }
                else if (__nbd3c38190abe05eacd06bcb7() != null)
                {
                    // A page with neither box still has a height, which is enough to flip the Y
                    // axis.
                    bounds.Y = __nbd3c38190abe05eacd06bcb7().__n2233a72ebfd72adeb1235ea9().Height - (bounds.Y + bounds.Height);
                }
                else
                {
                    // With no page there is no height to flip against, so Y is only moved to the
                    // rectangle's far edge.
                    bounds.Y = bounds.Y + bounds.Height;
                }
            }
            else
            {
                // For a non-positive Y the height is added and the sign is flipped. For example, Y
                // -80 with height 30 becomes 50, and an empty rectangle stays at 0.
                bounds.Y = -(bounds.Y + bounds.Height);
            }
            return bounds;
        }

        /// <summary>
        /// Reverses Bounds for the plain page-height case: a top-left rectangle becomes the array
        /// [left, bottom, right, top] in page units. Example: page height 792 and bounds (50, 672,
        /// 100, 20) give Rect [50, 100, 150, 120]. MediaBox and CropBox origins are not applied in
        /// this direction.
        /// </summary>
        public void SetBounds(System.Drawing.RectangleF bounds)
        {
            // RectangleF.Empty is rejected with an ArgumentNullException that carries an empty
            // message. Any other rectangle is accepted, even one with zero size but a non-zero
            // position.
            if (bounds == System.Drawing.RectangleF.Empty)
            {
                throw new System.ArgumentNullException("");
            }
            float pageHeight = __nbd3c38190abe05eacd06bcb7().__n2233a72ebfd72adeb1235ea9().Height;
            NumericValue[] coordinates = new NumericValue[]
            {
                new NumericValue(bounds.X),
                new NumericValue(pageHeight - (bounds.Y + bounds.Height)),
                new NumericValue(bounds.X + bounds.Width),
                new NumericValue(pageHeight - bounds.Y)
            };
            // Rect is written into the raw dictionary when that dictionary already holds a Rect,
            // and into the resolved node otherwise.
            PropertyBag3 properties = GetProperties();
            if (!(properties.ContainsKey2("Rect")))
            {
                properties = ResolveNode(GetProperties(), Resolver());
            }
            string key = "Rect";
            PdfObject2[] values = coordinates;
            properties.SetArray(key, values);
            SetDirty2(true);
        }

        public System.Drawing.PointF Location()
        {
            return Bounds().Location;
        }

        /// <summary>
        /// Keeps the current size. The position passes through both the Bounds conversion and the
        /// SetBounds conversion, so it is measured from the page top.
        /// </summary>
        public void SetLocation(System.Drawing.PointF location)
        {
            var current = Bounds();
            var bounds = new System.Drawing.RectangleF(location, current.Size);
            SetBounds(bounds);
        }

        public System.Drawing.SizeF Size()
        {
            return Bounds().Size;
        }

        /// <summary>
        /// Keeps the current top-left corner and writes a new Rect whose bottom moves by the change
        /// in height.
        /// </summary>
        public void SetSize(System.Drawing.SizeF size)
        {
            var current = Bounds();
            var bounds = new System.Drawing.RectangleF(current.Location, size);
            SetBounds(bounds);
        }

        /// <summary>
        /// Builds a new pen from the dictionary on every call. It does not return the cached
        /// outlinePen.
        /// </summary>
        internal Pen2 OutlineShape()
        {
            return CreateOutline();
        }

        public BorderStyle2 BorderStyle()
        {
            return ReadBorderStyle();
        }

        /// <summary>
        /// WriteBorderStyle changes the S entry only when BS already exists, but it records the
        /// style in the context page table in either case. UpdateOutlinePen then rebuilds
        /// outlinePen from the context.
        /// </summary>
        public void BorderStyleSetter(BorderStyle2 style)
        {
            WriteBorderStyle(style);
            UpdateOutlinePen();
        }

        /// <summary>
        /// Reads the C array of the IC dictionary through ToColor. The result is black when IC or C
        /// is missing.
        /// </summary>
        public DeviceColor BorderColor()
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            DeviceColor color = new DeviceColor(0, 0, 0);
            if (properties.ContainsKey2("IC"))
            {
                var interior = Resolver().WriteObject(properties.GetValue("IC")) as PropertyBag3;
                if (interior.ContainsKey2("C"))
                {
                    var components = interior.GetValue("C") as ObjectArray2;
                    color = ToColor(components);
                }
            }
            return color;
        }

        /// <summary>
        /// Stores the colour in three places, in this order: it flags the related object through
        /// akxk(true), records the colour as the context stroke colour that UpdateOutlinePen later
        /// reads, and writes it into IC and C through BuildBorder. The pen that BuildBorder returns
        /// is discarded here.
        /// </summary>
        public void WriteBorderColor(DeviceColor color)
        {
            __n5230b0ab818c1e4beeb5a503().akxk(true);
            context.KeyBindings().SetStrokeColor(color);
            BuildBorder(color);
        }

        internal float[] DashPattern()
        {
            return ReadDashPattern();
        }

        public int BorderWidth()
        {
            return ReadBorderWidth();
        }

        /// <summary>
        /// The context copy is updated before WriteBorderWidth runs. This order matters because
        /// WriteBorderWidth calls UpdateOutlinePen, which reads the width back from the context
        /// page table. The dictionary itself changes only when BS already exists.
        /// </summary>
        public void SetBorderWidth(int width)
        {
            Context().PageTable().ytl(width);
            WriteBorderWidth(width);
        }

        internal Paragraph2 TextLayout()
        {
            return ReadTextLayout();
        }

        internal CloneableNode BackgroundColor()
        {
            return ReadBackgroundColor();
        }

        /// <summary>
        /// Only a ColorStyle value is written. Any other CloneableNode is silently ignored by
        /// WriteBackgroundColor.
        /// </summary>
        internal void SetBackgroundColor(CloneableNode color)
        {
            WriteBackgroundColor(color);
        }

        internal CloneableNode ForegroundColor()
        {
            return ReadForegroundColor();
        }

        internal CloneableNode ShadowColor()
        {
            return ReadShadowColor();
        }

        /// <summary>
        /// Returns Font when it is set, and otherwise builds a fresh font on each call. The
        /// starting font depends on PdfDocument2.conformance: zero uses the document default font,
        /// and any other value uses an 8-point Courier system font. When DR is present, conformance
        /// zero runs the full ResolveFont lookup. Any other conformance only parses the size and
        /// makes a Courier font of that size.
        /// </summary>
        public MeasuredText Font2()
        {
            if (Font != null)
            {
                return Font;
            }
            var font = default(MeasuredText);
            if ((PdfDocument2.conformance == 0))
            {
                font = PdfDocument2.GetDefaultFont();
            }
            else
            {
                font = new PdfFont2(new System.Drawing.Font("Courier", 8f), 8f);
            }
            var appearanceText = default(TextValue);
            var properties = ResolveNode(GetProperties(), Resolver());
            if ((properties != null))
            {
                // The check accepts DR on either dictionary. The text is taken from the resolved
                // dictionary first, and from the raw properties when that lookup yields no text.
                if ((properties.ContainsKey2("DR") || GetProperties().ContainsKey2("DR")))
                {
                    appearanceText = Resolver().WriteObject(properties.GetValue("DR")) as TextValue;
                    if ((appearanceText == null))
                    {
                        appearanceText = Resolver().WriteObject(GetProperties().GetValue("DR")) as TextValue;
                    }
                    var size = default(float);
                    var resolved = default(bool);
                    var fontName = default(string);
                    if ((PdfDocument2.conformance == 0))
                    {
                        font = ResolveFont(appearanceText.acky(), out resolved, out fontName);
                    }
                    else
                    {
                        size = 0f;
                        ParseFontSize(appearanceText.acky(), out size);
                        if ((size > 0f))
                        {
                            font = new PdfFont2(new System.Drawing.Font("Courier", size), size);
                        }
                        resolved = true;
                    }
                    // An unresolved font name is replaced by Helvetica-Bold in the stored DR text,
                    // so a later call finds a standard font. The font returned by this call is
                    // still the default that ResolveFont produced. Replace changes every
                    // occurrence of the name within the string.
                    if ((!(resolved)))
                    {
                        var replacement = "Helvetica-Bold";
                        properties.SetEntry("DR", new TextValue(appearanceText.acky().Replace(fontName, replacement)));
                    }
                }
            }
            return font;
        }

        /// <summary>
        /// A null font throws. Passing the instance already held does nothing because of the
        /// reference check. Otherwise DR is rebuilt from the font family with ', Italic' removed,
        /// the base size, and the colour from Contents(). The font dictionary is then added under
        /// that family name to the DR resources of the related object, unless an entry with that
        /// name already exists there.
        /// </summary>
        public void SetFont(MeasuredText font)
        {
            if (font == null)
            {
                throw new System.ArgumentNullException("");
            }
            if ((!(object.ReferenceEquals(Font, font))))
            {
                Font = font;
                if ((__n5230b0ab818c1e4beeb5a503() != null))
                {
                    __n5230b0ab818c1e4beeb5a503().akxk(true);
                }
                var properties = ResolveNode(GetProperties(), Resolver());
                var style = new TextStyle3();
                style.SetFamily(Font.GetText().Replace(", Italic", string.Empty));
                style.SetSize(Font.GetBaseSize());
                style.SetColor(Contents());
                properties["DR"] = new TextValue(style.ToString());
                var fontResources = (__n5230b0ab818c1e4beeb5a503() != null) ? DocumentWriter2.UnwrapIndirect(__n5230b0ab818c1e4beeb5a503().__nb8f4731b74d6808b3730d0fc().GetValue("DR")) as PropertyBag3 : null;
                if ((fontResources != null))
                {
                    if ((!(fontResources.ContainsKey2(style.GetFamily()))))
                    {
                        var fontDictionary = ((ISource)Font).Provide() as PropertyBag3;
                        fontResources.GetEntries().Add(new PdfName(style.GetFamily()), new ValueReference(fontDictionary));
                    }
                }
            }
        }

        public int Rotation()
        {
            return GetPosition();
        }

        /// <summary>
        /// A negative value throws IndexOutOfRangeException. No upper bound is checked before
        /// SetPosition.
        /// </summary>
        public void SetRotation(int rotation)
        {
            if ((rotation < 0))
            {
                throw new System.IndexOutOfRangeException("");
            }
            SetPosition(rotation);
        }

        /// <summary>
        /// Returns the Kids array of the raw dictionary, or null when there is none.
        /// </summary>
        internal ObjectArray2 PathPoints()
        {
            return ReadKids();
        }

        public bool IsVisible()
        {
            return ReadIsVisible();
        }

        /// <summary>
        /// Refreshes the visibility field from the dictionary, so a later ApplyVisibility compares
        /// against the current state.
        /// </summary>
        public AnnotationVisibility Visibility()
        {
            visibility = ReadVisibility();
            return visibility;
        }

        /// <summary>
        /// The field is set first, because ApplyVisibility reads it as the target state.
        /// </summary>
        public void SetVisibility(AnnotationVisibility value)
        {
            visibility = value;
            ApplyVisibility();
        }

        /// <summary>
        /// Returns the integer R entry of the raw MK dictionary, or 0 when MK or R is missing.
        /// </summary>
        internal int Opacity()
        {
            return ReadRotationValue();
        }

        internal ShapeKind MarkerShape()
        {
            return ReadMarkerShape();
        }

        internal void SetMarkerShape(ShapeKind shape)
        {
            WriteMarkerShape(shape);
        }

        /// <summary>
        /// Decodes the integer F value into an AnnotationVisibility. Any value not listed keeps the
        /// Visible default. A dictionary without F reads as VisibleNotPrintable, which is why
        /// ApplyVisibility writes no F for that state. The method falls back to the raw properties
        /// when the resolved node is null.
        /// </summary>
        private AnnotationVisibility ReadVisibility()
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            var result = AnnotationVisibility.Visible;
            if ((properties == null))
            {
                properties = GetProperties();
            }
            if ((properties != null))
            {
                if ((properties.ContainsKey2("F")))
                {
                    switch ((Resolver().WriteObject(properties.GetValue("F")) as NumericValue).IntValue())
                    {
                        case 1:
                        case 3:
                        case 5:
                        case 4:
                            result = AnnotationVisibility.Visible;
                            break;
                        case 2:
                        case 6:
                            result = AnnotationVisibility.Hidden;
                            break;
                        case 36:
                            result = AnnotationVisibility.HiddenPrintable;
                            break;
                        case 0:
                            result = AnnotationVisibility.VisibleNotPrintable;
                            break;
                        default:
                            break;
                    }
                }
                else
                {
                    result = AnnotationVisibility.VisibleNotPrintable;
                }
            }
            return result;
        }

        /// <summary>
        /// Writes nothing when the state read from the dictionary already equals the target.
        /// Otherwise the old F is removed and replaced with 2 for Hidden, 36 for HiddenPrintable, 4
        /// for Visible, and nothing for VisibleNotPrintable. ReadVisibility decodes each of these
        /// back to the same state, so a set followed by a read gives the same value.
        /// </summary>
        private void ApplyVisibility()
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            if ((properties == null))
            {
                properties = GetProperties();
            }
            if ((properties != null))
            {
                var current = ReadVisibility();

                if (((current != visibility)))
                {
                    if ((properties.ContainsKey2("F")))
                    {
                        properties.Remove("F");
                    }
                    switch ((visibility))
                    {
                        case AnnotationVisibility.VisibleNotPrintable:
                            break;
                        case AnnotationVisibility.Hidden:
                            properties.GetEntries().Add(new PdfName("F"), new NumericValue(2));
                            properties.MarkDirty();
                            break;
                        case AnnotationVisibility.HiddenPrintable:
                            properties.GetEntries().Add(new PdfName("F"), new NumericValue(36));
                            properties.MarkDirty();
                            break;
                        // Making the annotation visible also removes H from the dictionary, and
                        // removes the Hidden key from the IF dictionary whether IF is stored
                        // behind a reference or inline. This way no hidden marker is left next to
                        // the new F.
                        case AnnotationVisibility.Visible:
                            properties.GetEntries().Add(new PdfName("F"), new NumericValue(4));
                            if ((properties.ContainsKey2("H")))
                            {
                                properties.Remove("H");
                            }
                            if ((properties.ContainsKey2("IF")))
                            {
                                var reference = properties.GetValue("IF") as ValueReference;
                                if ((reference != null))
                                {
                                    var referenced = reference.GetValue() as PropertyBag3;
                                    if ((referenced != null))
                                    {
                                        if ((referenced.ContainsKey2("Hidden")))
                                        {
                                            referenced.Remove("Hidden");
                                        }
                                    }
                                }
                                else
                                {
                                    var direct = properties.GetValue("IF") as PropertyBag3;
                                    if ((direct != null))
                                    {
                                        if ((direct.ContainsKey2("Hidden")))
                                        {
                                            direct.Remove("Hidden");
                                        }
                                    }
                                }
                            }
                            // When coming from Hidden, the node itself is marked dirty as well,
                            // not only the dictionary.
                            if ((current == AnnotationVisibility.Hidden))
                            {
                                SetDirty2(true);
                            }
                            properties.MarkDirty();
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Uses the proxy's values when a proxy is supplied, and otherwise snapshots this
        /// annotation through its getters.
        /// </summary>
        protected void CreateSnapshot(out PdfAnnotation.FromAnnotation snapshot, ElementProxy proxy)
        {
            if ((proxy != null))
            {
                snapshot = new PdfAnnotation.FromAnnotation(proxy);
                return;
            }
            snapshot = new PdfAnnotation.FromAnnotation(this);
        }

        /// <summary>
        /// Compares the lowercased S name with single letters. Any other name, an S that is not a
        /// name, or a missing S gives Solid.
        /// </summary>
        private BorderStyle2 ParseBorderStyle(PropertyBag3 borderDictionary)
        {
            var style = BorderStyle2.Solid;
            if (borderDictionary.ContainsKey2("S"))
            {
                var styleName = Resolver().WriteObject(borderDictionary.GetValue("S")) as PdfName;
                if (styleName != null)
                {
                    var name = styleName.GetName().ToLower();
                    switch (name)
                    {
                        case "d":
                            style = BorderStyle2.Dashed;
                            break;
                        case "b":
                            style = BorderStyle2.Beveled;
                            break;
                        case "i":
                            style = BorderStyle2.Inset;
                            break;
                        case "u":
                            style = BorderStyle2.Underline;
                            break;
                    }
                }
            }
            return style;
        }

        /// <summary>
        /// Does nothing when BS is missing, so a style cannot be added to an annotation that has no
        /// BS. The value returned by WriteObject is discarded, and BS is then read straight from
        /// the dictionary and cast to PropertyBag3 before S is set.
        /// </summary>
        private void WriteBorderStyle(BorderStyle2 style)
        {
            var styleName = string.Empty;
            var properties = ResolveNode(GetProperties(), Resolver());
            if (properties.ContainsKey2("BS"))
            {
                Resolver().WriteObject(properties.GetValue("BS"));
                switch (style)
                {
                    case BorderStyle2.Dashed:
                        styleName = "D";
                        break;
                    case BorderStyle2.Beveled:
                        styleName = "B";
                        break;
                    case BorderStyle2.Inset:
                        styleName = "I";
                        break;
                    case BorderStyle2.Underline:
                        styleName = "U";
                        break;
                    case BorderStyle2.Solid:
                        styleName = "S";
                        break;
                }
                (properties.GetValue("BS") as PropertyBag3)["S"] = new PdfName(styleName);
                Context().PageTable().ytl(style);
            }
        }

        /// <summary>
        /// Writes the colour's RGB components into IC and C, creating IC when it is absent, and
        /// returns a pen of that colour. The pen is scaled and dashed the same way as in
        /// CreateOutline. When the resolved dictionary is null, nothing is written and null is
        /// returned.
        /// </summary>
        internal Pen2 BuildBorder(DeviceColor color)
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            var pen = default(Pen2);
            if ((properties != null))
            {
                if ((properties.ContainsKey2("IC")))
                {
                    var interior = Resolver().WriteObject(properties.GetValue("IC")) as PropertyBag3;
                    var components = color.ToRgbComponents();
                    interior["C"] = components;
                    pen = new Pen2(ToColor(components));
                }
                else
                {
                    var interior = new PropertyBag3();
                    var components = color.ToRgbComponents();
                    interior["C"] = components;
                    pen = new Pen2(ToColor(components));
                    properties["IC"] = interior;
                }
            }
            // Style and width are read after IC has been written, so the pen reflects the current
            // BS entries.
            BorderStyle2 style = BorderStyle();
            int width = BorderWidth();
            if ((pen != null))
            {
                // The dash scale follows the border width. A dashed border uses the pattern stored
                // in BS when there is one, and otherwise a single value computed from the width.
                pen.DashScale((float)width);
                if ((style == BorderStyle2.Dashed))
                {
                    var pattern = DashPattern();
                    pen.DashStyle(DashKind.Custom);
                    if ((pattern != null))
                    {
                        pen.DashPattern(pattern);
                    }
                    else if ((width > 0))
                    {
                        pen.DashPattern(new float[]
                        {
                            3f / width
                        });
                    }
                }
            }
            return pen;
        }

        /// <summary>
        /// Uses the same IC handling as BuildBorder, but stores the components under Hidden instead
        /// of C and builds no pen. akxk(true) runs only when the resolved dictionary exists.
        /// </summary>
        internal void WriteBorderPath(DeviceColor color)
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            if ((properties != null))
            {
                if ((properties.ContainsKey2("IC")))
                {
                    var interior = Resolver().WriteObject(properties.GetValue("IC")) as PropertyBag3;
                    var components = color.ToRgbComponents();
                    interior["Hidden"] = components;
                }
                else
                {
                    var interior = new PropertyBag3();
                    var components = color.ToRgbComponents();
                    interior["Hidden"] = components;
                    properties["IC"] = interior;
                }
                __n5230b0ab818c1e4beeb5a503().akxk(true);
            }
        }

        /// <summary>
        /// Finds the rectangle array in order of priority. With AP, it uses the N entry of the
        /// resolved node. Without AP, it first tries the N entry of the resolved IF parent when
        /// that parent has AP and FT Btn, then the node's own N. The array is converted through
        /// GetBounds and the height is rounded to three decimals.
        /// </summary>
        private System.Drawing.RectangleF ReadRectangle(PropertyBag3 properties, DocumentWriter2 writer)
        {
            var parent = default(PropertyBag3);
            var rectangle = default(ObjectArray2);
            if (properties.ContainsKey2("AP"))
            {
                var appearanceDictionary = ResolveNode(properties, writer);
                if (appearanceDictionary.ContainsKey2("N"))
                {
                    rectangle = writer.WriteObject(appearanceDictionary.GetValue("N")) as ObjectArray2;
                }
            }
            else
            {
                if (properties.ContainsKey2("IF"))
                {
                    // IF is expected to be a reference here, and its target is treated as the
                    // parent dictionary.
                    parent = (properties.GetValue("IF") as ValueReference).GetValue() as PropertyBag3;
                    if (parent.ContainsKey2("AP"))
                    {
                        if (parent.ContainsKey2("FT") && (parent.GetValue("FT") as PdfName).GetName() == "Btn")
                        {
                            var parentAppearance = ResolveNode(parent, writer);
                            if (parentAppearance.ContainsKey2("N"))
                            {
                                rectangle = writer.WriteObject(parentAppearance.GetValue("N")) as ObjectArray2;
                            }
                        }
                    }
                }
                if ((rectangle == null))
                {
                    if ((properties.ContainsKey2("N")))
                    {
                        rectangle = writer.WriteObject(properties.GetValue("N")) as ObjectArray2;
                    }
                }
            }
            var bounds = default(System.Drawing.RectangleF);
            if ((rectangle != null))
            {
                bounds = rectangle.GetBounds();
                bounds.Height = (float)(Math.Round(bounds.Height, 3));
                // A negative second number is used as Y directly. Example: with second and fourth
                // numbers -50 and -80, Y becomes -50 and, because -50 > -80, is lowered by the
                // height.
                if (((DocumentWriter2.UnwrapIndirect(rectangle[1]) as NumericValue).FloatValue() < 0))
                {
                    bounds.Y = (DocumentWriter2.UnwrapIndirect(rectangle[1]) as NumericValue).FloatValue();
                    if (((DocumentWriter2.UnwrapIndirect(rectangle[1]) as NumericValue).FloatValue() > (DocumentWriter2.UnwrapIndirect(rectangle[3]) as NumericValue).FloatValue()))
                    {
                        bounds.Y = bounds.Y - bounds.Height;
                    }
                }
            }
            else
            {
                // When no rectangle is found, the result is RectangleF.Empty. Its Y of 0 sends
                // Bounds down its non-positive branch.
                bounds = System.Drawing.RectangleF.Empty;
            }
            return bounds;
        }

        /// <summary>
        /// Maps each HighlightMode to a one-letter name. A value outside the four cases returns
        /// null.
        /// </summary>
        private string HighlightModeName(HighlightMode mode)
        {
            string name = null;
            switch ((mode))
            {
                case HighlightMode.NoHighlighting:
                    name = "N";
                    break;
                case HighlightMode.Invert:
                    name = "I";
                    break;
                case HighlightMode.Outline:
                    name = "O";
                    break;
                case HighlightMode.Push:
                    name = "P";
                    break;
            }
            return name;
        }

        /// <summary>
        /// The number of components picks the colour model: 1 for gray, 3 for RGB, 4 for four
        /// components. Any other count returns DeviceColor.GetEmpty(). If any component lies in (0,
        /// 1], the floats go to the float constructor; otherwise each is truncated to a byte.
        /// Example: [0 0 1] takes the float path because its last value is 1, while [255 0 0] and
        /// [0 0 0] take the byte path.
        /// </summary>
        private DeviceColor ToColor(ObjectArray2 values)
        {
            var count = values.GetCount();
            var color = DeviceColor.GetEmpty();
            var components = new float[values.GetCount()];
            var index = 0;
            var length = values.GetCount();
            while (index < length)
            {
                // Each entry is resolved first, so components stored behind references are read as
                // numbers.
                var component = Resolver().WriteObject(values[index]) as NumericValue;
                components[index] = component.FloatValue();
                index++;
            }
            switch ((count))
            {
                case 1:
                    if ((components[0] > 0 && components[0] <= 1))
                    {
                        color = new DeviceColor(components[0]);
                    }
                    else
                    {
                        // The double cast truncates a gray value, for example 128.7 to 128, before
                        // the float constructor receives it.
                        color = new DeviceColor((float)(byte)components[0]);
                    }
                    break;
                case 3:
                    if ((components[0] > 0 && components[0] <= 1 || components[1] > 0 && components[1] <= 1 || components[2] > 0 && components[2] <= 1))
                    {
                        color = new DeviceColor(components[0], components[1], components[2]);
                    }
                    else
                    {
                        color = new DeviceColor((byte)components[0], (byte)components[1], (byte)components[2]);
                    }
                    break;
                case 4:
                    if ((components[0] > 0 && components[0] <= 1 || components[1] > 0 && components[1] <= 1 || components[2] > 0 && components[2] <= 1 || components[3] > 0 && components[3] <= 1))
                    {
                        color = new DeviceColor(components[0], components[1], components[2], components[3]);
                    }
                    else
                    {
                        color = new DeviceColor((byte)components[0], (byte)components[1], (byte)components[2], (byte)components[3]);
                    }
                    break;
            }
            return color;
        }

        /// <summary>
        /// Reads the text as a stack machine. Every token that is not an operator is pushed, and g,
        /// rg or k pops its operands and sets the colour, so the last colour operator in the text
        /// wins. rg values are scaled by 255 and truncated to bytes, while g and k values are
        /// passed on as floats. Example: '0 0 1 rg' pushes three operands, then pops 1 as blue
        /// (255), 0 as green and 0 as red. Null or empty text gives black.
        /// </summary>
        internal DeviceColor ParseColor(string appearanceText)
        {
            var color = new DeviceColor(0, 0, 0);
            if (string.IsNullOrEmpty(appearanceText))
            {
                color = new DeviceColor(0, 0, 0);
            }
            else
            {
                var reader = new SeekableStreamReader(new System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(appearanceText)));
                reader.SetPosition(0);
                var readNext = false;
                var operands = new System.Collections.Generic.Stack<string>();
                var token = reader.ReadToken();
                // A leading 'l' token is skipped: readNext makes the loop read the next token
                // before looking at it. Any other first token is handled as it is, without a
                // second read.
                if ((token == "l"))
                {
                    readNext = true;
                }
                while (!string.IsNullOrEmpty(token))
                {
                    if ((readNext))
                    {
                        token = reader.ReadToken();
                    }
                    readNext = true;
                    if ((token == "g"))
                    {
                        var operand = operands.Pop();
                        var gray = ParseFloat(operand);
                        color = new DeviceColor(gray);
                    }
                    else
                    {
                        if ((token == "rg"))
                        {
                            var operand = operands.Pop();
                            byte blue = (byte)(ParseFloat(operand) * 255);
                            operand = operands.Pop();
                            byte green = (byte)(ParseFloat(operand) * 255);
                            operand = operands.Pop();
                            byte red = (byte)(ParseFloat(operand) * 255);
                            color = new DeviceColor(red, green, blue);
                        }
                        else
                        {
                            if ((token == "k"))
                            {
                                var operand = operands.Pop();
                                var black = ParseFloat(operand);
                                operand = operands.Pop();
                                var yellow = ParseFloat(operand);
                                operand = operands.Pop();
                                var magenta = ParseFloat(operand);
                                operand = operands.Pop();
                                var cyan = ParseFloat(operand);
                                color = new DeviceColor(cyan, magenta, yellow, black);
                            }
                            else
                            {
                                operands.Push(token);
                            }
                        }
                    }
                    if ((string.IsNullOrEmpty(token)))
                    {
                        break;
                    }
                }
            }
            return color;
        }

        /// <summary>
        /// Parses with the invariant culture, so a '.' decimal separator works whatever the thread
        /// culture is. Text that is not a number makes double.Parse throw.
        /// </summary>
        private float ParseFloat(string text)
        {
            var value = double.Parse(text, System.Globalization.NumberStyles.Float, CultureInfo.InvariantCulture);
            return (float) value;
        }

        /// <summary>
        /// Starts from the document default font at the parsed size and refines it from the
        /// parent's DR resources, according to the Type of the entry named in the text: Font,
        /// TrueType or CIDFontType2. A name missing from the resources goes to CreateStandardFont,
        /// and resolved becomes false only when that also returns null. If the size is still zero
        /// at the end, it is taken from MeasureFontSize for a StandardFontMetrics result.
        /// </summary>
        private MeasuredText ResolveFont(string appearanceText, out bool resolved, out string fontName)
        {
            var fontResources = default(PropertyBag3);
            var baseFont = default(PdfName);
            var fontType = default(PdfName);
            var font = default(MeasuredText);
            var size = 0f;
            resolved = true;
            fontName = ParseFontSize(appearanceText, out size);
            font = new StandardFontMetrics((StandardFontMetrics)PdfDocument2.GetDefaultFont(), size);
            // The resources come from the parent's dictionary, not from this node. If the lookup
            // yields no dictionary or no entry for the name, control goes to the standard-name
            // path.
            fontResources = Resolver().WriteObject(Parent().__nb8f4731b74d6808b3730d0fc().GetValue("DR")) as PropertyBag3;
            if ((fontResources != null && fontName != null && fontResources.ContainsKey2(fontName)))
            {
                fontResources = Resolver().WriteObject(fontResources.GetValue(fontName)) as PropertyBag3;
                if ((fontResources != null && fontResources.ContainsKey2("Type")))
                {
                    fontType = Resolver().WriteObject(fontResources.GetValue("Type")) as PdfName;
                    if ((fontType.GetName() == "Font"))
                    {
                        // The Encoding entry is read as a name and used as the base font name from
                        // here on. Its suffix gives the style and its prefix the standard family.
                        baseFont = Resolver().WriteObject(fontResources.GetValue("Encoding")) as PdfName;
                        var fontStyle = ParseFontStyle(baseFont.GetName());
                        var otherName = default(string);
                        var standardFont = ParseStandardFont(baseFont.GetName(), out otherName);
                        // A null otherName means ParseStandardFont matched a standard family, so
                        // standard metrics are enough.
                        if ((otherName == null))
                        {
                            font = new StandardFontMetrics(standardFont, size, fontStyle);
                            if ((Parent().akxf() && !(isRefreshSuspended)))
                            {
                                font = ApplyEncoding(font, fontResources);
                            }
                        }
                        else
                        {
                            // A zero size with a non-standard name triggers a search for a size
                            // elsewhere. The CIDSet dictionary comes from this node, or else from
                            // the first entry of Kids only, because the loop breaks after the
                            // first kid in both branches.
                            if ((size == 0f && otherName != null && otherName != standardFont.ToString()))
                            {
                                var descriptor = new PropertyBag3();
                                if ((GetProperties().ContainsKey2("CIDSet")))
                                {
                                    descriptor = GetProperties().GetValue("CIDSet") as PropertyBag3;
                                }
                                else
                                {
                                    if ((GetProperties().ContainsKey2("Kids")))
                                    {
                                        foreach (object kid in (GetProperties().GetValue("Kids") as ObjectArray2))
                                        {
                                            var kidProperties = ((ValueReference)kid).GetValue() as PropertyBag3;
                                            if ((!(kidProperties.ContainsKey2("CIDSet"))))
                                            {
                                                break;
                                            }
                                            descriptor = kidProperties.GetValue("CIDSet") as PropertyBag3;
                                            break;
                                        }
                                    }
                                }
                                if ((descriptor != null && descriptor.ContainsKey2("Metadata")))
                                {
                                    // The Metadata stream is decoded through its filter chain,
                                    // read whole as ASCII, and searched for a number before Tf the
                                    // same way as a DR string.
                                    var stream = DocumentWriter2.UnwrapIndirect(descriptor.GetValue("Metadata")) as PdfStream2;
                                    if ((stream != null))
                                    {
                                        stream.ApplyFilterChain();
                                        var bytes = new byte[stream.GetStream().Length];
                                        stream.GetStream().Position = 0;
                                        stream.GetStream().Read(bytes, 0, (int)stream.GetStream().Length);
                                        var text = System.Text.Encoding.ASCII.GetString(bytes);
                                        ParseFontSize(text, out size);
                                    }
                                }
                            }
                            // If the size is still zero, MeasureFontSize is asked for one by
                            // family. In this class it returns 0, so only an override changes the
                            // outcome.
                            if ((size == 0f && otherName != null && otherName != standardFont.ToString()))
                            {
                                var metrics = font as StandardFontMetrics;
                                size = MeasureFontSize(metrics.GetFamily());
                                font = new StandardFontMetrics(metrics, size);
                            }
                            // Any non-regular style discards the result above and starts again
                            // from the default font with that style.
                            if ((fontStyle != FontStyle2.Regular))
                            {
                                font = new StandardFontMetrics((StandardFontMetrics)PdfDocument2.GetDefaultFont(), size, fontStyle);
                            }
                            if ((otherName != null && otherName != standardFont.ToString()))
                            {
                                font = ApplyEncoding(font, fontResources);
                            }
                            // A name containing '+' also gets a System.Drawing font of that name.
                            // It replaces the current font only when the current font's text
                            // already equals the name. Otherwise properties from
                            // CreateFontProperties are attached as the container.
                            if ((baseFont.GetName().Contains("+")))
                            {
                                var systemFont = new System.Drawing.Font(baseFont.GetName(), size, (FontStyle)fontStyle);
                                if ((font.GetText() == baseFont.GetName()))
                                {
                                    font = new PdfFont2(systemFont);
                                }
                                else
                                {
                                    var properties = CreateFontProperties(fontResources, size, baseFont);
                                    font.SetContainer(properties ?? font.GetContainer());
                                }
                            }
                            else
                            {
                                font.SetContainer(CreateFontProperties(fontResources, size, baseFont) ?? font.GetContainer());
                            }
                            // The resources dictionary becomes the font's link. ApplyEncoding
                            // writes into that link.
                            font.SetLink(fontResources);
                        }
                    }
                    else if (fontType.GetName() == "TrueType")
                    {
                        // The family comes from the Encoding name through NormalizeFontName, and
                        // the style through ParseFontStyle. A family that contains a standard-14
                        // enum name gets standard metrics. The loop has no break, so when several
                        // names match, the last match in enum order wins.
                        var encoding = Resolver().WriteObject(fontResources.GetValue("Encoding")) as PdfName;
                        var familyName = NormalizeFontName(encoding.GetName());
                        var trueTypeStyle = ParseFontStyle(encoding.GetName());
                        if (familyName != null && familyName != string.Empty)
                        {
                            var matched = false;
                            foreach (string name in Enum.GetNames(typeof(Standard14Font)))
                            {
                                if (familyName.Contains(name))
                                {
                                    font = new StandardFontMetrics((Standard14Font)Enum.Parse(typeof(Standard14Font), name, true), size, trueTypeStyle);
                                    matched = true;
                                }
                            }
                            // A family with no standard match is split into words to form a
                            // System.Drawing font family name.
                            if ((!(matched)))
                            {
                                try
                                {
                                    // Keeps the text before the first '#', drops the two
                                    // characters that follow it, and keeps the rest of the second
                                    // part. Anything after a second '#' is lost.
                                    if ((familyName.Contains("WinAnsiEncoding")))
                                    {
                                        var parts = familyName.Split('#');
                                        familyName = parts[0] + parts[1].Substring(2);
                                    }
                                    var text = familyName;
                                    var words = new string[]
                                    {
                                        string.Empty
                                    };
                                    var wordIndex = 0;
                                    var index = 0;
                                    // A new word starts at each uppercase letter or comma that
                                    // follows a character that is neither. Commas are never
                                    // copied. Example: 'TimesNewRoman' gives Times, New and Roman,
                                    // and 'Arial,Bold' gives Arial and Bold.
                                    while (index < text.Length)
                                    {
                                        var character = text.Substring(index, 1);
                                        if (("ABCDEFGHIJKLMNOPQRSTUVWXYZ,".Contains(character) && index > 0))
                                        {
                                            if ((!("ABCDEFGHIJKLMNOPQRSTUVWXYZ,".Contains(text[index - 1].ToString()))))
                                            {
                                                wordIndex++;
                                                // The array grows by one slot each time. The new
                                                // slot starts as null, and appending a character to
                                                // it yields that character.
                                                var grown = new string[wordIndex + 1];
                                                System.Array.Copy(words, 0, grown, 0, wordIndex);
                                                words = grown;
                                            }
                                        }
                                        if ((!(character.Contains(","))))
                                        {
                                            words[wordIndex] += character;
                                        }
                                        index++;
                                    }
                                    text = string.Empty;
                                    for (var wordPosition = 0; wordPosition < words.Length; wordPosition++)
                                    {
                                        var word = words[wordPosition];
                                        text += word + ",";
                                    }
                                    // Trim strips only whitespace, so the trailing comma stays.
                                    // 'TimesNewRoman' becomes 'Times,New,Roman,'.
                                    text = text.Trim();
                                    var systemFont = new System.Drawing.Font(text, size, (FontStyle)trueTypeStyle);
                                    // When Subtype is present, its text is the candidate value.
                                    // For a field with FT Btn and an Opt array, an option pair
                                    // whose first text equals that value swaps in the second text.
                                    // TextValue.acky on the final text chooses between the two
                                    // PdfFont2 constructors. A null value leaves the font
                                    // unchanged.
                                    if ((GetProperties().ContainsKey2("Subtype")))
                                    {
                                        var value = GetProperties().GetText("Subtype");
                                        var fieldType = GetProperties().GetValue("FT") as PdfName;
                                        if ((fieldType != null && fieldType.GetName().Equals("Btn")))
                                        {
                                            if ((GetProperties().ContainsKey2("Opt")))
                                            {
                                                var options = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue("Opt")) as ObjectArray2;
                                                if ((options != null))
                                                {
                                                    var optionIndex = 0;
                                                    while (optionIndex < options.GetCount())
                                                    {
                                                        var option = DocumentWriter2.UnwrapIndirect(options[optionIndex]) as ObjectArray2;
                                                        if ((option != null && option.GetCount() > 1))
                                                        {
                                                            var exportValue = DocumentWriter2.UnwrapIndirect(option[0]) as TextValue;
                                                            var displayValue = DocumentWriter2.UnwrapIndirect(option[1]) as TextValue;
                                                            if ((exportValue != null && displayValue != null && exportValue.acky() == value.acky()))
                                                            {
                                                                value = displayValue;
                                                                break;
                                                            }
                                                        }
                                                        optionIndex++;
                                                    }
                                                }
                                            }
                                        }
                                        if ((value != null))
                                        {
                                            if (TextValue.acky(value.acky()))
                                            {
                                                font = new PdfFont2(systemFont, true);
                                            }
                                            else
                                            {
                                                font = new PdfFont2(systemFont);
                                            }
                                        }
                                    }
                                    else
                                    {
                                        font = new PdfFont2(systemFont);
                                    }
                                }
                                catch (System.ArgumentException)
                                {
                                    font = new StandardFontMetrics((StandardFontMetrics)PdfDocument2.GetDefaultFont(), size, trueTypeStyle);
                                }
                            }
                        }
                        else if ((trueTypeStyle != FontStyle2.Regular))
                        {
                            font = new StandardFontMetrics((StandardFontMetrics)PdfDocument2.GetDefaultFont(), size, trueTypeStyle);
                        }
                        // BaseFont is read without resolving. Properties built from the Encoding
                        // name are attached only when the font's text differs from it.
                        var baseFontName = fontResources.GetValue("BaseFont") as PdfName;
                        if ((baseFontName != null && font.GetText() != baseFontName.GetName()))
                        {
                            font.SetContainer(CreateFontProperties(fontResources, size, encoding) ?? font.GetContainer());
                        }
                    }
                    else if ((fontType.GetName() == "CIDFontType2"))
                    {
                        var descendant = default(PropertyBag3);
                        var descriptorReference = default(ValueReference);
                        var descriptor = default(PropertyBag3);
                        var ordering = default(PdfName);
                        // Follows CIDSystemInfo[0], then Registry, then Ordering. Every step is
                        // optional, and the chain stops quietly at the first missing link, leaving
                        // the font as the default.
                        var descendants = Resolver().WriteObject(fontResources.GetValue("CIDSystemInfo")) as ObjectArray2;
                        if ((descendants != null && descendants.GetCount() > 0))
                        {
                            descendant = (descendants[0] as ValueReference).GetValue() as PropertyBag3;
                        }
                        if ((descendant != null))
                        {
                            descriptorReference = descendant.GetValue("Registry") as ValueReference;
                        }
                        if ((descriptorReference != null))
                        {
                            descriptor = descriptorReference.GetValue() as PropertyBag3;
                        }
                        if ((descriptor != null))
                        {
                            ordering = descriptor.GetValue("Ordering") as PdfName;
                        }
                        if ((ordering != null))
                        {
                            var properties = CreateFontProperties(descendant, size, ordering);
                            // Removes everything up to and including the first '+'. Without a '+',
                            // IndexOf returns -1 and Substring(0) keeps the whole name. Example:
                            // 'ABCDEF+Arial-Bold' becomes 'Arial-Bold' and then 'Arial' at the
                            // hyphen. Its style stays Regular because the Bold and Italic tests
                            // sit in the else branches.
                            var familyName = ordering.GetName().Substring(ordering.GetName().IndexOf('+') + 1);
                            var style = FontStyle.Regular;
                            if ((familyName.Contains("-")))
                            {
                                familyName = familyName.Remove(familyName.IndexOf("-"));
                            }
                            else if ((familyName.Contains("Bold")))
                            {
                                style = FontStyle.Bold;
                            }
                            else if ((familyName.Contains("Italic")))
                            {
                                style = FontStyle.Italic;
                            }
                            // BoldItalic is tested after the chain and overrides any style the
                            // chain chose.
                            if ((familyName.Contains("BoldItalic")))
                            {
                                style = FontStyle.Bold | FontStyle.Italic;
                            }
                            if ((familyName.Contains("Type1")))
                            {
                                familyName = familyName.Remove(familyName.IndexOf("Type1"));
                            }
                            if ((familyName.Contains("MT")))
                            {
                                familyName = familyName.Remove(familyName.IndexOf("MT"));
                            }
                            // Maps the cleaned name to an installed family whose name, with ',
                            // Italic' removed, is equal to it, so the exact installed family name
                            // is passed to System.Drawing.
                            foreach (FontFamily family in FontFamily.Families)
                            {
                                var plainName = family.Name.Replace(", Italic", string.Empty);
                                if ((familyName.Equals(plainName)))
                                {
                                    familyName = family.Name;
                                    break;
                                }
                            }
                            // With a zero size the font from earlier steps is kept, and only its
                            // container is swapped below.
                            if ((size != 0f))
                            {
                                font = new PdfFont2(new System.Drawing.Font(familyName, size, style), true);
                            }
                            {
                                var cursor = font.GetContainer().GetContainer();
                                font.SetContainer(properties);
                                font.GetContainer().SetContainer(cursor);
                            }
                        }
                    }
                }
            }
            else
            {
                // A name that is not in the resources gets a second chance through the standard-14
                // table. Only a miss there clears resolved.
                var standardFont = CreateStandardFont(fontName, size);
                if ((standardFont != null))
                {
                    font = standardFont;
                }
                else
                {
                    resolved = false;
                }
            }
            // A final zero size is replaced through MeasureFontSize, but only when the result is
            // StandardFontMetrics. isFontResolved is set in either case.
            if ((size == 0f))
            {
                var metrics = font as StandardFontMetrics;
                if ((metrics != null))
                {
                    size = MeasureFontSize(metrics.GetFamily());
                    metrics.SetBaseSize(size);
                }
                isFontResolved = true;
            }
            return font;
        }

        /// <summary>
        /// Returns the token just before the number that precedes Tf, and puts that number in size.
        /// Example: tokens 'Helv 12 Tf' give name 'Helv' and size 12. Without Tf, size stays 0 and
        /// the second-to-last token is returned. A single token returns null. Null text throws on
        /// the first Contains call.
        /// </summary>
        internal string ParseFontSize(string appearanceText, out float size)
        {
            if ((appearanceText.Contains("/")))
            {
                // Every '/' is preceded by a backslash before the text is handed to the tokenizer.
                var builder = new System.Text.StringBuilder(appearanceText);
                builder.Replace("/", "\\/");
                appearanceText = builder.ToString();
            }

            var reader = new SeekableStreamReader(new System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(appearanceText)));
            reader.SetPosition(0);
            var current = reader.ReadToken();
            var next = reader.ReadToken();
            var fontName = null as string;
            size = 0;
            while (!string.IsNullOrEmpty(next))
            {
                fontName = current;
                current = next;
                next = reader.ReadToken();
                if ((next == "Tf"))
                {
                    size = (float) double.Parse(current, System.Globalization.NumberStyles.Float, CultureInfo.InvariantCulture);
                    break;
                }
            }
            return fontName;
        }

        /// <summary>
        /// Copies width bounds from the Widths dictionary. Example: Last 255 and First 32 give
        /// leftSpacingUnits 255, rightSpacingUnits 32 and lineHeight 223. Without Widths, an empty
        /// FontProperties2 is returned, so the result is never null.
        /// </summary>
        private FontProperties2 CreateFontProperties(PropertyBag3 fontDictionary, float size, PdfName name)
        {
            var properties = new FontProperties2();
            if (fontDictionary.ContainsKey2("Widths"))
            {
                var widths = default(PropertyBag3);
                var reference = fontDictionary.GetValue("Widths") as ValueReference;
                if ((reference != null))
                {
                    widths = reference.GetValue() as PropertyBag3;
                }
                else
                {
                    widths = fontDictionary.GetValue("Widths") as PropertyBag3;
                }
                properties.leftSpacingUnits = ((widths.GetValue("Last") as NumericValue)).IntValue();
                properties.rightSpacingUnits = ((widths.GetValue("First") as NumericValue)).IntValue();
                properties.fontSize = size;
                properties.lineHeight = properties.leftSpacingUnits - properties.rightSpacingUnits;
                properties.fontStyleName = name.GetName();
                var values = default(ObjectArray2);
                // FontDescriptor is read as an array of integers, and its values become the
                // container's IntSequence. In the reference case the value is wrapped in a new
                // ValueReference and unwrapped twice to reach the array.
                if ((fontDictionary.ContainsKey2("FontDescriptor")))
                {
                    if ((fontDictionary.GetValue("FontDescriptor") is ValueReference))
                    {
                        var wrapper = new ValueReference(fontDictionary.GetValue("FontDescriptor"));
                        values = (wrapper.GetValue() as ValueReference).GetValue() as ObjectArray2;
                        var numbers = new int[values.GetCount()];
                        for (var index = 0; index < values.GetCount(); index++)
                        {
                            numbers[index] = (values[index] as NumericValue).IntValue();
                        }
                        properties.SetContainer(new IntSequence(numbers));
                    }
                    else
                    {
                        values = fontDictionary.GetValue("FontDescriptor") as ObjectArray2;
                        var numbers = new int[values.GetCount()];
                        for (var index = 0; index < values.GetCount(); index++)
                        {
                            numbers[index] = (values[index] as NumericValue).IntValue();
                        }
                        properties.SetContainer(new IntSequence(numbers));
                    }
                }
                properties.fontName = name.GetName();
            }
            return properties;
        }

        /// <summary>
        /// Matches the name exactly and with case sensitivity against fourteen standard names. Any
        /// other name, including null, returns null, which ResolveFont treats as unresolved.
        /// </summary>
        private MeasuredText CreateStandardFont(string fontName, float size)
        {
            var font = default(MeasuredText);
            switch (fontName)
            {
                case "Courier-BoldOblique":
                    font = new StandardFontMetrics(Standard14Font.Courier, size, FontStyle2.Bold | FontStyle2.Italic);
                    break;
                case "Courier-Bold":
                    font = new StandardFontMetrics(Standard14Font.Courier, size, FontStyle2.Bold);
                    break;
                case "Courier-Oblique":
                    font = new StandardFontMetrics(Standard14Font.Courier, size, FontStyle2.Italic);
                    break;
                case "Courier":
                    font = new StandardFontMetrics(Standard14Font.Courier, size, FontStyle2.Regular);
                    break;
                case "Helvetica-BoldOblique":
                    font = new StandardFontMetrics(Standard14Font.Helvetica, size, FontStyle2.Bold | FontStyle2.Italic);
                    break;
                case "Helvetica-Bold":
                    font = new StandardFontMetrics(Standard14Font.Helvetica, size, FontStyle2.Bold);
                    break;
                case "Helvetica-Oblique":
                    font = new StandardFontMetrics(Standard14Font.Helvetica, size, FontStyle2.Italic);
                    break;
                case "Helvetica":
                    font = new StandardFontMetrics(Standard14Font.Helvetica, size, FontStyle2.Regular);
                    break;
                case "Symbol":
                    font = new StandardFontMetrics(Standard14Font.Symbol, size);
                    break;
                case "Times-BoldOblique":
                    font = new StandardFontMetrics(Standard14Font.TimesRoman, size, FontStyle2.Bold | FontStyle2.Italic);
                    break;
                case "Times-Bold":
                    font = new StandardFontMetrics(Standard14Font.TimesRoman, size, FontStyle2.Bold);
                    break;
                case "Times-Italic":
                    font = new StandardFontMetrics(Standard14Font.TimesRoman, size, FontStyle2.Italic);
                    break;
                case "Times-Roman":
                    font = new StandardFontMetrics(Standard14Font.TimesRoman, size, FontStyle2.Regular);
                    break;
                case "ZapfDingbats":
                    font = new StandardFontMetrics(Standard14Font.ZapfDingbats, size);
                    break;
            }
            return font;
        }

        /// <summary>
        /// Takes the text after the first comma, or after the first hyphen when there is no comma.
        /// It switches on the suffix length first and then compares the exact text. Example:
        /// 'Arial,BoldItalic' gives Bold and Italic, and 'Arial-Bold' gives Bold. Unmatched
        /// suffixes, and names with neither separator, give Regular.
        /// </summary>
        private FontStyle2 ParseFontStyle(string fontName)
        {
            var index = fontName.IndexOf(",");
            if ((index < 0))
            {
                index = fontName.IndexOf("-");
            }
            var style = FontStyle2.Regular;
            if ((index >= 0))
            {
                var suffix = fontName.Substring(index + 1, fontName.Length - index - 1);
                if ((suffix != null))
                {
                    switch (suffix.Length)
                    {
                        case 6:
                            switch (suffix[0])
                            {
                                case 'B':
                                    if ((suffix == "Bold"))
                                    {
                                        style = FontStyle2.Bold;
                                    }
                                    break;
                                case 'I':
                                    if ((suffix == "Italic"))
                                    {
                                        style = FontStyle2.Italic;
                                    }
                                    break;
                            }
                            break;
                        case 7:
                            if ((suffix == "Regular"))
                            {
                                style = FontStyle2.Regular;
                            }
                            break;
                        case 8:
                            if ((suffix == "Standard"))
                            {
                                style = FontStyle2.Italic;
                            }
                            break;
                        case 2:
                            if ((suffix == "MT"))
                            {
                                style = FontStyle2.Italic;
                            }
                            break;
                        case 4:
                            if ((suffix == "Bold"))
                            {
                                style = FontStyle2.Bold;
                            }
                            break;
                        case 10:
                            if ((suffix == "BoldItalic"))
                            {
                                style = FontStyle2.Bold | FontStyle2.Italic;
                            }
                            break;
                        case 11:
                            if ((suffix == "BoldOblique" || suffix == "MTExtraBold"))
                            {
                                style = FontStyle2.Bold | FontStyle2.Italic;
                            }
                            break;
                        case 12:
                            if ((suffix == "MTExtraBold"))
                            {
                                style = FontStyle2.Bold | FontStyle2.Italic;
                            }
                            break;
                    }
                }
            }
            return style;
        }

        /// <summary>
        /// Names with none of the four markers return the part before the first hyphen. Otherwise
        /// the checks run in order: a comma returns the part before it, an exact installed family
        /// name is returned as it is, then 'MT' or 'Bold' is removed. Example: 'Arial,Bold' gives
        /// 'Arial', and 'Arial-BoldMT' gives 'Arial-Bold' when no installed family matches.
        /// </summary>
        internal string NormalizeFontName(string fontName)
        {
            if ((fontName.Contains("WinAnsiEncoding") || fontName.Contains("-") || fontName.Contains("MT") || fontName.Contains(",")))
            {
                var candidate = fontName;
                if ((fontName.Contains("WinAnsiEncoding")))
                {
                    // Only the candidate used for the installed-family comparison gets spaces in
                    // place of hyphens. The values returned later still come from fontName.
                    candidate = fontName.Replace('-', ' ');
                }
                if ((fontName.Contains(",")))
                {
                    return (fontName.Split(','))[0];
                }
                foreach (FontFamily family in FontFamily.Families)
                {
                    var familyName = family.Name;
                    if ((candidate == familyName))
                    {
                        return familyName;
                    }
                }
                if ((fontName.Contains("MT")))
                {
                    return fontName.Replace("MT", string.Empty);
                }
                if ((fontName.Contains("Bold") && !(fontName.Contains("WinAnsiEncoding"))))
                {
                    return fontName.Replace("Bold", string.Empty);
                }
            }
            return fontName.Split('-')[0];
        }

        /// <summary>
        /// Strips everything after a comma, then looks for a standard-14 enum name that contains
        /// the remainder. On a match it returns that family and sets otherName to null, which
        /// signals a standard font to the caller. Symbol returns TimesRoman with a null otherName.
        /// A non-null otherName means no match, and Helvetica is returned.
        /// </summary>
        private Standard14Font ParseStandardFont(string fontName, out string otherName)
        {
            var index = fontName.IndexOf(",");
            var standardFont = Standard14Font.Helvetica;
            otherName = fontName;
            if ((index >= 0))
            {
                otherName = fontName.Substring(0, index);
            }
            if ((otherName == "Symbol"))
            {
                standardFont = Standard14Font.TimesRoman;
                otherName = null;
            }
            else
            {
                foreach (string name in Enum.GetNames(typeof(Standard14Font)))
                {
                    if ((name.Contains(otherName)))
                    {
                        standardFont = (Standard14Font) Enum.Parse(typeof(Standard14Font), name, true);
                        otherName = null;
                        break;
                    }
                }
            }
            return standardFont;
        }

        /// <summary>
        /// Reads the BG array of MK through ToColor. When MK or BG is missing, the colour keeps its
        /// default value.
        /// </summary>
        internal DeviceColor InteriorColor()
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            var color = default(DeviceColor);
            if ((properties.ContainsKey2("MK")))
            {
                var characteristics = Resolver().WriteObject(properties.GetValue("MK")) as PropertyBag3;
                if ((characteristics.ContainsKey2("BG")))
                {
                    var components = characteristics.GetValue("BG") as ObjectArray2;
                    color = ToColor(components);
                }
            }
            return color;
        }

        /// <summary>
        /// Uses the BS dictionary through ParseBorderStyle. Without BS the style is Solid.
        /// </summary>
        private BorderStyle2 ReadBorderStyle()
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            var style = BorderStyle2.Solid;
            if ((properties.ContainsKey2("BS")))
            {
                var borderDictionary = Resolver().WriteObject(properties.GetValue("BS")) as PropertyBag3;
                style = ParseBorderStyle(borderDictionary);
            }
            return style;
        }

        /// <summary>
        /// Returns null unless the style is Dashed and BS is present. BS is read as an array: with
        /// two entries both are used, and with any other count only the first is used. Each value
        /// is truncated to an integer before it is stored as a float.
        /// </summary>
        private float[] ReadDashPattern()
        {
            var pattern = default(ObjectArray2);
            var result = default(float[]);
            if ((BorderStyle() == BorderStyle2.Dashed))
            {
                var properties = ResolveNode(GetProperties(), Resolver());
                if ((properties.ContainsKey2("BS")))
                {
                    pattern = Resolver().WriteObject(properties.GetValue("BS")) as ObjectArray2;
                    if ((pattern == null))
                    {
                        return result;
                    }
                    if ((pattern.GetCount() == 2))
                    {
                        result = new float[2];
                        var value = pattern[0] as NumericValue;
                        result[0] = value.IntValue();
                        value = pattern[1] as NumericValue;
                        result[1] = value.IntValue();
                    }
                    else
                    {
                        result = new float[1];
                        var value = pattern[0] as NumericValue;
                        result[0] = value.IntValue();
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// With BS present, the width defaults to 1 and W overrides it. Without BS the width is 0,
        /// except for FT Sig, which gets 1.
        /// </summary>
        private int ReadBorderWidth()
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            var width = 0;
            var fieldType = Resolver().WriteObject(properties.GetValue("FT")) as PdfName;
            if ((properties.ContainsKey2("BS")))
            {
                width = 1;
                var borderDictionary = Resolver().WriteObject(properties.GetValue("BS")) as PropertyBag3;
                var widthValue = Resolver().WriteObject(borderDictionary.GetValue("W")) as NumericValue;
                if ((widthValue != null))
                {
                    width = widthValue.IntValue();
                }
            }
            else
            {
                if ((fieldType != null && fieldType.GetName() == "Sig"))
                {
                    width = 1;
                }
            }
            return width;
        }

        /// <summary>
        /// Writes W only into an existing BS. The outline pen is rebuilt afterwards from the
        /// context, not from this dictionary.
        /// </summary>
        private void WriteBorderWidth(int width)
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            if ((properties.ContainsKey2("BS")))
            {
                (properties.GetValue("BS") as PropertyBag3)["W"] = new NumericValue(width);
                UpdateOutlinePen();
            }
        }

        /// <summary>
        /// Vertical alignment is first set to Middle and then overwritten by a test of bit 4096 of
        /// GetExportFlags(): set gives 0, clear gives 1. Ff from the resolved or raw dictionary, as
        /// int or long, is cast to TextAlignment. A dirty node, or a parent whose akxd() is true,
        /// makes the layout bold.
        /// </summary>
        private Paragraph2 ReadTextLayout()
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            var layout = new Paragraph2();
            layout.icv(VerticalAlignment.Middle);
            layout.icv((VerticalAlignment)((((int)GetExportFlags() & 4096) > 0) ? 0 : 1));
            var flags = default(NumericValue);
            if ((properties != null && properties.ContainsKey2("Ff")))
            {
                flags = Resolver().WriteObject(properties.GetValue("Ff")) as NumericValue;
            }
            else if ((GetProperties().ContainsKey2("Ff")))
            {
                flags = Resolver().WriteObject(GetProperties().GetValue("Ff")) as NumericValue;
            }
            if ((flags != null))
            {
                if ((flags.IsIntValue() || flags.IsLongValue()))
                {
                    if ((flags.IsIntValue()))
                    {
                        layout.icv((TextAlignment)flags.IntValue());
                    }
                    else
                    {
                        layout.icv((TextAlignment)(int)flags.LongValue());
                    }
                }
            }
            if ((IsDirty() || (Parent() != null && Parent().akxd())))
            {
                layout.SetBold(true);
            }
            return layout;
        }

        /// <summary>
        /// Reads the BC array of MK into a ColorStyle. The result is null when MK, BC or a
        /// resolvable array is missing.
        /// </summary>
        private CloneableNode ReadBackgroundColor()
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            var result = default(CloneableNode);
            if ((properties != null))
            {
                if ((properties.ContainsKey2("MK")))
                {
                    var characteristics = Resolver().WriteObject(properties.GetValue("MK")) as PropertyBag3;
                    if ((characteristics.ContainsKey2("BC")))
                    {
                        var components = Resolver().WriteObject(characteristics.GetValue("BC")) as ObjectArray2;
                        if ((components != null))
                        {
                            result = new ColorStyle(ToColor(components));
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Only a ColorStyle is written. MK is created when it is absent, and BC receives the
        /// colour's RGB components.
        /// </summary>
        private void WriteBackgroundColor(CloneableNode color)
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            var characteristics = default(PropertyBag3);
            if ((properties != null))
            {
                if (color is ColorStyle)
                {
                    if ((properties.ContainsKey2("MK")))
                    {
                        characteristics = Resolver().WriteObject(properties.GetValue("MK")) as PropertyBag3;
                    }
                    else
                    {
                        characteristics = new PropertyBag3();
                        properties["MK"] = characteristics;
                    }
                    var components = (color as ColorStyle).GetColor().ToRgbComponents();
                    characteristics["BC"] = components;
                }
            }
        }

        /// <summary>
        /// Copies the Encoding dictionary of the resources, whether stored directly or behind a
        /// reference, into the font's link dictionary, replacing any earlier entry. An Encoding
        /// that is a plain name leaves the link unchanged.
        /// </summary>
        private MeasuredText ApplyEncoding(MeasuredText font, PropertyBag3 fontResources)
        {
            var link = font.GetLink() as PropertyBag3;
            if ((fontResources.GetEntries().ContainsKey(new PdfName("Encoding"))))
            {
                var key = new PdfName("Encoding");
                var reference = fontResources.GetEntries()[new PdfName("Encoding")] as ValueReference;
                if ((reference != null))
                {
                    var encoding = reference.GetValue() as PropertyBag3;
                    if ((encoding != null))
                    {
                        if (link.GetEntries().ContainsKey(new PdfName("Encoding")))
                        {
                            link.GetEntries().Remove(new PdfName("Encoding"));
                        }
                        link.GetEntries().Add(key, encoding);
                    }
                }
                else
                {
                    var encoding = fontResources.GetEntries()[new PdfName("Encoding")] as PropertyBag3;
                    if ((encoding != null))
                    {
                        if (link.GetEntries().ContainsKey(new PdfName("Encoding")))
                        {
                            link.GetEntries().Remove(new PdfName("Encoding"));
                        }
                        link.GetEntries().Add(key, encoding);
                    }
                }
            }
            return font;
        }

        /// <summary>
        /// Parses the DA text with ParseColor. The result is black when DA is absent.
        /// </summary>
        private CloneableNode ReadForegroundColor()
        {
            CloneableNode color = ColorBrushCache.GetBlack();
            var properties = ResolveNode(GetProperties(), Resolver());
            if ((properties != null))
            {
                if ((properties.ContainsKey2("DA")))
                {
                    var appearanceText = Resolver().WriteObject(properties.GetValue("DA")) as TextValue;
                    color = new ColorStyle(ParseColor(appearanceText.acky()));
                }
            }
            return color;
        }

        /// <summary>
        /// Darkens the background colour by 64 per channel, stopping at 0, but only when DA is
        /// present. Otherwise the result is white. Example: background (200, 30, 100) gives (136,
        /// 0, 36). With no background, white (255, 255, 255) gives (191, 191, 191).
        /// </summary>
        private CloneableNode ReadShadowColor()
        {
            CloneableNode shadow = ColorBrushCache.GetWhite();
            var properties = ResolveNode(GetProperties(), Resolver());
            if ((properties != null))
            {
                if ((properties.ContainsKey2("DA")))
                {
                    Resolver().WriteObject(properties.GetValue("DA"));
                    var color = new DeviceColor(255, 255, 255);
                    var background = BackgroundColor() as ColorStyle;
                    if ((background != null))
                    {
                        color = background.GetColor();
                    }
                    var red = ((color.GetRedByte() - 64 >= 0) ? color.GetRedByte() - 64 : 0);
                    color.SetRedByte((byte) red);
                    var green = ((color.GetGreenByte() - 64 >= 0) ? color.GetGreenByte() - 64 : 0);
                    color.SetGreenByte((byte) green);
                    var blue = ((color.GetBlueByte() - 64 >= 0) ? color.GetBlueByte() - 64 : 0);
                    color.SetBlueByte((byte) blue);
                    shadow = new ColorStyle(color);
                }
            }
            return shadow;
        }

        internal override void Initialize()
        {
        }

        internal override ElementProxy CreateAttribute(PropertyBag3 properties)
        {
            return null;
        }

        /// <summary>
        /// After the base load, a background colour that exists but is empty causes IC to be set
        /// with C = [1 1 1].
        /// </summary>
        internal override void OnLoaded()
        {
            base.OnLoaded();
            var background = BackgroundColor() as ColorStyle;
            if ((background != null && background.GetColor().IsEmpty()))
            {
                var properties = ResolveNode(GetProperties(), Resolver());
                var interior = new PropertyBag3();
                var components = new ObjectArray2(new[] { 1f, 1f, 1f });
                interior.SetEntry("C", components);
                properties.SetEntry("IC", interior);
            }
        }

        /// <summary>
        /// The size used when the appearance text gives zero. This class returns 0, so subclasses
        /// must override it to supply a size.
        /// </summary>
        internal virtual float MeasureFontSize(Standard14Font font)
        {
            return 0;
        }

        /// <summary>
        /// Builds a pen from IC and C, falling back to the raw dictionary when the resolved one is
        /// null. The border width and style are then applied exactly as in BuildBorder. Without IC
        /// or C the result is null.
        /// </summary>
        internal Pen2 CreateOutline()
        {
            var pen = default(Pen2);
            var properties = ResolveNode(GetProperties(), Resolver());
            pen = null;
            if (properties == null)
            {
                properties = GetProperties();
            }
            if ((properties != null && properties.ContainsKey2("IC")))
            {
                var interior = Resolver().WriteObject(properties.GetValue("IC")) as PropertyBag3;
                if ((interior.ContainsKey2("C")))
                {
                    var components = Resolver().WriteObject(interior.GetValue("C")) as ObjectArray2;
                    pen = new Pen2(ToColor(components));
                }
            }
            var style = BorderStyle();
            int width = BorderWidth();
            if ((pen != null))
            {
                pen.DashScale((float)width);
                if ((style == BorderStyle2.Dashed))
                {
                    var pattern = DashPattern();
                    pen.DashStyle(DashKind.Custom);
                    if ((pattern != null))
                    {
                        pen.DashPattern(pattern);
                    }
                    else if ((width > 0))
                    {
                        pen.DashPattern(new float[] { 3f / width });
                    }
                }
            }
            return pen;
        }

        private ObjectArray2 ReadKids()
        {
            var kids = default(ObjectArray2);
            if ((GetProperties().ContainsKey2("Kids")))
            {
                kids = Resolver().WriteObject(GetProperties().GetValue("Kids")) as ObjectArray2;
            }
            return kids;
        }

        /// <summary>
        /// Only an F value of exactly 2 gives false. Any other flag value, or no F at all, gives
        /// true.
        /// </summary>
        private bool ReadIsVisible()
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            if ((properties == null))
            {
                properties = GetProperties();
            }
            if ((properties != null))
            {
                if ((properties.ContainsKey2("F")))
                {
                    if (((Resolver().WriteObject(properties.GetValue("F")) as NumericValue).IntValue() == 2))
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Builds outlinePen purely from the context, not from the dictionary, so callers must
        /// update the context first. Example: width 2 with a Dashed style in the page table gives
        /// the custom pattern [1.5].
        /// </summary>
        private void UpdateOutlinePen()
        {
            float width = context.PageTable().ytl();
            outlinePen = new Pen2(context.KeyBindings().GetStrokeColor(), width);
            if ((Context().PageTable().ytm() == BorderStyle2.Dashed))
            {
                outlinePen.DashStyle(DashKind.Custom);
                outlinePen.DashPattern(new float[] { 3f / width });
            }
        }

        /// <summary>
        /// Runs only when both a parent and an explicit Font exist. The font is registered with the
        /// parent's resource object, which returns the key name used for it. The parent is flagged,
        /// and DR is rewritten to name that key with the font size and the current colour.
        /// </summary>
        protected override void RegisterValidators()
        {
            if ((Parent() != null && Font != null))
            {
                var properties = ResolveNode(GetProperties(), Resolver());
                var fontKey = Parent().__nb8f4731b74d6808b3730d0fc().aeov((ISource)Font);
                Parent().__nb8f4731b74d6808b3730d0fc().aeov(Font, fontKey);
                Parent().__n6b463a1a2c425453a5997856(true);
                var style = new TextStyle3();
                style.SetFamily(fontKey.GetName());
                style.SetSize(Font.GetBaseSize());
                style.SetColor(Contents());
                properties["DR"] = new TextValue(style.ToString());
            }
        }

        /// <summary>
        /// Reads the raw dictionary, not the resolved one, and casts MK directly. A missing or
        /// non-dictionary MK gives 0.
        /// </summary>
        private int ReadRotationValue()
        {
            var value = 0;
            if (GetProperties() != null && GetProperties().ContainsKey2("MK"))
            {
                var characteristics = GetProperties().GetValue("MK") as PropertyBag3;
                if ((characteristics != null))
                {
                    value = characteristics.ContainsKey2("R") ? (characteristics.GetValue("R") as NumericValue).IntValue() : 0;
                }
            }
            return value;
        }

        /// <summary>
        /// Builds a sibling annotation that uses the page document's writer and belongs to the
        /// given page. A copy of this annotation's context properties, made through that writer,
        /// seeds the new context.
        /// </summary>
        internal PropertyNode Create(PropertyBag3 properties, PdfPage4 page)
        {
            var writer = page.GetDocument().alpt().apod();
            var annotation = new PdfAnnotation(properties, writer);
            annotation.SetOwner((DocumentCanvas)page);
            annotation.Context().rqx(Context().GetProperties().CreateCopy(writer) as PropertyBag3);
            return annotation;
        }

        /// <summary>
        /// Without MK the shape is Check. Otherwise the CA caption decides through
        /// ParseMarkerShape.
        /// </summary>
        internal ShapeKind ReadMarkerShape()
        {
            var properties = ResolveNode(GetProperties(), Resolver());
            var shape = ShapeKind.Check;
            if ((properties.ContainsKey2("MK")))
            {
                var characteristics = Resolver().WriteObject(properties.GetValue("MK")) as PropertyBag3;
                shape = ParseMarkerShape(characteristics);
            }
            return shape;
        }

        /// <summary>
        /// Lowercases the CA text and compares it with the single-character captions written by
        /// WriteMarkerShape. The first matching comparison wins. Unknown or missing captions give
        /// Check.
        /// </summary>
        private ShapeKind ParseMarkerShape(PropertyBag3 characteristics)
        {
            var shape = ShapeKind.Check;
            if ((characteristics.ContainsKey2("CA")))
            {
                var caption = Resolver().WriteObject(characteristics.GetValue("CA")) as TextValue;
                if ((caption != null))
                {
                    var text = caption.acky().ToLower();
                    if (text == "8")
                    {
                        shape = ShapeKind.Check;
                    }
                    else if (text == "l")
                    {
                        shape = ShapeKind.Circle;
                    }
                    else if (text == "8")
                    {
                        shape = ShapeKind.Cross;
                    }
                    else if (text == "u")
                    {
                        shape = ShapeKind.Diamond;
                    }
                    else if (text == "n")
                    {
                        shape = ShapeKind.Square;
                    }
                    else if (text == "h")
                    {
                        shape = ShapeKind.Star;
                    }
                }
            }
            return shape;
        }

        /// <summary>
        /// Does nothing when MK is missing. Otherwise CA receives the caption for the shape, and
        /// the same caption is recorded in the context key bindings.
        /// </summary>
        internal void WriteMarkerShape(ShapeKind shape)
        {
            var caption = string.Empty;
            var properties = ResolveNode(GetProperties(), Resolver());
            if ((properties.ContainsKey2("MK")))
            {
                Resolver().WriteObject(properties.GetValue("MK"));
                switch (shape)
                {
                    case ShapeKind.Check:
                        caption = "8";
                        break;
                    case ShapeKind.Circle:
                        caption = "l";
                        break;
                    case ShapeKind.Cross:
                        caption = "8";
                        break;
                    case ShapeKind.Diamond:
                        caption = "u";
                        break;
                    case ShapeKind.Square:
                        caption = "n";
                        break;
                    case ShapeKind.Star:
                        caption = "h";
                        break;
                }
                (properties.GetValue("MK") as PropertyBag3)["CA"] = new TextValue(caption);
                Context().KeyBindings().SetCaption(caption);
            }
        }

        /// <summary>
        /// The same caption table as WriteMarkerShape, with the Check caption as the fallback for
        /// any other shape.
        /// </summary>
        protected string MarkerName(ShapeKind shape)
        {
            switch ((shape))
            {
                case ShapeKind.Check:
                    return "8";
                case ShapeKind.Circle:
                    return "l";
                case ShapeKind.Cross:
                    return "8";
                case ShapeKind.Diamond:
                    return "u";
                case ShapeKind.Square:
                    return "n";
                case ShapeKind.Star:
                    return "h";
                default:
                    return "8";
            }
        }

        /// <summary>
        /// Picks the copy method that matches this object's runtime type, testing in a fixed order.
        /// For any other type it returns null.
        /// </summary>
        internal PdfAnnotation FindOwner()
        {
            var owner = default(PdfAnnotation);
            if ((this is ListBinding))
            {
                return (this as ListBinding).ifq();
            }
            else if ((this is TextFieldWidget))
            {
                return (this as TextFieldWidget).Duplicate();
            }
            else if ((this is ContainerElement))
            {
                return (this as ContainerElement).Clone();
            }
            else if ((this is ChoiceField))
            {
                return (this as ChoiceField).CloneField();
            }
            else if ((this is ContainerItem))
            {
                return (this as ContainerItem).Clone();
            }
            else if ((this is GroupElement))
            {
                return (this as GroupElement).Clone();
            }
            return owner;
        }

        /// <summary>
        /// A value snapshot of the annotation's visual settings, filled entirely by one of the two
        /// constructors.
        /// </summary>
        protected struct FromAnnotation
        {
            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            public System.Drawing.RectangleF Bounds;
            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            public Pen2 OutlineShape;
            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            public BorderStyle2 BorderStyle;
            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            public int BorderWidth;
            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            public CloneableNode BackgroundColor;
            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            public CloneableNode ForegroundColor;
            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            public CloneableNode ShadowColor;
            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            public MeasuredText Font;
            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            public Paragraph2 TextLayout;
            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            public int Rotation;

            /// <summary>
            /// Reads every value through the public getters, so it costs several dictionary
            /// resolutions. A null annotation throws.
            /// </summary>
            public FromAnnotation(PdfAnnotation annotation)
            {
                if ((annotation == null))
                {
                    throw new System.ArgumentNullException("");
                }
                Bounds = annotation.Bounds();
                OutlineShape = annotation.OutlineShape();
                BorderStyle = annotation.BorderStyle();
                BorderWidth = annotation.BorderWidth();
                BackgroundColor = annotation.BackgroundColor();
                ForegroundColor = annotation.ForegroundColor();
                ShadowColor = annotation.ShadowColor();
                Font = annotation.Font2();
                TextLayout = annotation.TextLayout();
                // Rotation takes the MK R value that Opacity() returns.
                Rotation = annotation.Opacity();
                // When the page is rotated, the bounds are recomputed by aadk from the page size
                // and the page rotation.
                if ((annotation.__nbd3c38190abe05eacd06bcb7().GetRotation() != 0))
                {
                    Bounds = aadk(annotation.Bounds(), annotation.__nbd3c38190abe05eacd06bcb7().__n2233a72ebfd72adeb1235ea9(), annotation.__nbd3c38190abe05eacd06bcb7().GetRotation());
                }
            }

            /// <summary>
            /// Copies the proxy's precomputed values. Rotation starts at 0 and is replaced by the
            /// BorderWidth entry of the IF dictionary in the proxy's source, when IF is present
            /// inline or behind a reference.
            /// </summary>
            public FromAnnotation(ElementProxy proxy)
            {
                if ((proxy == null))
                {
                    throw new System.ArgumentNullException("");
                }
                Bounds = proxy.GetBounds();
                OutlineShape = proxy.GetStyle();
                BorderStyle = proxy.GetFormat();
                BorderWidth = proxy.GetIntValue();
                BackgroundColor = proxy.GetGeometry();
                ForegroundColor = proxy.GetTransform();
                ShadowColor = proxy.GetClip();
                Font = proxy.GetRegion();
                TextLayout = proxy.GetObjectValue();
                Rotation = 0;
                var key = new PdfName("IF");
                if ((proxy.GetSource().ContainsKey3(key)))
                {
                    var characteristics = default(PropertyBag3);
                    if (((proxy.GetSource().GetValue("IF") as ValueReference) != null))
                    {
                        characteristics = DocumentWriter2.UnwrapIndirect(proxy.GetSource().GetValue("IF")) as PropertyBag3;
                    }
                    else
                    {
                        characteristics = proxy.GetSource().GetValue("IF") as PropertyBag3;
                    }
                    var widthKey = new PdfName("BorderWidth");
                    if ((characteristics != null && characteristics.ContainsKey3(widthKey)))
                    {
                        var value = characteristics.GetEntries()[new PdfName("BorderWidth")] as NumericValue;
                        if ((value != null))
                        {
                            Rotation = value.IntValue();
                        }
                    }
                }
                // The bounds are adjusted for page rotation only when the proxy's cached entry
                // exists and has a non-zero rotation.
                if (proxy.ResolveCachedEntry() != null && (proxy.ResolveCachedEntry().GetRotation() != 0))
                {
                    Bounds = aadk(proxy.GetBounds(), proxy.ResolveCachedEntry().__n2233a72ebfd72adeb1235ea9(), proxy.ResolveCachedEntry().GetRotation());
                }
            }
        }
    }
