/*
 * Provides the shared base for annotations placed either on a PDF page (PdfPage4) or on a form
 * canvas (PageElement), keeping every visible setting in one PropertyBag3 that acts as the
 * annotation dictionary. Property setters write into that bag, and a change handler registered in
 * Initialize calls Draw, which refreshes the border, stroke colour, rectangle and opacity entries
 * only once the annotation is listed in its page's annotation array. Attach ties the element to a
 * page or canvas and, for some subtypes or when locked, hooks the same handler onto the host.
 * Geometry helpers map rectangles between rotated and unrotated coordinates, and drawing helpers
 * paint a pop-up note box and line-ending shapes onto a canvas record. Each drawing step pushes
 * graphics state through ApplyBlendMode and must be closed by a matching PopState.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.Drawing;
using System.Linq;
using Select.Pdf;
using System.Drawing.Text;
namespace Select.Pdf
{
    /// <summary>
    /// Abstract base for page and canvas annotations; ISource exposes the property bag as the PDF
    /// object behind the element.
    /// </summary>
    public abstract class ContentElement : ISource
    {
        /// <summary>
        /// Border style; created lazily by the Border getter and written into the bag only by the
        /// setter or by Draw.
        /// </summary>
        ColorSource2 border;
        DeviceColor fillColor = DeviceColor.GetEmpty();
        /// <summary>
        /// Set only when the element belongs to a PdfPage4; stays null for canvas-hosted elements.
        /// </summary>
        PdfPage4 parentDocument;
        /// <summary>
        /// Set only when the element is attached to a PageElement; ParentDocument and ParentLayout
        /// are normally mutually exclusive.
        /// </summary>
        internal PageElement layout;
        /// <summary>
        /// Cached rectangle in the element's own coordinates, kept alongside the copy written into
        /// the bag.
        /// </summary>
        System.Drawing.RectangleF bounds = RectangleF.Empty;
        string text = string.Empty;
        string label = string.Empty;
        string footnote = string.Empty;
        /// <summary>
        /// Cached values for the properties below; their getters return the cache and do not read
        /// back from the bag.
        /// </summary>
        DateTime modified;
        AnnotationFlags alignment;
        /// <summary>
        /// Annotation dictionary that every setter writes into; replaced as a whole by
        /// SetProperties.
        /// </summary>
        PropertyBag3 properties = new PropertyBag3();
        /// <summary>
        /// Cached opacity in the range 0 to 1; the getter refreshes it from the bag whenever the
        /// bag has an opacity entry.
        /// </summary>
        float opacity = 1.0f;
        DeviceColor strokeColor;
        bool locked;
        bool visible;

        ValueHolder3 link;
        ShapeFormat children;
        bool dirty;
        /// <summary>
        /// Raised by the Label setter so other code can tell that the caption text changed.
        /// </summary>
        internal bool textChanged;
        SelectionOverlay connector;
        PrintableElement binding;
        Rotation2 rotation;
        /// <summary>
        /// Raised by the Rotation setter after a new angle has been written.
        /// </summary>
        internal bool rotationChanged;
        /// <summary>
        /// Fallback margins returned by GetStyleSet when the page document offers none.
        /// </summary>
        Margins styleSet = new Margins();
        internal NodeCollection handleA;
        internal NodeCollection handleB;
        /// <summary>
        /// Elements this annotation created and still has to register; SetConnector adds the
        /// connector, and RegisterConnector removes it once it has been added to the host's list.
        /// </summary>
        List<ContentElement> ownedElements = new List<ContentElement>();

        internal ContentElement()
        {
            // Initialize runs first in every constructor so the change handler and the type entry
            // exist before any setter writes into the bag.
            Initialize();
        }

        protected ContentElement(DocumentCanvas page, string text)
        {
            Initialize();
            // The `as` cast leaves parentDocument null when the page is not a PdfPage4, such as a
            // canvas.
            parentDocument = page as PdfPage4;
            this.text = text;
            // Writes the text entry directly rather than through the Text setter, so this path has
            // no null check and does not compare with the cached value.
            properties.SetEntry(StringResolver.Decode(-75671123), new TextValue(text));
        }

        protected ContentElement(RectangleF rectangle)
        {
            Initialize();
            // Goes through the Rectangle setter so the rectangle entry is written to the bag as
            // well as cached.
            Rectangle = rectangle;
        }

        internal ContentElement(PropertyBag3 preferences, DocumentWriter2 imageContent, RectangleF rectangle)
        {
            Initialize();
            // Only the rectangle is taken from the arguments; the bag and the writer passed in are
            // not stored.
            Rectangle = rectangle;
        }

        public virtual DeviceColor FillColor
        {
            get { return fillColor; }
            set
            {
                // Writing happens only on a real change, which avoids firing the change handler
                // for an identical colour.
                if (fillColor != value)
                {
                    fillColor = value;
                    // Without a parent page the colour is converted as RGB; once attached, the
                    // colour mode of the owning document decides how many components are written.
                    ColorSpace3 colorSpace = ColorSpace3.RGB;
                    if (ParentDocument != null)
                    {
                        colorSpace = ParentDocument.GetDocument().GetParent().nhq().GetColorMode();
                    }
                    ObjectArray2 color = fillColor.ToComponents(colorSpace);
                    properties.SetEntry(StringResolver.Decode(-75684922), color);
                }                
            }
        }

        public virtual float Opacity
        {
            get
            {
                // A stored entry wins over the cached field, so opacity read from an existing
                // dictionary replaces the default of 1.
                if (properties.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75519493))))
                {
                    opacity = (properties.GetEntries()[new PdfName(StringResolver.Decode(-75519493))] as NumericValue).FloatValue();
                }
                return opacity;
            }
            set
            {
                // Values outside the closed range 0 to 1 are rejected before anything is stored;
                // both 0 and 1 are allowed.
                if ((value < 0) || (value > 1))
                {
                    throw new System.ArgumentException(StringResolver.Decode(-75575786));
                }
                if (opacity != value)
                {
                    opacity = value;
                    properties.SetEntry(StringResolver.Decode(-75519493), new NumericValue(opacity));
                }
            }
        }

        public virtual DeviceColor StrokeColor
        {
            get { return strokeColor; }
            set { strokeColor = value; }
        }

        public virtual ColorSource2 Border
        {
            get
            {
                // Lazily creates a default border on first read, but does not write it into the
                // bag; only the setter or Draw does that.
                if (border == null)
                {
                    border = new ColorSource2();
                }

                return border;
            }
            set
            {
                border = value;
                GetProperties().SetWrapped(StringResolver.Decode(-75574190), border);
            }
        }

        public virtual RectangleF Rectangle
        {
            get { return bounds; }
            set
            {
                // Skips the write for an unchanged rectangle, which keeps the change handler from
                // redrawing needlessly.
                if (bounds != value)
                {
                    bounds = value;
                    GetProperties().SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(value));
                }
            }
        }

        public virtual PointF Location
        {
            get { return bounds.Location; }
            set
            {
                // Copies the current rectangle, moves only its origin, and then rewrites the
                // rectangle entry; unlike Rectangle, this setter writes even when the point is
                // unchanged.
                bounds = Rectangle;
                bounds.Location = value;
                GetProperties().SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(bounds));
            }
        }

        public virtual SizeF Size
        {
            get { return bounds.Size; }
            set
            {
                // Same pattern as Location: keeps the origin, replaces only the size, and always
                // rewrites the rectangle entry.
                bounds = Rectangle;
                bounds.Size = value;
                GetProperties().SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(bounds));
            }
        }

        public PdfPage4 ParentDocument
        {
            get { return parentDocument; }
        }

        internal PageElement ParentLayout
        {
            get { return layout; }
        }

        public virtual string Text
        {
            get
            {
                // A stored text entry overrides the cached field, so text loaded from an existing
                // dictionary is returned as-is.
                if (GetProperties().ContainsKey2(StringResolver.Decode(-75671123)))
                {
                    text = (GetProperties().GetValue(StringResolver.Decode(-75671123)) as TextValue).acky();
                }
                return text;
            }
            set
            {
                // Null is rejected; an empty string is accepted and stored.
                if (value == null)
                {
                    throw new System.ArgumentNullException(StringResolver.Decode(-75623356));
                }

                if (text != value)
                {
                    text = value;
                    GetProperties().SetText(StringResolver.Decode(-75671123), text);
                }
            }
        }

        public virtual string Label
        {
            get
            {
                // Two keys are tried in order; the first one found supplies the label, and when
                // neither exists the cached value is returned.
                if (GetProperties().ContainsKey2(StringResolver.Decode(-75526426)))
                {
                    label = (GetProperties().GetValue(StringResolver.Decode(-75526426)) as TextValue).acky();
                }
                else if (GetProperties().ContainsKey2(StringResolver.Decode(-75685771)))
                {
                    label = (GetProperties().GetValue(StringResolver.Decode(-75685771)) as TextValue).acky();
                }
                return label;
            }
            set
            {
                if (value == null)
                {
                    throw new System.ArgumentNullException(StringResolver.Decode(-75526426));
                }

                if (label != value)
                {
                    label = value;
                    // The setter writes only the second of the two keys the getter reads, so an
                    // entry already stored under the first key still wins on the next read.
                    GetProperties().SetText(StringResolver.Decode(-75685771), label);
                    // Marks the caption as changed only when the value actually differs from the
                    // cached one.
                    textChanged = true;
                }
            }
        }

        public virtual string Footnote
        {
            get
            {
                // Reads the first of two keys and falls back to the second; if neither is present
                // the cached footnote is returned.
                if (GetProperties().ContainsKey2(StringResolver.Decode(-75526513)))
                {
                    footnote = (GetProperties().GetValue(StringResolver.Decode(-75526513)) as TextValue).acky();
                }
                else if (GetProperties().ContainsKey2(StringResolver.Decode(-75575612)))
                {
                    footnote = (GetProperties().GetValue(StringResolver.Decode(-75575612)) as TextValue).acky();
                }
                return footnote;
            }
            set
            {
                if (value == null)
                {
                    throw new System.ArgumentNullException(StringResolver.Decode(-75526513));
                }

                if (footnote != value)
                {
                    footnote = value;
                    // Like Label, the setter writes to the second key only, so an existing entry
                    // under the first key keeps priority on read.
                    GetProperties().SetText(StringResolver.Decode(-75575612), footnote);
                }
            }
        }

        public virtual DateTime Modified
        {
            get { return modified; }
            set
            {
                if (modified != value)
                {
                    modified = value;
                    // The date is stored only when it differs from the cached value; the getter
                    // returns the cache without reading the bag.
                    GetProperties().SetDate(StringResolver.Decode(-75685696), modified);
                }
            }
        }

        public virtual AnnotationFlags Alignment
        {
            get { return alignment; }
            set
            {
                if (alignment != value)
                {
                    alignment = value;
                    // The flags are stored as their integer value; the getter returns only the
                    // cached enum and never reads the bag.
                    properties.SetInt(StringResolver.Decode(-75684969), (int)alignment);
                }
            }
        }

        internal PropertyBag3 GetProperties()
        {
            return properties;
        }

        /// <summary>
        /// Replaces the whole bag; the change handler that Initialize placed on the first bag is
        /// not moved to the new one.
        /// </summary>
        internal void SetProperties(PropertyBag3 preferences)
        {
            properties = preferences;
        }

        public bool IsLocked()
        {
            return locked;
        }

        public void SetLocked(bool replay)
        {
            locked = replay;
        }

        public bool IsVisible()
        {
            return visible;
        }

        public void SetVisible(bool isSeled)
        {
            visible = isSeled;
        }

        public ValueHolder3 Link()
        {
            return link;
        }

        public void SetLink(ValueHolder3 temp)
        {
            link = temp;
        }

        internal ShapeFormat Children()
        {
            if (children == null)
            {
                // Created on first use with this element as its owner, so callers always get a
                // non-null instance.
                children = new ShapeFormat(this);
            }
            return children;
        }

        internal void SetChildren(ShapeFormat value)
        {
            if (this.children != value)
            {
                this.children = value;
            }
        }

        internal bool IsDirty()
        {
            return dirty;
        }

        internal void SetDirty(bool value)
        {
            dirty = value;
        }

        /// <summary>
        /// Public wrapper that only forwards to SetDirty.
        /// </summary>
        public void UpdateDirty(bool value)
        {
            SetDirty(value);
        }

        internal SelectionOverlay Connector()
        {
            return connector;
        }

        /// <summary>
        /// Links both ways: the connector's bag gets a reference back to this element and this bag
        /// gets a reference to the connector. The connector is recorded in ownedElements at most
        /// once, so RegisterConnector can later add it to the host's list.
        /// </summary>
        internal void SetConnector(SelectionOverlay value)
        {
            connector = value;
            connector.GetProperties().SetEntry(StringResolver.Decode(-75609455), new ValueReference(this));
            GetProperties().SetEntry(StringResolver.Decode(-75575358), new ValueReference(connector));
            if (!ownedElements.Contains(connector))
            {
                ownedElements.Add(connector);
            }
        }

        public PrintableElement Binding
        {
            get
            {
                // When no binding is cached, it is looked up on the canvas by FindBinding; the
                // result stays null on pages because the search needs a layout.
                if (binding == null)
                {
                    binding = FindBinding();
                }

                return binding;
            }
            set
            {
                // Assignment only takes effect while no binding is cached; once one is set or
                // found, later assignments are ignored. Assigning null in that state removes the
                // binding entry.
                if (binding == null)
                {
                    binding = value;
                    if (binding != null)
                    {
                        GetProperties().SetEntry(StringResolver.Decode(-75575330), binding.Content());
                    }
                    else
                    {
                        GetProperties().Remove(StringResolver.Decode(-75575330));
                    }
                }
            }
        }

        public Rotation2 Rotation
        {
            get
            {
                // Always re-derived from the bag by ReadRotation, so the cached field only mirrors
                // the last read.
                rotation = ReadRotation();
                return rotation;
            }
            set
            {
                rotation = value;
                int maxAngle = 360;
                // The enum value is turned into degrees in steps of 90 and reduced into 0 to 359;
                // for example, an underlying value of 5 gives 450 and is stored as 90.
                int angle = (int)rotation * 90;
                if (angle >= maxAngle) angle = angle % maxAngle;
                NumericValue angleType = new NumericValue(angle);
                // Uses the indexer to write the angle entry and then flags the change for later
                // drawing code.
                GetProperties()[StringResolver.Decode(-75609468)] = angleType;
                rotationChanged = true;
            }
        }

        internal void Attach(DocumentCanvas page)
        {
            // The page branch hooks the change handler onto the page's root content only for the
            // two subtypes listed, or when the element is locked; any other subtype is attached
            // without a handler.
            if (page is PdfPage4)
            {
                parentDocument = page as PdfPage4;
                // The current record is requested before the handler is registered; its result is
                // not used here.
                page.GetCurrentRecord();
                if (GetProperties().ContainsKey2(StringResolver.Decode(-75527467)))
                {
                    PdfName subtype = GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75527467))] as PdfName;
                    if (subtype != null)
                    {
                        if (subtype.GetName() == StringResolver.Decode(-75623356) ||
                            subtype.GetName() == StringResolver.Decode(-75575337) ||
                            IsLocked())
                        {
                            parentDocument.GetRootContent().apoe().AddChangingHandler(new FrameHandler(OnPropertiesChanging));
                            // Marking the host dirty after adding the handler makes sure the host
                            // is treated as changed.
                            parentDocument.GetRootContent().apoe().MarkDirty();
                        }
                    }
                }
                else
                {
                    if (IsLocked())
                    {
                        parentDocument.GetRootContent().apoe().AddChangingHandler(new FrameHandler(OnPropertiesChanging));
                        parentDocument.GetRootContent().apoe().MarkDirty();
                    }
                }
            }
            else if (page is PageElement)
            {
                // Canvas attachment accepts a longer list of subtypes than the page branch before
                // hooking the change handler.
                layout = page as PageElement;
                if (GetProperties().ContainsKey2(StringResolver.Decode(-75527467)))
                {
                    PdfName subtype = GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75527467))] as PdfName;
                    if (subtype != null)
                    {
                        if (subtype.GetName() == StringResolver.Decode(-75575328) ||
                            subtype.GetName() == StringResolver.Decode(-75575337) ||
                            subtype.GetName() == StringResolver.Decode(-75575299) ||
                            subtype.GetName() == StringResolver.Decode(-75575416) ||
                            subtype.GetName() == StringResolver.Decode(-75575398) ||
                            subtype.GetName() == StringResolver.Decode(-75575408) ||
                            subtype.GetName() == StringResolver.Decode(-75575389) ||
                            subtype.GetName() == StringResolver.Decode(-75575373) ||
                            subtype.GetName() == StringResolver.Decode(-75575485) ||
                            subtype.GetName() == StringResolver.Decode(-75574956) ||
                            subtype.GetName() == StringResolver.Decode(-75623356) ||
                            subtype.GetName() == StringResolver.Decode(-75575469) ||
                            subtype.GetName() == StringResolver.Decode(-75575441) ||
                            IsLocked())
                        {
                            // Unlike the page branch, the handler is removed from the host before
                            // it is added again.
                            ParentLayout.GetHost().apoe().RemoveChangingHandler(new FrameHandler(OnPropertiesChanging));
                            ParentLayout.GetHost().apoe().AddChangingHandler(new FrameHandler(OnPropertiesChanging));
                            ParentLayout.GetHost().apoe().MarkDirty();
                        }
                    }
                }
                else
                {
                    if (IsLocked())
                    {
                        layout.GetHost().apoe().AddChangingHandler(new FrameHandler(OnPropertiesChanging));
                        layout.GetHost().apoe().MarkDirty();
                    }
                }
            }
            if (parentDocument != null)
            {
                // The parent reference entry is written whenever a page is known, which may also
                // happen after a canvas attach if a page was set earlier.
                properties.SetEntry(StringResolver.Decode(-75685735), new ValueReference(parentDocument));
            }
        }

        /// <summary>
        /// Maps the unit preference to a MeasureUnit2 and returns the unit string to show through
        /// the out parameter; any value not listed falls back to the same pair as the inch case.
        /// </summary>
        internal MeasureUnit2 GetMeasureUnit(TextFormat2 preferences, out string preferedUnitPlural)
        {
            MeasureUnit2 preferedUnit;
            switch (preferences)
            {
                case TextFormat2.Inch:
                    preferedUnit = MeasureUnit2.Inch;
                    preferedUnitPlural = StringResolver.Decode(-75668426);
                    break;
                case TextFormat2.Centimeter:
                    preferedUnit = MeasureUnit2.Centimeter;
                    preferedUnitPlural = StringResolver.Decode(-75668017);
                    break;
                case TextFormat2.Millimeter:
                    preferedUnit = MeasureUnit2.Millimeter;
                    preferedUnitPlural = StringResolver.Decode(-75668028);
                    break;
                case TextFormat2.Pica:
                    preferedUnit = MeasureUnit2.Pica;
                    preferedUnitPlural = StringResolver.Decode(-75685759);
                    break;
                case TextFormat2.Point:
                    preferedUnit = MeasureUnit2.Point;
                    preferedUnitPlural = StringResolver.Decode(-75575426);
                    break;
                default:
                    preferedUnit = MeasureUnit2.Inch;
                    preferedUnitPlural = StringResolver.Decode(-75668426);
                    break;
            }
            return preferedUnit;
        }

        /// <summary>
        /// Builds a measurement dictionary for the given unit string, holding one area format, one
        /// distance format, a scale-text entry built around the unit, a type name and one scale
        /// format. Each format dictionary holds the same numeric fields, 1 and 100, plus empty
        /// separator strings; only their unit text differs.
        /// </summary>
        internal PropertyBag3 CreateMeasure(string unit)
        {
            PropertyBag3 measure = new PropertyBag3();
            ObjectArray2 distanceFormats = new ObjectArray2();
            ObjectArray2 areaFormats = new ObjectArray2();
            ObjectArray2 scaleFormats = new ObjectArray2();

            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75685348)), areaFormats);
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75684883)), distanceFormats);
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75685821)), new TextValue(StringResolver.Decode(-75575433) + unit + StringResolver.Decode(-75575540) + unit));
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75527449)), new PdfName(StringResolver.Decode(-75575661)));
            measure.GetEntries().Add(new PdfName(StringResolver.Decode(-75685407)), scaleFormats);

            PropertyBag3 distanceFormat = new PropertyBag3();
            distanceFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), new NumericValue(1));
            distanceFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684883)), new NumericValue(100));
            distanceFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684969)), new PdfName(StringResolver.Decode(-75684883)));
            distanceFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75575528)), new TextValue(StringResolver.Decode(-75678977)));
            distanceFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75575535)), new TextValue(string.Empty));
            distanceFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75575686)), new TextValue(string.Empty));
            distanceFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75685872)), new TextValue(unit));
            distanceFormats.Add(distanceFormat);

            PropertyBag3 areaFormat = new PropertyBag3();
            areaFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), new NumericValue(1));
            areaFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684883)), new NumericValue(100));
            areaFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684969)), new PdfName(StringResolver.Decode(-75684883)));
            areaFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75575528)), new TextValue(StringResolver.Decode(-75678977)));
            areaFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75575535)), new TextValue(string.Empty));
            areaFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75575686)), new TextValue(string.Empty));
            // The area format's unit text is the unit string with a fixed prefix added.
            areaFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75685872)), new TextValue(StringResolver.Decode(-75575506) + unit));
            areaFormats.Add(areaFormat);

            PropertyBag3 scaleFormat = new PropertyBag3();
            // The conversion factor depends on the exact unit string; a string matching none of
            // the five gets a scale format with no factor entry.
            if (unit == StringResolver.Decode(-75668426))
            {
                scaleFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), new NumericValue(0.0138889));
            }
            else if (unit == StringResolver.Decode(-75668017))
            {
                scaleFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), new NumericValue(0.0352778));
            }
            else if (unit == StringResolver.Decode(-75668028))
            {
                scaleFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), new NumericValue(0.352778));
            }
            else if (unit == StringResolver.Decode(-75575426))
            {
                scaleFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), new NumericValue(1));
            }
            else if (unit == StringResolver.Decode(-75685759))
            {
                scaleFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684922)), new NumericValue(0.0833333));
            }
            scaleFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684883)), new NumericValue(100));
            scaleFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75684969)), new PdfName(StringResolver.Decode(-75684883)));
            scaleFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75575528)), new TextValue(StringResolver.Decode(-75678977)));
            scaleFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75575535)), new TextValue(string.Empty));
            scaleFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75575686)), new TextValue(string.Empty));
            scaleFormat.GetEntries().Add(new PdfName(StringResolver.Decode(-75685872)), new TextValue(unit));
            scaleFormats.Add(scaleFormat);

            return measure;
        }

        /// <summary>
        /// Concatenates a fixed prefix with the red, green and blue bytes, each formatted with the
        /// same format string; the alpha channel is not included.
        /// </summary>
        internal string ToHexColor(System.Drawing.Color color)
        {
            string prefix = StringResolver.Decode(-75684154);
            return prefix + color.R.ToString(StringResolver.Decode(-75575516))
                + color.G.ToString(StringResolver.Decode(-75575516))
                + color.B.ToString(StringResolver.Decode(-75575516));
        }

        /// <summary>
        /// For a PdfPage4, the page's annotation collection handles the element and nothing else is
        /// written. For a canvas, the existing annotation array is resolved through the document,
        /// or a new one is made; the element gets a reference to the canvas, a reference to the
        /// element is appended to the array, and the array is written back.
        /// </summary>
        internal void AddToAnnotations(DocumentCanvas page, ContentElement element)
        {
            PdfPage4 pdfPage = page as PdfPage4;
            if (pdfPage != null)
            {
                pdfPage.EnsureAnnotations().AddItem(element);
                return;
            }
            PageElement form = page as PageElement;
            PropertyBag3 node = form.GetDocumentNode();
            ObjectArray2 annotations = null;
            if (node.ContainsKey2(StringResolver.Decode(-75575491)))
            {
                annotations = form.GetDocument().WriteObject(node.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
            }
            else
            {
                annotations = new ObjectArray2();
            }
            element.GetProperties().SetEntry(StringResolver.Decode(-75685735), new ValueReference(form));
            annotations.Add(new ValueReference(element));
            page.GetDocumentNode().SetEntry(StringResolver.Decode(-75575491), annotations);
        }

        /// <summary>
        /// Changes only the cached origin without writing the bag, so no change handler fires.
        /// </summary>
        internal void SetLocationValue(PointF location)
        {
            bounds.Location = location;
        }

        /// <summary>
        /// Sets the cached text and the stored text entry together, skipping the Text setter's null
        /// check and change test.
        /// </summary>
        internal virtual void ApplyName(string name)
        {
            text = name;
            GetProperties().SetEntry(StringResolver.Decode(-75671123), new TextValue(name));
        }

        /// <summary>
        /// Changes only the cached size without touching the bag.
        /// </summary>
        internal void SetSizeValue(SizeF size)
        {
            bounds.Size = size;
        }

        protected virtual void Initialize()
        {
            // The handler is added before the type entry is set; at this point the element has no
            // parent, so CheckInAnnotations finds nothing and no drawing happens.
            properties.AddChangingHandler(new FrameHandler(OnPropertiesChanging));
            properties.SetEntry(StringResolver.Decode(-75527449), new PdfName(StringResolver.Decode(-75573006)));
        }

        internal virtual void OnPropertiesChanging(object sender, ContextEventArgs2 e)
        {
            // Any change to the bag redraws the dictionary entries, but only once the element is
            // referenced from its host's annotation array.
            if (CheckInAnnotations())
            {
                Draw();
            }
        }

        protected virtual void Draw()
        {
            // These four element types may not be written under the three PDF/A and PDF/X
            // conformance levels checked here; Draw throws before changing anything.
            if (GetType() == typeof(TextStyleElement) || GetType() == typeof(TextElement) || GetType() == typeof(TextShape2) || GetType() == typeof(StatusElement))
            {
                if (PdfDocument2.conformance == PdfConformance.Pdf_A1B || PdfDocument2.conformance == PdfConformance.Pdf_A1A || PdfDocument2.conformance == PdfConformance.Pdf_X1A2001)
                {
                    throw new ConformanceException(StringResolver.Decode(-75576114));
                }
            }
            if (border != null)
            {
                properties.SetWrapped(StringResolver.Decode(-75574190), border);
            }
            RectangleF rect = ComputeRectangle();
            // The stroke colour entry is written only when the colour has a non-zero alpha, so a
            // fully transparent or default colour leaves no entry.
            if (strokeColor.GetAlphaByte() != 0)
            {
                properties.SetEntry(StringResolver.Decode(-75574636), strokeColor.ToRgbComponents());
            }
            // The rectangle entry is rebuilt from ComputeRectangle, which maps the cached bounds
            // into page space and adds any page offset.
            properties.SetEntry(StringResolver.Decode(-75575781), ObjectArray2.FromRectangle(rect));
            // Opacity is written only when it differs from 1, so a fully opaque element keeps no
            // explicit opacity entry from this step.
            if (opacity != 1)
            {
                GetProperties().SetFloat(StringResolver.Decode(-75519493), opacity);
            }
        }

        /// <summary>
        /// Maps a rectangle from the unrotated layout into the space of a page or canvas rotated by
        /// 90, 180 or 270 degrees; any other angle, or no rotation entry, returns the input
        /// unchanged. Page branches also subtract the page margins, while canvas branches do not.
        /// </summary>
        protected RectangleF GetRotatedRectangle(RectangleF rectangle, PdfPage4 page, PageElement form)
        {
            NumericValue rotateAngle = null;
            Margins margins;
            float x = rectangle.X;
            float y = rectangle.Y;
            float width = rectangle.Width;
            float height = rectangle.Height;
            SizeF size = new SizeF(0f, 0f);
            if (page != null)
            {
                margins = page.GetRootContent().GetPageSize().rvk();
                size = page.__n2233a72ebfd72adeb1235ea9();
                // The angle comes from the node itself, or else from a nested dictionary that is
                // either referenced or inline; with neither present there is no rotation.
                if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75609468)))
                {
                    rotateAngle = page.GetDocumentNode().GetValue(StringResolver.Decode(-75609468)) as NumericValue;
                }
                else
                {
                    PropertyBag3 ap = null;
                    ValueReference appeareanceObj = page.GetDocumentNode().GetValue(StringResolver.Decode(-75609455)) as ValueReference;
                    if (appeareanceObj != null)
                    {
                        ap = appeareanceObj.GetValue() as PropertyBag3;
                    }
                    else
                    {
                        ap = page.GetDocumentNode().GetValue(StringResolver.Decode(-75609455)) as PropertyBag3;
                    }
                    if (ap != null && ap.ContainsKey2(StringResolver.Decode(-75609468)))
                    {
                        rotateAngle = page.GetDocumentNode().Resolve(page.GetPageRoot(), StringResolver.Decode(-75609468), StringResolver.Decode(-75609455)) as NumericValue;
                    }
                }
                if (rotateAngle != null)
                {
                    // Worked example at 90 degrees with page height 792, no margins and rectangle
                    // (100, 200, 50, 30): x becomes 200, y becomes 792 - 100 - 50 = 642, and width
                    // and height swap to 30 and 50.
                    if (rotateAngle.IntValue() == 90)
                    {
                        x = rectangle.Y;
                        y = size.Height - (margins.GetLeft() + margins.GetRight()) - rectangle.X - rectangle.Width;
                        width = rectangle.Height;
                        height = rectangle.Width;
                    }
                    else if (rotateAngle.IntValue() == 180)
                    {
                        // At 180 degrees only the origin moves; with page size 612 by 792, no
                        // margins and rectangle (100, 200, 50, 30), the result starts at (462,
                        // 562) with the same size.
                        x = size.Width - (rectangle.X + rectangle.Width) - (margins.GetLeft() + margins.GetRight());
                        y = size.Height - rectangle.Y - (margins.GetTop() + margins.GetBottom()) - rectangle.Height;
                    }
                    else if (rotateAngle.IntValue() == 270)
                    {
                        x = size.Width - rectangle.Bottom - (margins.GetLeft() + margins.GetRight());
                        y = rectangle.X;
                        width = rectangle.Height;
                        height = rectangle.Width;
                    }
                }
            }
            else if (form != null)
            {
                // Canvas branch: same rotation lookup, but the size comes from the canvas and no
                // margins are subtracted.
                size = form.__n2233a72ebfd72adeb1235ea9();
                if (form.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75609468)))
                {
                    rotateAngle = form.GetDocumentNode().GetValue(StringResolver.Decode(-75609468)) as NumericValue;
                }
                else
                {
                    PropertyBag3 ap = null;
                    ValueReference appeareanceObj = form.GetDocumentNode().GetValue(StringResolver.Decode(-75609455)) as ValueReference;
                    if (appeareanceObj != null)
                    {
                        ap = appeareanceObj.GetValue() as PropertyBag3;
                    }
                    else
                    {
                        ap = form.GetDocumentNode().GetValue(StringResolver.Decode(-75609455)) as PropertyBag3;
                    }
                    if (ap != null && ap.ContainsKey2(StringResolver.Decode(-75609468)))
                    {
                        rotateAngle = form.GetDocumentNode().Resolve(form.GetDocument(), StringResolver.Decode(-75609468), StringResolver.Decode(-75609455)) as NumericValue;
                    }
                }
                if (rotateAngle != null)
                {
                    if (rotateAngle.IntValue() == 90)
                    {
                        // Worked example at 90 degrees with canvas height 792 and rectangle (100,
                        // 200, 50, 30): x = 792 - 200 - 30 = 562, y = 100, and width and height
                        // swap to 30 and 50.
                        x = size.Height - rectangle.Y - rectangle.Height;
                        y = rectangle.X;
                        width = rectangle.Height;
                        height = rectangle.Width;
                    }
                    else if (rotateAngle.IntValue() == 180)
                    {
                        x = size.Width - (rectangle.X + rectangle.Width);
                        y = size.Height - rectangle.Y - rectangle.Height;
                    }
                    else if (rotateAngle.IntValue() == 270)
                    {
                        x = rectangle.Y;
                        y = size.Width - rectangle.X - rectangle.Width;
                        width = rectangle.Height;
                        height = rectangle.Width;
                    }
                }
            }
            return new RectangleF(x, y, width, height);
        }

        /// <summary>
        /// Draws the header strip at the top of the pop-up box. With a date, the strip is 40 high,
        /// split into a bold caption line and a date line; without one it is 20 high and holds the
        /// caption only. The strip height is returned in y, so the caller can start the body below
        /// it.
        /// </summary>
        internal void DrawCaption(string caption, string date, RectangleF signRect, CloneableNode signRectBrush, CloneableNode strokeBrush,
            DocumentCanvas layer, out float y, ColorSource2 border)
        {
            // The inset uses half the width from the Border property, while the strip width
            // subtracts the width from the border argument.
            float borderHW = (float)Border.Blue() / 2f;
            RectangleF captionRect = new RectangleF(signRect.X + borderHW, signRect.Y + borderHW,
                signRect.Width - border.Blue(), 20.0f);
            // Null and empty dates both take the single-line branch.
            if ((date != string.Empty) && (date != null))
            {
                captionRect.Height += 20.0f;
                y = captionRect.Height;

                // Each ApplyBlendMode pushes graphics state, so each is followed by exactly one
                // PopState; dropping one would leave the later text drawn inside the wrong state.
                ApplyBlendMode(layer, PdfBlendMode.HardLight);
                layer.GetCurrentRecord().PaintRectangle(ColorBrushCache2.BlackBrush(), signRectBrush, captionRect);
                layer.GetCurrentRecord().PopState();

                // The text starts 11 units inside the strip and uses the top half of the 40-unit
                // strip.
                RectangleF contentRect = new RectangleF(captionRect.X + 11.0f, captionRect.Y,
                    captionRect.Width, (captionRect.Height / 2));

                ApplyBlendMode(layer, PdfBlendMode.Normal);
                layer.GetCurrentRecord().aonl(caption, new StandardFontMetrics(Standard14Font.Helvetica, 10.5f, FontStyle2.Bold), strokeBrush, contentRect,
                    new Paragraph2(TextAlignment.Left, VerticalAlignment.Middle));

                // The date line takes the lower half, moved up 2 units so both lines sit closer
                // together.
                contentRect = new RectangleF(contentRect.X, contentRect.Y + contentRect.Height - 2.0f,
                    contentRect.Width, (captionRect.Height / 2));

                DrawDate(date, contentRect, layer);

                layer.GetCurrentRecord().PopState();
            }
            else
            {
                ApplyBlendMode(layer, PdfBlendMode.HardLight);
                layer.GetCurrentRecord().PaintRectangle(ColorBrushCache2.BlackBrush(), signRectBrush, captionRect);
                layer.GetCurrentRecord().PopState();

                RectangleF contentRect = new RectangleF(captionRect.X + 11.0f, captionRect.Y,
                    captionRect.Width, captionRect.Height);

                ApplyBlendMode(layer, PdfBlendMode.Normal);
                layer.GetCurrentRecord().aonl(caption, new StandardFontMetrics(Standard14Font.Helvetica, 10.5f), strokeBrush, contentRect,
                    new Paragraph2(TextAlignment.Left, VerticalAlignment.Middle));

                y = captionRect.Height;

                layer.GetCurrentRecord().PopState();
            }
        }

        internal void DrawDate(string date, RectangleF contentRect, DocumentCanvas layer)
        {
            // Always draws the date in bold black Helvetica, left-aligned and centred vertically,
            // whatever the fill colour.
            layer.GetCurrentRecord().aonl(date, new StandardFontMetrics(Standard14Font.Helvetica, 10.5f, FontStyle2.Bold), ColorBrushCache.GetBlack(),
                contentRect, new Paragraph2(TextAlignment.Left, VerticalAlignment.Middle));
        }

        /// <summary>
        /// Paints the pop-up on whichever host is set, preferring the page; with no host nothing is
        /// drawn.
        /// </summary>
        internal void DrawAppearance()
        {
            if (ParentDocument != null)
            {
                DrawPopup(ParentDocument, FillColor, Rectangle, Border,
                    Label, Footnote, Text);
            }
            else if (ParentLayout != null)
            {
                DrawPopup(ParentLayout, FillColor, Rectangle, Border,
                    Label, Footnote, Text);
            }
        }

        /// <summary>
        /// Paints a 180 by 142 pop-up box at the right edge of the page or canvas, made of a
        /// coloured header strip and a white body holding the element's text. The caller's
        /// rectangle supplies only the vertical position unless a linked dictionary provides its
        /// own rectangle.
        /// </summary>
        internal void DrawPopup(DocumentCanvas page, DeviceColor signRectColor, RectangleF signRect, ColorSource2 border,
           string caption, string note, string signSource)
        {
            SizeF pageSize = SizeF.Empty;
            if (page is PageElement)
            {
                pageSize = (page as PageElement).__n2233a72ebfd72adeb1235ea9();
            }
            else
            {
                pageSize = (page as PdfPage4).GetDisplaySize();
            }
            // The box is pinned to the right edge; its top follows the element unless it would run
            // past the page. For example, with page height 792 and element Y 700, 700 + 142 = 842
            // is not less than 792, so the box starts at 650.
            float newX = pageSize.Width - 180;
            float y = (((signRect.Y + 142) < pageSize.Height) ? signRect.Y : (pageSize.Height - 142));
            CloneableNode signRectBrush;
            CloneableNode strokeBrush;
            RectangleF modeSign = new RectangleF(newX, y, 180, 142);

            // When the linked entry points to a dictionary with a rectangle, that rectangle
            // replaces the default box, converting its left, bottom, right and top values into an
            // origin and a size.
            if (GetProperties().GetValue(StringResolver.Decode(-75575358)) != null)
            {
                PropertyBag3 dic = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75575358))) as PropertyBag3;
                if (dic != null)
                {
                    var arryTem = DocumentWriter2.UnwrapIndirect(dic.GetValue(StringResolver.Decode(-75575781))) as ObjectArray2;
                    DocumentWriter2 temContent;
                    if (page is PdfPage4)
                    {
                        temContent = (page as PdfPage4).GetPageRoot();
                    }
                    else
                    {
                        temContent = (page as PageElement).GetDocument();
                    }
                    if (arryTem != null)
                    {
                        NumericValue left = temContent.WriteObject(arryTem[0]) as NumericValue;
                        NumericValue bottom = temContent.WriteObject(arryTem[1]) as NumericValue;
                        NumericValue right = temContent.WriteObject(arryTem[2]) as NumericValue;
                        NumericValue top = temContent.WriteObject(arryTem[3]) as NumericValue;
                        modeSign = new RectangleF(left.FloatValue(), bottom.FloatValue(), right.FloatValue() - left.FloatValue(), top.FloatValue() - bottom.FloatValue());
                    }
                }
            }

            signRectBrush = new ColorStyle(signRectColor);
            // Half the border width is used as the inset on every side.
            float distance = (float)border.Blue() / 2f;
            float y1 = 0;
            // Header text is black on light fills and white on dark fills, picked by
            // GetContrastColor.
            strokeBrush = new ColorStyle(GetContrastColor(signRectColor));

            // Header height depends on the inputs: with a caption, DrawCaption decides (20 or 40);
            // with a note only, 40; with neither, an empty 20-unit strip.
            if (caption != null && caption != string.Empty)
            {
                DrawCaption(caption, note, modeSign, signRectBrush, strokeBrush,
                   page, out y1, border);
            }
            else if (note != null && note != string.Empty)
            {
                RectangleF captionRect = new RectangleF(modeSign.X + distance, modeSign.Y + distance,
                    modeSign.Width - border.Blue(), 40.0f);

                ApplyBlendMode(page, PdfBlendMode.HardLight);
                page.GetCurrentRecord().PaintRectangle(ColorBrushCache2.BlackBrush(), signRectBrush, captionRect);
                page.GetCurrentRecord().PopState();

                RectangleF contentRect = new RectangleF(captionRect.X + 11.0f, captionRect.Y,
                    captionRect.Width, (captionRect.Height / 2));
                contentRect = new RectangleF(contentRect.X, contentRect.Y + contentRect.Height - 2.0f, contentRect.Width,
                    captionRect.Height / 2);
                ApplyBlendMode(page, PdfBlendMode.Normal);
                // In the note-only branch the text drawn is taken from the Footnote property, not
                // from the note argument.
                DrawDate(Footnote, contentRect, page);
                page.GetCurrentRecord().PopState();

                y1 = 40;
            }
            else
            {
                ApplyBlendMode(page, PdfBlendMode.HardLight);
                RectangleF captionRect = new RectangleF(modeSign.X + distance, modeSign.Y + distance,
                    modeSign.Width - border.Blue(), 20.0f);
                page.GetCurrentRecord().PaintRectangle(ColorBrushCache2.BlackBrush(), signRectBrush, captionRect);

                y1 = 20;
                page.GetCurrentRecord().PopState();
            }

            // The white body fills the rest of the box below the header; for a border width of 2
            // and a 20-unit header, its height is 142 - (20 + 2) = 120.
            RectangleF signText = new RectangleF(modeSign.X + distance, modeSign.Y + distance + y1,
                modeSign.Width - border.Blue(), modeSign.Height - (y1 + border.Blue()));
            ApplyBlendMode(page, PdfBlendMode.HardLight);

            page.GetCurrentRecord().PaintRectangle(ColorBrushCache2.BlackBrush(), ColorBrushCache.GetWhite(), signText);
            // The text area is inset 11 units left and right and 5 units from the top of the body.
            signText.X = signText.X + 11f;
            signText.Y = signText.Y + 5f;
            signText.Width = signText.Width - 22f;
            page.GetCurrentRecord().PopState();

            ApplyBlendMode(page, PdfBlendMode.Normal);
            page.GetCurrentRecord().aonl(signSource, new StandardFontMetrics(Standard14Font.Helvetica, 10.5f), ColorBrushCache.GetBlack(), signText);
            page.GetCurrentRecord().PopState();
        }

        /// <summary>
        /// Pushes graphics state and then applies the 0.8 values with the given blend mode; every
        /// caller must pop the state once its drawing is done.
        /// </summary>
        internal void ApplyBlendMode(DocumentCanvas layer, PdfBlendMode blendingMode)
        {
            DocumentCanvas page = layer;
            page.GetCurrentRecord().PushState();
            page.GetCurrentRecord().WriteTextWithStyle(0.8f, 0.8f, blendingMode);
        }

        internal DeviceColor GetContrastColor(DeviceColor value)
        {
            // The RGB bytes are averaged with integer division; an average above 128 gives opaque
            // black, otherwise opaque white. For example, (200, 200, 200) gives black, while
            // exactly 128 gives white.
            return (DeviceColor)(((value.GetRedByte() + value.GetBlueByte() + value.GetGreenByte()) / 3 > 128) ? Color.FromArgb(255, 0, 0, 0) : Color.FromArgb(255, 255, 255, 255));
        }

        public void SetStateValue(string onStateKey, string offStateKey)
        {
            // The entry is written only when both strings are non-empty; the first string is the
            // key and the second is stored as a text value.
            if (!string.IsNullOrEmpty(onStateKey) && !string.IsNullOrEmpty(offStateKey))
            {
                GetProperties().SetEntry(onStateKey, new TextValue(offStateKey));
            }
        }

        /// <summary>
        /// Computes the drawing origin for a rectangle on a rotated page, writing a MoveTo and a
        /// SetLeading call to the current record for each rotation case, and then subtracts the
        /// horizontal page offset and adds the vertical one. Without a page the rectangle's origin
        /// is returned unchanged.
        /// </summary>
        protected PointF GetOffsetLocation(RectangleF rectangle, DocumentCanvas page, PdfPage3 ctm)
        {
            ObjectArray2 rect = null;
            ObjectArray2 bs = null;
            NumericValue rotateAngle = null;
            float x = rectangle.X;
            float y = rectangle.Y;
            if (page != null)
            {
                // Only one offset array is read: the first key wins, and the second is looked at
                // only when the first is missing.
                if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623388)))
                {
                    rect = page.GetDocumentNode().GetValue(StringResolver.Decode(-75623388)) as ObjectArray2;
                }
                else if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623370)))
                {
                    bs = page.GetDocumentNode().GetValue(StringResolver.Decode(-75623370)) as ObjectArray2;
                }

                if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75609468)))
                {
                    rotateAngle = page.GetDocumentNode().GetValue(StringResolver.Decode(-75609468)) as NumericValue;
                }
                else
                {
                    PropertyBag3 ap = null;
                    ValueReference appeareanceObj = page.GetDocumentNode().GetValue(StringResolver.Decode(-75609455)) as ValueReference;
                    if (appeareanceObj != null)
                    {
                        ap = appeareanceObj.GetValue() as PropertyBag3;
                    }
                    else
                    {
                        ap = page.GetDocumentNode().GetValue(StringResolver.Decode(-75609455)) as PropertyBag3;
                    }

                    if (ap != null && ap.ContainsKey2(StringResolver.Decode(-75609468)))
                    {
                        rotateAngle = ap.GetValue(StringResolver.Decode(-75609468)) as NumericValue;
                    }
                }

                if (rotateAngle != null)
                {
                    // Worked example at 90 degrees with page height 792 and rectangle (100, 200,
                    // 50, 30): x stays 100 and y becomes -(792 - 200 - 30) = -562.
                    if (rotateAngle.IntValue() == 90)
                    {
                        page.GetCurrentRecord().MoveTo(ctm.GetHeight(), 0);
                        page.GetCurrentRecord().SetLeading(90);
                        x = rectangle.X;
                        SizeF pageSize = page.__n2233a72ebfd72adeb1235ea9();
                        y = -(pageSize.Height - rectangle.Y - rectangle.Height);
                    }
                    else if (rotateAngle.IntValue() == 180)
                    {
                        // At 180 degrees both coordinates become negative distances from the far
                        // edges of the page.
                        page.GetCurrentRecord().MoveTo(ctm.GetWidth(), ctm.GetHeight());
                        page.GetCurrentRecord().SetLeading(180);
                        SizeF pageSize = page.__n2233a72ebfd72adeb1235ea9();
                        x = -(pageSize.Width - (rectangle.X + rectangle.Width));
                        pageSize = page.__n2233a72ebfd72adeb1235ea9();
                        y = -(pageSize.Height - rectangle.Y - rectangle.Height);
                    }
                    else if (rotateAngle.IntValue() == 270)
                    {
                        page.GetCurrentRecord().MoveTo(0, ctm.GetWidth());
                        page.GetCurrentRecord().SetLeading(270);
                        SizeF pageSize = page.__n2233a72ebfd72adeb1235ea9();
                        x = -(pageSize.Width - rectangle.X - rectangle.Width);
                        y = rectangle.Y;
                    }
                }

                if (rect != null)
                {
                    // The offset is applied only when at least one of its first two values is
                    // non-zero.
                    if (((rect[0] as NumericValue).FloatValue() != 0) || ((rect[1] as NumericValue).FloatValue() != 0))
                    {
                        x = x - (rect[0] as NumericValue).FloatValue();
                        y = y + (rect[1] as NumericValue).FloatValue();
                    }
                }
                else
                {
                    if (bs != null)
                    {
                        if (((bs[0] as NumericValue).FloatValue() != 0) || ((bs[1] as NumericValue).FloatValue() != 0))
                        {
                            x = x - (bs[0] as NumericValue).FloatValue();
                            y = y + (bs[1] as NumericValue).FloatValue();
                        }
                    }
                }
            }

            return new PointF(x, y);
        }

        private PrintableElement FindBinding()
        {
            // Searches only on a canvas host that has a stored binding entry; the first element
            // whose content equals that entry and whose title is not null is cached and returned.
            if (layout != null && GetProperties().ContainsKey2(StringResolver.Decode(-75575330)))
            {
                PdfObject2 value = GetProperties().GetValue(StringResolver.Decode(-75575330));
                for (int i = 0; i < layout.GetHost().apoh().GetCount(); ++i)
                {
                    if ((layout.GetHost().apoh()[i]).Content().Equals(value) && (layout.GetHost().apoh()[i]).Title() != null)
                    {
                        binding = layout.GetHost().apoh()[i];
                        break;
                    }
                }
            }

            return binding;
        }

        PdfObject2 ISource.Provide()
        {
            return properties;
        }

        private Rotation2 ReadRotation()
        {
            // Divides the stored angle into quarter turns; a missing or non-numeric entry counts
            // as 0.
            int maxAngle = 90;
            NumericValue angleType = null;
            if (GetProperties().ContainsKey2(StringResolver.Decode(-75609468)))
            {
                angleType = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75609468))) as NumericValue;
            }
            if (angleType == null)
            {
                angleType = new NumericValue(0);
            }
            // Negative angles are shifted by 360 first, so -90 becomes 270 and maps to quarter
            // turn 3.
            if (angleType.IntValue() < 0)
            {
                angleType.nqv(360 + angleType.IntValue());
            }
            return (Rotation2)(angleType.IntValue() / maxAngle);
        }

        /// <summary>
        /// Returns true when the dictionary has no matrix entry, or when its first four values are
        /// exactly 1, 0, 0, 1; the translation values are not checked, so a shifted matrix still
        /// counts.
        /// </summary>
        internal bool HasIdentityMatrix(PropertyBag3 context)
        {
            bool flag = false;
            if (context.ContainsKey2(StringResolver.Decode(-75501347)))
            {
                ObjectArray2 matrixArray = DocumentWriter2.UnwrapIndirect(context.GetValue(StringResolver.Decode(-75501347))) as ObjectArray2;
                if (matrixArray != null && matrixArray.GetCount() > 3 && matrixArray[0] != null && matrixArray[1] != null && matrixArray[2] != null && matrixArray[3] != null && (matrixArray[0] as NumericValue).FloatValue() == 1.0f && (matrixArray[1] as NumericValue).FloatValue() == 0.0f && (matrixArray[2] as NumericValue).FloatValue() == 0.0f && (matrixArray[3] as NumericValue).FloatValue() == 1.0f)
                {
                    flag = true;
                }
            }
            else
            {
                flag = true;
            }
            return flag;
        }

        internal int GetRotationAngle(MatrixTransform3 matrix)
        {
            int rotationAngle = 0;
            // Reads the angle from two elements of the text matrix and folds it into 0, 90, 180 or
            // 270. For example, Elements[2] = -1 and Elements[0] = 0 give atan2 = -90, which maps
            // to 90; any other rounded angle is returned as is.
            rotationAngle = (int)Math.Round(Math.Atan2(matrix.GetMatrix().Elements[2], matrix.GetMatrix().Elements[0]) * 180 / Math.PI);
            switch (rotationAngle)
            {
                case -180:
                    rotationAngle = 180;
                    break;
                case -90:
                    rotationAngle = 90;
                    break;
                case 90:
                    rotationAngle = 270;
                    break;
            }
            return rotationAngle;
        }

        /// <summary>
        /// Corrects a rectangle for the rotation of the current text matrix and for the element's
        /// own Rotation. The replay flag selects the branches that rely only on the given
        /// rectangle; without it the stored rectangle is read and some branches also swap width and
        /// height.
        /// </summary>
        protected RectangleF AdjustRectangle(RectangleF rectangle, DocumentCanvas page,
            PdfPage3 ctm, bool replay)
        {
            RectangleF newRect = rectangle;
            ObjectArray2 rect = null;
            float x = rectangle.X;
            float y = rectangle.Y;
            float width = rectangle.Width;
            float height = rectangle.Height;

            if (replay == false)
            {
                // The stored rectangle is read into newRect only when replay is false; only the
                // 270-degree canvas branch uses it afterwards.
                rect = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75575781))) as ObjectArray2;
                if (rect != null)
                {
                    newRect = rect.GetBounds();
                }
            }

            if (page != null)
            {
                int angle = GetRotationAngle(page.GetCurrentRecord().GetTextMatrix());

                if (page is PdfPage4)
                {
                    // On a PDF page only one case changes anything: an unrotated matrix with the
                    // element turned by a quarter turn. Width and height swap and the top edge is
                    // kept; for example, (10, 20, 100, 40) becomes (10, -40, 40, 100), and -40 +
                    // 100 = 60 = 20 + 40.
                    if (angle == 0 && replay == false && (Rotation == Rotation2.RotateAngle90 || Rotation == Rotation2.RotateAngle270))
                    {
                        x = rectangle.X;
                        y = rectangle.Y + rectangle.Height - rectangle.Width;
                        width = rectangle.Height;
                        height = rectangle.Width;
                    }
                }
                else if (page is PageElement)
                {
                    if (angle == 90)
                    {
                        // Each canvas rotation first writes a MoveTo by the ctm size and a
                        // SetLeading with the angle to the current record, before the coordinates
                        // are computed.
                        page.GetCurrentRecord().MoveTo(ctm.GetHeight(), 0);
                        page.GetCurrentRecord().SetLeading(90);
                        if (replay == true || Rotation == Rotation2.RotateAngle180)
                        {
                            x = rectangle.X;
                            SizeF newSize = page.__n2233a72ebfd72adeb1235ea9();
                            y = -(newSize.Height - rectangle.Y - rectangle.Height);
                        }
                        else
                        {
                            x = rectangle.X;
                            SizeF newSize = page.__n2233a72ebfd72adeb1235ea9();
                            y = -(newSize.Height - (rectangle.Height + rectangle.Y) + (rectangle.Width - ctm.GetHeight()));
                            width = rectangle.Height;
                            height = rectangle.Width;
                        }
                    }
                    else if (angle == 180)
                    {
                        page.GetCurrentRecord().MoveTo(ctm.GetWidth(), ctm.GetHeight());
                        page.GetCurrentRecord().SetLeading(180);
                        if (replay == true)
                        {
                            SizeF newsize = page.__n2233a72ebfd72adeb1235ea9();
                            x = -(newsize.Width - (rectangle.X + rectangle.Width));
                            newsize = page.__n2233a72ebfd72adeb1235ea9();
                            y = -(newsize.Height - rectangle.Y - rectangle.Height);
                        }
                        else
                        {
                            SizeF newsize = page.__n2233a72ebfd72adeb1235ea9();
                            x = -(newsize.Width - (rectangle.X + ctm.GetWidth()));
                            newsize = page.__n2233a72ebfd72adeb1235ea9();
                            y = -(newsize.Height - rectangle.Y - ctm.GetHeight());

                            // A quarter-turned element on a half-turned canvas also swaps width
                            // and height and moves y by the difference between the two sides.
                            if (Rotation == Rotation2.RotateAngle90 || Rotation == Rotation2.RotateAngle270)
                            {
                                newsize = page.__n2233a72ebfd72adeb1235ea9();
                                y = -(newsize.Height - rectangle.Y - ctm.GetHeight()) - (rectangle.Width - rectangle.Height);
                                width = rectangle.Height;
                                height = rectangle.Width;
                            }
                        }
                    }
                    else if (angle == 270)
                    {
                        page.GetCurrentRecord().MoveTo(0, ctm.GetWidth());
                        page.GetCurrentRecord().SetLeading(270);
                        if (replay == true || Rotation == Rotation2.RotateAngle180)
                        {
                            SizeF newsize = page.__n2233a72ebfd72adeb1235ea9();
                            x = -(newsize.Width - rectangle.X - rectangle.Width);
                            y = rectangle.Y;
                        }
                        else
                        {
                            SizeF newsize = page.__n2233a72ebfd72adeb1235ea9();
                            x = -(newsize.Width - newRect.X - ctm.GetWidth());
                            y = rectangle.Y + rectangle.Height - rectangle.Width;
                            width = rectangle.Height;
                            height = rectangle.Width;
                        }
                    }
                    else if (angle == 0 && replay == false)
                    {
                        // Same top-edge-preserving swap as the page case, used on canvases when no
                        // matrix rotation is present.
                        if (Rotation == Rotation2.RotateAngle90 || Rotation == Rotation2.RotateAngle270)
                        {
                            x = rectangle.X;
                            y = rectangle.Y + rectangle.Height - rectangle.Width;
                            width = rectangle.Height;
                            height = rectangle.Width;
                        }
                    }
                }
            }

            return new RectangleF(x, y, width, height);
        }

        /// <summary>
        /// Writes a matrix that moves the bounding box origin to zero; for a box starting at (10,
        /// 20) the matrix is [1 0 0 1 -10 -20]. Without a box array nothing is written.
        /// </summary>
        internal void ApplyBoundingBoxMatrix(PropertyBag3 context)
        {
            ObjectArray2 box = context.GetValue(StringResolver.Decode(-75622485)) as ObjectArray2;
            if (box != null)
            {
                float[] matrix = new float[] { 1f, 0f, 0f, 1f, -(box[0] as NumericValue).FloatValue(), -(box[1] as NumericValue).FloatValue() };
                context[StringResolver.Decode(-75501347)] = new ObjectArray2(matrix);
            }
        }

        private RectangleF ComputeRectangle()
        {
            // Starts from the bottom edge of the cached bounds, since the stored rectangle is
            // anchored there.
            RectangleF rect = new RectangleF(bounds.X, bounds.Bottom, bounds.Width, bounds.Height);
            ObjectArray2 offsets = null;
            SizeF size = new SizeF(0f, 0f);
            if (parentDocument != null)
            {
                ShapeContainer container = parentDocument.GetDocument();
                // On a page the point is mapped by the page's container.
                rect.Location = container.TransformPoint(ParentDocument, rect.Location);
                offsets = GetOffsetArray(parentDocument, offsets);
            }
            else if (layout != null)
            {
                size = layout.__n2233a72ebfd72adeb1235ea9();
                // On a canvas the y axis is flipped against the canvas height; for height 792 and
                // bounds (10, 20, 100, 50), the bottom is 70 and y becomes 722.
                rect.Y = size.Height - bounds.Bottom;
                offsets = GetOffsetArray(layout, offsets);
            }
            // Offsets are added only when the array has more than two entries and its first two
            // values are not both zero.
            if (offsets != null && offsets.GetCount() > 2 && offsets[0] != null && offsets[1] != null)
            {
                if ((offsets[0] as NumericValue).FloatValue() != 0f || (offsets[1] as NumericValue).FloatValue() != 0f)
                {
                    rect.X = rect.X + (offsets[0] as NumericValue).FloatValue();
                    rect.Y = rect.Y + (offsets[1] as NumericValue).FloatValue();
                }
            }
            return rect;
        }

        /// <summary>
        /// True only when the host's annotation array holds a reference to this element. On success
        /// the connector is registered as a side effect, so every redraw also keeps the connector
        /// listed.
        /// </summary>
        private bool CheckInAnnotations()
        {
            bool found = false;
            ObjectArray2 annotations = null;
            if (ParentDocument != null && ParentDocument.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
            {
                annotations = DocumentWriter2.UnwrapIndirect(ParentDocument.GetDocumentNode().GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
                if (annotations != null && annotations.Contains(new ValueReference(this)))
                {
                    found = true;
                }
            }
            else if (ParentLayout != null && ParentLayout.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75575491)))
            {
                annotations = DocumentWriter2.UnwrapIndirect(ParentLayout.GetDocumentNode().GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;
                if (annotations != null && annotations.Contains(new ValueReference(this)))
                {
                    found = true;
                }
            }
            if (found)
            {
                RegisterConnector();
            }
            return found;
        }

        /// <summary>
        /// Returns the array under the first of two keys, or else the second; when neither is
        /// present, the array passed in is returned unchanged.
        /// </summary>
        private ObjectArray2 GetOffsetArray(DocumentCanvas page, ObjectArray2 offsets)
        {
            if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623388)))
            {
                offsets = DocumentWriter2.UnwrapIndirect(page.GetDocumentNode().GetValue(StringResolver.Decode(-75623388))) as ObjectArray2;
            }
            else if (page.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623370)))
            {
                offsets = DocumentWriter2.UnwrapIndirect(page.GetDocumentNode().GetValue(StringResolver.Decode(-75623370))) as ObjectArray2;
            }
            return offsets;
        }

        internal Margins GetStyleSet()
        {
            // Replaces the cached margins only when the whole chain from the page to its margins
            // is non-null; otherwise the default or last value is returned.
            if (ParentDocument != null && ParentDocument.GetDocument() != null && ParentDocument.GetDocument().GetBaseFormat() != null && ParentDocument.GetDocument().GetBaseFormat().rvk() != null)
            {
                styleSet = ParentDocument.GetDocument().GetBaseFormat().rvk();
            }
            return styleSet;
        }

        /// <summary>
        /// Locks the element when its canvas has both lists, at least one of them is non-empty, and
        /// at least one has a refresh pending; this method never unlocks.
        /// </summary>
        protected void RefreshLockState()
        {
            if (ParentLayout != null)
            {
                AnnotationList selection = ParentLayout.GetSelectionModel();
                AnnotationList renderer = ParentLayout.GetRenderer();
                if (renderer != null)
                {
                    if (selection != null)
                    {
                        if (renderer.GetCount() > 0 || selection.GetCount() > 0)
                        {
                            if (selection.GetRefreshPending() || renderer.GetRefreshPending())
                            {
                                SetLocked(true);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the direction of the line in degrees, in the range 0 to 360. Examples: (0, 0) to
        /// (1, 1) gives 45; to (-1, 1), atan gives -45 and adding 180 gives 135; to (1, -1), -45 +
        /// 180 - 180 = -45, wrapped to 315; to (-1, -1), 45 + 180 = 225. A vertical line divides by
        /// zero, so GetLineBounds handles it before calling here.
        /// </summary>
        internal double GetLineAngle(float startX, float startY, float endX, float endY)
        {
            double angle = 0;
            angle = Math.Atan((double)(endY - startY) / (endX - startX)) * (180 / Math.PI);
            if ((endX - startX) < 0 || (endY - startY) < 0)
            {
                angle = angle + 180;
            }
            if ((endX - startX) > 0 && (endY - startY) < 0)
            {
                angle = angle - 180;
            }
            if (angle < 0)
            {
                angle = angle + 360;
            }
            return angle;
        }

        /// <summary>
        /// Works out the bounds of a two-point line including its offset, caps and end markers; any
        /// vertex array that does not have exactly four entries returns the current Rectangle.
        /// coordArray must hold at least two entries, because the first two sizes are read by
        /// index.
        /// </summary>
        internal RectangleF GetLineBounds(int[] vertices, int arrowLength, int lineCap, int borderWidth, ObjectArray2 coordArray, double alterNum)
        {
            RectangleF newRect = this.Rectangle;
            float[] crossPoint;
            double lingeAngle;
            List<PointF> pointArray;
            float[] crossOffSet = new float[2];
            int lineTemp;
            int i;
            BezierPath rectPoints;
            float[] startDot;
            float[] endDot;
            float[] crossStartDot;
            float[] crossEndDot;
            float newOffSet;
            if (vertices != null)
            {
                if (vertices.Length == 4)
                {
                    float startX = vertices[0];
                    float startY = vertices[1];
                    float endX = vertices[2];
                    float endY = vertices[3];
                    double Angle = 0;
                    // Vertical lines get 90 when pointing up and 270 otherwise, avoiding the
                    // division inside GetLineAngle.
                    if ((endX - startX) == 0)
                    {
                        if (endY > startY)
                        {
                            Angle = 90;
                        }
                        else
                        {
                            Angle = 270;
                        }
                    }
                    else
                    {
                        Angle = GetLineAngle(startX, startY, endX, endY);
                    }
                    lineTemp = 0;
                    lingeAngle = 0;
                    // A negative cap value turns the direction around by 180 degrees and is used
                    // as a positive distance.
                    if (lineCap < 0)
                    {
                        lineTemp = -lineCap;
                        lingeAngle = Angle + 180;
                    }
                    else
                    {
                        lineTemp = lineCap;
                        lingeAngle = Angle;
                    }

                    float[] startPoint = new float[] { startX, startY };
                    float[] endPoint = new float[] { endX, endY };

                    // A non-zero border width shifts the caller's vertex array itself, truncated
                    // to integers, by the border width at right angles to the line; the caller
                    // sees the shifted points.
                    if (borderWidth != 0)
                    {
                        float[] newStartPoint = MovePoint(startPoint, (lingeAngle + 90), borderWidth);
                        float[] newEndPoint = MovePoint(endPoint, (lingeAngle + 90), borderWidth);
                        vertices[0] = (int)newStartPoint[0];
                        vertices[1] = (int)newStartPoint[1];
                        vertices[2] = (int)newEndPoint[0];
                        vertices[3] = (int)newEndPoint[1];
                    }
                    // Both ends are offset at right angles to the line: by cap plus border for the
                    // base points, and by arrow length on top of that for the outer points.
                    startDot = MovePoint(startPoint, (lingeAngle + 90), lineTemp + borderWidth);
                    endDot = MovePoint(endPoint, (lingeAngle + 90), lineTemp + borderWidth); 

                    crossStartDot = MovePoint(startPoint, (lingeAngle + 90), arrowLength + lineTemp + borderWidth); 
                    crossEndDot = MovePoint(endPoint, (lingeAngle + 90), arrowLength + lineTemp + borderWidth);
                    
                    pointArray = new List<System.Drawing.PointF>();
                    
                    for (i = 0; i < coordArray.GetCount(); i++)
                    {
                        // Each end marker gets a fixed size pair from its name; two names grow
                        // with alterNum, unknown names or non-name entries give (0, 0).
                        PdfName style = coordArray[i] as PdfName;
                        PointF pointf = new PointF();
                        if (style != null)
                        {
                            string switch_on = style.GetName().ToString();
                            if (switch_on == StringResolver.Decode(-75575337) ||
                                switch_on == StringResolver.Decode(-75575328) ||
                                switch_on == StringResolver.Decode(-75576145))
                            {
                                pointf.X = 3;
                                pointf.Y = 3;
                            }
                            else if (switch_on == StringResolver.Decode(-75576135) ||
                                switch_on == StringResolver.Decode(-75576247))
                            {
                                pointf.X = 1;
                                pointf.Y = 5;
                            }
                            else if (switch_on == StringResolver.Decode(-75576225) ||
                                switch_on == StringResolver.Decode(-75576212))
                            {
                                pointf.X = 9 + (float)(alterNum / 2);
                                pointf.Y = 5 + (float)(alterNum / 2);
                            }
                            else if (switch_on == StringResolver.Decode(-75637022))
                            {
                                pointf.X = 5;
                                pointf.Y = 9;
                            }
                            else if (switch_on == StringResolver.Decode(-75576205))
                            {
                                pointf.X = 1;
                                pointf.Y = 3;
                            }
                            else
                            {
                                pointf.X = 0;
                                pointf.Y = 0;
                            }
                        }
                        pointArray.Add(pointf);
                    }
                    crossPoint = new float[2];
                    crossOffSet = new float[2];
                    // For steep lines, within 45 degrees of vertical, the X and Y sizes swap so
                    // the larger extent goes across the line.
                    if ((lingeAngle >= 45 && lingeAngle <= 135) || (lingeAngle >= 225 && lingeAngle <= 315))
                    {
                        crossPoint[0] = pointArray[0].Y;
                        crossOffSet[0] = pointArray[0].X;
                        crossPoint[1] = pointArray[1].Y;
                        crossOffSet[1] = pointArray[1].X;
                    }
                    else
                    {
                        crossPoint[0] = pointArray[0].X;
                        crossOffSet[0] = pointArray[0].Y;
                        crossPoint[1] = pointArray[1].X;
                        crossOffSet[1] = pointArray[1].Y;
                    }
                    newOffSet = Math.Max(crossOffSet[0], crossOffSet[1]);
                    // The box grows outward from whichever end has the smaller x, and is then
                    // widened to cover the shifted vertices and the outer offset points.
                    if (startDot[0] == Math.Min(startDot[0], endDot[0]))
                    {
                        startDot[0] = startDot[0] - crossPoint[0] * (float)alterNum;
                        endDot[0] = endDot[0] + crossPoint[1] * (float)alterNum;
                        startDot[0] = Math.Min(startDot[0], (float)vertices[0]);
                        startDot[0] = Math.Min(startDot[0], crossStartDot[0]);
                        endDot[0] = Math.Max(endDot[0], (float)vertices[2]);
                        endDot[0] = Math.Max(endDot[0], crossEndDot[0]);
                    }
                    else
                    {
                        startDot[0] = startDot[0] + crossPoint[0] * (float)alterNum;
                        endDot[0] = endDot[0] - crossPoint[1] * (float)alterNum;
                        startDot[0] = Math.Max(startDot[0], (float)vertices[0]);
                        startDot[0] = Math.Max(startDot[0], crossStartDot[0]);
                        endDot[0] = Math.Min(endDot[0], (float)vertices[2]);
                        endDot[0] = Math.Min(endDot[0], crossEndDot[0]);
                    }
                    // The y extent is widened by the larger of the two offsets in the same way,
                    // then clamped against the vertices and the outer points.
                    if (startDot[1] == Math.Min(startDot[1], endDot[1]))
                    {
                        startDot[1] = startDot[1] - newOffSet * (float)alterNum;
                        endDot[1] = endDot[1] + newOffSet * (float)alterNum;
                        startDot[1] = Math.Min(startDot[1], (float)vertices[1]);
                        startDot[1] = Math.Min(startDot[1], crossStartDot[1]);
                        endDot[1] = Math.Max(endDot[1], (float)vertices[3]);
                        endDot[1] = Math.Max(endDot[1], crossEndDot[1]);
                    }
                    else
                    {
                        startDot[1] = startDot[1] + newOffSet * (float)alterNum;
                        endDot[1] = endDot[1] - newOffSet * (float)alterNum;
                        startDot[1] = Math.Max(startDot[1], (float)vertices[1]);
                        startDot[1] = Math.Max(startDot[1], crossStartDot[1]);
                        endDot[1] = Math.Min(endDot[1], (float)vertices[3]);
                        endDot[1] = Math.Min(endDot[1], crossEndDot[1]);
                    }
                    rectPoints = new BezierPath();
                    rectPoints.AddLine(startDot[0], startDot[1], endDot[0], endDot[1]);
                    // The bounds of the line from the adjusted start to the adjusted end give the
                    // final rectangle.
                    newRect = rectPoints.Bounds();
                }
            }
            return newRect;
        }

        internal PageCanvas CreateRenderer()
        {
            PageCanvas action = null;
            if (Binding != null)
            {
                PrintableElement element = Binding;
                // An element without a path gets one made of a fixed prefix and a new GUID, so
                // each bound element has a unique path before rendering.
                if (element.Path() == null)
                {
                    element.Path(StringResolver.Decode(-75576306) + Guid.NewGuid().ToString());
                }

                DocumentCanvas pdfPage;
                if (ParentDocument == null)
                {
                    pdfPage = ParentLayout;

                }
                else
                {
                    pdfPage = ParentDocument;
                }
                action = element.RenderNode(pdfPage);
            }
            return action;
        }

        /// <summary>
        /// Moves a point by the given distance in the given direction.
        /// </summary>
        /// <param name="point">The source point.</param>
        /// <param name="rotateAngle">The direction in degrees.</param>
        /// <param name="ratio">The distance.</param>
        /// <returns>The destination point.</returns>
        internal float[] MovePoint(float[] point, double rotateAngle, double ratio)
        {
            // For example, the point (0, 0) moved at 90 degrees by 2 ends near (0, 2); negative
            // distances move the other way.
            double angle = (Math.PI / 180);
            return new float[]{point[0] + (float)(Math.Cos(rotateAngle * angle) * ratio),
                point[1] + (float)(Math.Sin(rotateAngle * angle) * ratio)};
        }

        /// <summary>
        /// Draws the marker named in points at each end of a line: index 0 uses start and every
        /// later index uses end. Y values are negated when drawing, so shapes are computed with y
        /// up and painted with y down.
        /// </summary>
        internal void DrawLineEndings(float[] start, float[] end, PageCanvas layer, double rotateAngle,
            Pen2 borderPen, CloneableNode rectFill, ObjectArray2 points, double borderWidth)
        {
            PdfName endingType;

            float[] startPoint = new float[2];
            // A zero border width still sizes markers as if it were 1, but drops the pen so the
            // shapes are only filled.
            if (borderWidth == 0)
            {
                borderWidth = 1;
                borderPen = null;
            }
            if (rectFill is ColorStyle)
            {
                // An empty fill colour is treated as no fill, so closed shapes are outlined only.
                if ((rectFill as ColorStyle).GetColor().IsEmpty())
                {
                    rectFill = null;
                }
            }

            for (int j = 0; j < points.GetCount(); j++)
            {
                endingType = points[j] as PdfName;
                if (j == 0)
                {
                    startPoint = start;
                }
                else
                {
                    startPoint = end;
                }

                if (endingType != null)
                {
                    string switch_on_name = endingType.GetName().ToString();
                    if (switch_on_name == StringResolver.Decode(-75575337))
                    {
                        // Square marker centred on the end point, with a side of 6 times the
                        // border width.
                        System.Drawing.RectangleF borderRect = new System.Drawing.RectangleF(startPoint[0] - (float)(3 * borderWidth), -(startPoint[1] + (float)(3 * borderWidth)), (float)(6 * borderWidth), (float)(6 * borderWidth));
                        layer.PaintRectangle(borderPen, rectFill, borderRect);
                    }
                    else if (switch_on_name == StringResolver.Decode(-75575328))
                    {
                        System.Drawing.RectangleF borderRect1 = new System.Drawing.RectangleF(startPoint[0] - (float)(3 * borderWidth), -(startPoint[1] + (float)(3 * borderWidth)), (float)(6 * borderWidth), (float)(6 * borderWidth));
                        layer.PaintEllipse(borderPen, rectFill, borderRect1);
                    }
                    else if (switch_on_name == StringResolver.Decode(-75576135))
                    {
                        // Open arrowhead: two strokes 9 border widths long at 30 degrees on either
                        // side; the far end uses 150 so the head points the other way. The tip is
                        // pulled one border width along the line.
                        int arrowAngle1;
                        if (j == 0)
                        {
                            arrowAngle1 = 30;
                        }
                        else
                        {
                            arrowAngle1 = 150;
                        }
                        double elementOffset = (9 * borderWidth);
                        float[] cStart;
                        if (j == 0)
                        {
                            cStart = MovePoint(startPoint, rotateAngle, borderWidth);
                        }
                        else
                        {
                            cStart = MovePoint(startPoint, rotateAngle, -borderWidth);
                        }
                        float[] arrow1 = MovePoint(cStart, (rotateAngle + arrowAngle1), elementOffset);
                        float[] arrow2 = MovePoint(cStart, (rotateAngle - arrowAngle1), elementOffset);
                        BezierPath stack = new BezierPath(borderPen);
                        stack.AddLine(cStart[0], -(cStart[1]), arrow1[0], -(arrow1[1]));
                        stack.AddLine(cStart[0], -(cStart[1]), arrow2[0], -(arrow2[1]));
                        layer.StrokePath(borderPen, stack);
                    }
                    else if (switch_on_name == StringResolver.Decode(-75576247))
                    {
                        // Same geometry as the open arrowhead but closed and filled as a triangle.
                        int arrowAngle = 0;
                        if (j == 0)
                        {
                            arrowAngle = 30;
                        }
                        else
                        {
                            arrowAngle = 150;
                        }
                        double elementOffset1 = (9 * borderWidth);
                        float[] Startpoint;
                        if (j == 0)
                        {
                            Startpoint = MovePoint(startPoint, rotateAngle, borderWidth);
                        }
                        else
                        {
                            Startpoint = MovePoint(startPoint, rotateAngle, -borderWidth);
                        }
                        float[] arraw1 = MovePoint(Startpoint, (rotateAngle + arrowAngle), elementOffset1);
                        float[] arraw2 = MovePoint(Startpoint, (rotateAngle - arrowAngle), elementOffset1);
                        System.Drawing.PointF[] pdfPointFArray = new System.Drawing.PointF[]{
                            new System.Drawing.PointF(Startpoint[0], -(Startpoint[1])), 
                            new System.Drawing.PointF(arraw1[0], -(arraw1[1])),
                            new System.Drawing.PointF(arraw2[0], -(arraw2[1]))
                        };

                        layer.PaintPolyline(borderPen, rectFill, pdfPointFArray);
                    }
                    else if (switch_on_name == StringResolver.Decode(-75576225))
                    {
                        // Reversed arrowhead: the angles and the tip shift are swapped against the
                        // arrowhead cases, so it points away from the line.
                        int arrowAngle3 = 0;
                        if (j == 0)
                        {
                            arrowAngle3 = 150;
                        }
                        else
                        {
                            arrowAngle3 = 30;
                        }
                        double elementOffset3 = (9 * borderWidth);
                        float[] cStart3;
                        if (j == 0)
                        {
                            cStart3 = MovePoint(startPoint, rotateAngle, -borderWidth);
                        }
                        else
                        {
                            cStart3 = MovePoint(startPoint, rotateAngle, borderWidth);
                        }
                        float[] arrow4 = MovePoint(cStart3, (rotateAngle + arrowAngle3), elementOffset3);
                        float[] arrow5 = MovePoint(cStart3, (rotateAngle - arrowAngle3), elementOffset3);
                        BezierPath xPath = new BezierPath(borderPen);
                        xPath.AddLine(cStart3[0], -(cStart3[1]), arrow4[0], -(arrow4[1]));
                        xPath.AddLine(cStart3[0], -(cStart3[1]), arrow5[0], -(arrow5[1]));
                        layer.StrokePath(borderPen, xPath);
                    }
                    else if (switch_on_name == StringResolver.Decode(-75576212))
                    {
                        int arrowAngle6 = 0;
                        if (j == 0)
                        {
                            arrowAngle6 = 150;
                        }
                        else
                        {
                            arrowAngle6 = 30;
                        }
                        double elementOffset6 = (9 * borderWidth);
                        float[] elementSigN6;
                        if (j == 0)
                        {
                            elementSigN6 = MovePoint(startPoint, rotateAngle, -borderWidth);
                        }
                        else
                        {
                            elementSigN6 = MovePoint(startPoint, rotateAngle, borderWidth);
                        }
                        float[] arrow11 = MovePoint(elementSigN6, (rotateAngle + arrowAngle6), elementOffset6);
                        float[] arrow12 = MovePoint(elementSigN6, (rotateAngle - arrowAngle6), elementOffset6);
                        System.Drawing.PointF[] path = new System.Drawing.PointF[] {
                            new System.Drawing.PointF(elementSigN6[0], -(elementSigN6[1])),
                            new System.Drawing.PointF(arrow11[0], -(arrow11[1])),
                            new System.Drawing.PointF(arrow12[0], -(arrow12[1]))
                        };
                        layer.PaintPolyline(borderPen, rectFill, path);
                    }
                    else if (switch_on_name == StringResolver.Decode(-75637022))
                    {
                        // Slash marker: two segments 9 border widths long at 60 and -120 degrees
                        // from the line direction, forming one straight stroke through the end
                        // point.
                        double ElementOffset9 = (9 * borderWidth);
                        float[] elementSigmaSta9 = MovePoint(startPoint, rotateAngle + 60, ElementOffset9);
                        float[] elementSigmaEnd9 = MovePoint(startPoint, rotateAngle - 120, ElementOffset9);
                        layer.DrawLineSegment(borderPen, startPoint[0], -(startPoint[1]), elementSigmaSta9[0], -(elementSigmaSta9[1]));
                        layer.DrawLineSegment(borderPen, startPoint[0], -(startPoint[1]), elementSigmaEnd9[0], -(elementSigmaEnd9[1]));
                    }
                    else if (switch_on_name == StringResolver.Decode(-75576145))
                    {
                        // Diamond with corners 3 border widths from the end point along the page
                        // axes; it does not turn with the line.
                        double elementOffsetDiamond = (3 * borderWidth);
                        float[] diamondLeft = MovePoint(startPoint, 180, elementOffsetDiamond);
                        float[] diamondUp = MovePoint(startPoint, 90, elementOffsetDiamond);
                        float[] diamondRight = MovePoint(startPoint, 0, elementOffsetDiamond);
                        float[] diamondDown = MovePoint(startPoint, -90, elementOffsetDiamond);
                        System.Drawing.PointF[] diamond = new System.Drawing.PointF[]{
                            new System.Drawing.PointF(diamondLeft[0], -(diamondLeft[1])),
                            new System.Drawing.PointF(diamondUp[0], -(diamondUp[1])),
                            new System.Drawing.PointF(diamondRight[0], -(diamondRight[1])),
                            new System.Drawing.PointF(diamondDown[0], -(diamondDown[1]))
                        };
                        layer.PaintPolyline(borderPen, rectFill, diamond);
                    }
                    else if (switch_on_name == StringResolver.Decode(-75576205))
                    {
                        // Short bar at right angles to the line, 3 border widths on each side of
                        // the end point.
                        double elementOffset2 = (3 * borderWidth);
                        float[] arraw3 = MovePoint(startPoint, (rotateAngle + 90), elementOffset2);
                        float[] arraw4 = MovePoint(startPoint, (rotateAngle - 90), elementOffset2);
                        layer.DrawLineSegment(borderPen, arraw3[0], -(arraw3[1]), arraw4[0], -(arraw4[1]));
                    }
                }
            }
        }

        private void RegisterConnector()
        {
            // Three subtypes never register a connector.
            if (GetProperties() != null && GetProperties().ContainsKey2(StringResolver.Decode(-75527467)))
            {
                PdfName borderStyle = DocumentWriter2.UnwrapIndirect(GetProperties().GetValue(StringResolver.Decode(-75527467))) as PdfName;
                if (borderStyle != null)
                {
                    if (borderStyle.GetName() == StringResolver.Decode(-75575408) || borderStyle.GetName() == StringResolver.Decode(-75576315) || borderStyle.GetName() == StringResolver.Decode(-75576303))
                    {
                        return;
                    }
                }
            }
            // An owned connector is added to the host's annotation list only when its own subtype
            // matches the expected name. The flag on the list is raised only around AddItem, and
            // the connector then leaves ownedElements so it is not added again.
            if (Connector() != null && ownedElements.Contains(Connector()))
            {
                bool isActivated = false;
                PdfName BorderStyle;
                if (Connector().GetProperties() != null)
                {
                    if (Connector().GetProperties().ContainsKey2(StringResolver.Decode(-75527467)))
                    {
                        BorderStyle = DocumentWriter2.UnwrapIndirect(Connector().GetProperties().GetValue(StringResolver.Decode(-75527467))) as PdfName;
                        if (BorderStyle != null)
                        {
                            isActivated = BorderStyle.GetName() == StringResolver.Decode(-75575358);
                        }
                    }

                }
                if (isActivated && ParentDocument != null && !ParentDocument.EnsureAnnotations().Contains(Connector()))
                {
                    ParentDocument.EnsureAnnotations().aese = true;
                    ParentDocument.EnsureAnnotations().AddItem(Connector());
                    ParentDocument.EnsureAnnotations().aese = false;
                    ownedElements.Remove(Connector());
                    return;
                }
                if (isActivated && ParentLayout != null && !ParentLayout.GetRenderer().Contains(Connector()))
                {
                    ParentLayout.GetRenderer().aese = true;
                    ParentLayout.GetRenderer().AddItem(Connector());
                    ParentLayout.GetRenderer().aese = false;
                    ownedElements.Remove(Connector());
                    return;
                }
            }
            else if ((ParentLayout != null) && this is SerializableNode)
            {
                ContentElement anno = (this as SerializableNode).__nb0e07aee1c5fbacecada3bbb();
                if (anno != null && anno is SelectionOverlay)
                {
                    ParentLayout.GetRenderer().aese = true;
                    ParentLayout.GetRenderer().AddItem(anno);
                    ParentLayout.GetRenderer().aese = false;
                }
            }
        }
    }
}
