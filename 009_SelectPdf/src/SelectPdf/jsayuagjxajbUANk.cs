/*
 * Exposes a document's page layout as reusable templates and draws positioned text onto them.
 * PdfTemplateCollection fetches the layout once in its constructor, and every accessor wraps a
 * layout item in a new PdfTemplate. Apart from its name, a PdfTemplate holds no state of its own:
 * it forwards every size, dock, anchor and page-display property to the wrapped item. Adding an
 * element to a template renders it at once on the item's render surface. PdfTextElement copies its
 * settings into a render context, draws its text through the canvas graphics, and returns the text
 * that did not fit; layout and drawing failures are rethrown as PdfDocumentException carrying the
 * inner message.
 */
using System; using System.Text; using System.Collections; using System.Collections.Generic; using SelectPdf; using System.Web;
namespace SelectPdf {
    /// <summary>
    /// Template.
    /// </summary>
    public class PdfTemplate : PdfCanvas {
        /// <summary>
        /// Initializes a new instance.
        /// (template is created by PdfTemplateCollection class)
        /// </summary>
        internal static PdfTemplate Wrap(LayoutItem2 item) {
            // Each call makes a new wrapper, and auay is set to the item's render surface, which
            // Render later reads as the graphics context. Two wrappers of one item share all the
            // item's properties but not LFN, because the name lives only on the wrapper.
            PdfTemplate template = new PdfTemplate(); template.layoutItem = item; template.auay = item.GetRenderSurface(); return template; }
        /// <summary>
        /// Gets or sets the width of this template (in points).
        /// </summary>
        public float Width { get { return layoutItem.Width(); } set { layoutItem.Width(value); } }
        /// <summary>
        /// Gets or sets the height of this template (in points).
        /// </summary>
        public float Height { get { return layoutItem.Height(); } set { layoutItem.Height(value); } }
        /// <summary>
        /// Gets or sets the dimensions of this template (in points).
        /// </summary>
        public System.Drawing.RectangleF Bounds { get { return layoutItem.Bounds(); } set { layoutItem.Bounds(value); } }
        /// <summary>
        /// Gets or sets the docking position of this template.
        /// </summary>
        public PdfTemplateDocking Docking { get { return PdfEnumConverter.ToPdfTemplateDocking(layoutItem.Dock()); } set { layoutItem.Dock(PdfEnumConverter.ToLocalTemplateDocking(value)); } }
        /// <summary>
        /// Gets or sets the anchoring position of this template.
        /// </summary>
        public PdfTemplateAnchoring Anchoring { get { return PdfEnumConverter.ToPdfTemplateAnchoring(layoutItem.Anchor()); } set { layoutItem.Anchor(PdfEnumConverter.ToLocalTemplateAnchoring(value)); } }
        /// <summary>
        /// Gets or sets a value that determines whether this template is displayed on odd pages (header/footer only).
        /// </summary>
        public bool DisplayOnOddPages { get { return layoutItem.AllowResize(); } set { layoutItem.AllowResize(value); } }
        /// <summary>
        /// Gets or sets a value that determines whether this template is displayed on even pages (header/footer only).
        /// </summary>
        public bool DisplayOnEvenPages { get { return layoutItem.AllowMove(); } set { layoutItem.AllowMove(value); } }
        /// <summary>
        /// Gets or sets a value that determines whether this template is displayed on the first page (header/footer only).
        /// </summary>
        public bool DisplayOnFirstPage { get { return layoutItem.Selectable(); } set { layoutItem.Selectable(value); } }
        /// <summary>
        /// Gets or sets the first page number (header/footer only).
        /// </summary>
        public int FirstPageNumber { get { return layoutItem.FirstIndexOffset()+1; } set { layoutItem.FirstIndexOffset(value-1); } }
        /// <summary>
        /// Gets or sets the total pages offset (header/footer only).
        /// </summary>
        public int TotalPagesOffset { get { return layoutItem.CountOffset(); } set { layoutItem.CountOffset(value); } }
        /// <summary>
        /// Gets or sets a value that determines whether this template is drawn in front of the document's content.
        /// </summary>
        public bool Foreground { get { return layoutItem.Visible(); } set { layoutItem.Visible(value); } }
        /// <summary>
        /// Gets or sets a value that determines whether this template is displayed behind the actual document's content.
        /// </summary>
        public bool Background { get { return layoutItem.Hidden(); } set { layoutItem.Hidden(value); } }
        /// <summary>
        /// Gets or sets a name for this template, passed on to html elements added to it.
        /// </summary>
        public string LFN { get { return name; } set { name = value; } }

        /// <summary>
        /// Logically adds another element at the end of this template (header/footer).
        /// </summary>
        /// <returns>Information about this operation.</returns>
        public override PdfRenderingResult Add(PdfPageElement element) {
            // Only HTML elements get the template name, and they get it before rendering so it is
            // in place while they draw. The name is null unless LFN was set on this same wrapper
            // instance.
            if (element is PdfHtmlElement) (element as PdfHtmlElement).LogFileName = LFN;
            // Drawing happens now, on this template's surface, and the element's own result is
            // returned unchanged.
            return element.Render(this);
        }

        /// <summary>
        /// The wrapped item is the only store for every property except LFN, and is internal so the
        /// collection's Header and Footer setters can pass it back to the layout. Most properties
        /// map one-to-one to an item flag. FirstPageNumber is kept zero-based: setting 1 stores
        /// offset 0, and reading adds 1 back.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        internal LayoutItem2 layoutItem;
        /// <summary>
        /// Held per wrapper, so a template obtained again from the collection starts with a null
        /// name.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string name;
    }

    /// <summary>
    /// Defines a template collection.
    /// </summary>
    public class PdfTemplateCollection {
        /// <summary>
        /// Returns an enumerator that iterates through the templates of this collection.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator() { return new TemplateEnumerator(this); }

        /// <summary>
        /// Gets a template from this collection.
        /// </summary>
        public PdfTemplate this[int index] { get {
            // Nothing is cached; every read goes to the layout and allocates a new wrapper.
            LayoutItem2 item;
            // Any failure from the layout, such as an index out of range, becomes a
            // PdfDocumentException, and the original exception type is lost.
            try { item = layout[index];
            } catch (Exception ex) { throw new PdfDocumentException(string.Format(StringResolver.Decode(-75913435), ex.Message)); }
            // A null slot in the layout yields null rather than a wrapper.
            if (item == null) return null; return PdfTemplate.Wrap(item); } }
        /// <summary>
        /// Gets the number of templates from this collection.
        /// </summary>
        public int Count { get {
            // Counted afresh on each read by asking the layout.
            try { return layout.ItemCount();
            } catch (Exception ex) { throw new PdfDocumentException(string.Format(StringResolver.Decode(-75914001), ex.Message)); } } }
        /// <summary>
        /// Gets/sets the header template.
        /// </summary>
        public PdfTemplate Header { get { if (layout != null && layout.Header() != null) return PdfTemplate.Wrap(layout.Header()); return null;
            } set { try { layout.SetHeader(value.layoutItem);
                } catch (Exception ex) { throw new PdfDocumentException(string.Format(StringResolver.Decode(-75914088), ex.Message)); } } }

        /// <summary>
        /// Gets/sets the footer template.
        /// </summary>
        public PdfTemplate Footer { get { if (layout != null && layout.Footer() != null) return PdfTemplate.Wrap(layout.Footer());
                // Header and Footer getters both return null when the layout is null or has no
                // such item. Their setters dereference value inside the try, so assigning null
                // surfaces as a PdfDocumentException.
                return null;
            } set { try { layout.SetFooter(value.layoutItem);
                } catch (Exception ex) { throw new PdfDocumentException(string.Format(StringResolver.Decode(-75914163), ex.Message)); } } }

        /// <summary>
        /// Adds a new template.
        /// </summary>
        public PdfTemplate Add(float width, float height) {
            // Passes only a size, so where the item is placed is decided by the layout's
            // AddSizedItem.
            LayoutItem2 item;
            // Both Add overloads report failure through the same message resource.
            try { item = layout.AddSizedItem(new System.Drawing.SizeF(width, height));
            } catch (Exception ex) { throw new PdfDocumentException(string.Format(StringResolver.Decode(-75914122), ex.Message)); }
            // The returned wrapper starts with a null LFN.
            return PdfTemplate.Wrap(item); }
        /// <summary>
        /// Adds a new template.
        /// </summary>
        public PdfTemplate Add(System.Drawing.RectangleF bounds) { LayoutItem2 item;
            // Here the caller fixes both position and size through the rectangle.
            try { item = layout.AddBoundedItem(bounds);
            } catch (Exception ex) { throw new PdfDocumentException(string.Format(StringResolver.Decode(-75914122), ex.Message)); }
            return PdfTemplate.Wrap(item); }


        /// <summary>
        /// Adapts the layout's item enumerator. Each step turns any failure into a
        /// PdfDocumentException with a fixed message and no inner details.
        /// </summary>
        private sealed class TemplateEnumerator : System.Collections.IEnumerator {
            public TemplateEnumerator(PdfTemplateCollection templates) { collection = templates;
                // The inner enumerator is taken once, at construction. A null layout or failing
                // Items call therefore fails here, before MoveNext.
                try { inner = templates.layout.Items().GetEnumerator(); }
                catch { throw new PdfDocumentException(StringResolver.Decode(-75913718));} }
            /// <summary>
            /// Forwards directly to the inner enumerator, which alone determines when iteration
            /// ends.
            /// </summary>
            public bool MoveNext() { try { return inner.MoveNext();
                } catch { throw new PdfDocumentException(StringResolver.Decode(-75913665));} }
            /// <summary>
            /// Reset depends on the inner enumerator supporting it; if it throws, the failure is
            /// wrapped too.
            /// </summary>
            public void Reset() {
                try { inner.Reset(); }
                catch { throw new PdfDocumentException(StringResolver.Decode(-75913223));} }
            /// <summary>
            /// Every read of Current builds a new PdfTemplate, so two reads of one position give
            /// different objects.
            /// </summary>
            public object Current { get {
                // The cast requires every layout item to be a LayoutItem2; any other item type
                // surfaces as a wrapped exception.
                try { return PdfTemplate.Wrap((LayoutItem2)inner.Current);
                } catch { throw new PdfDocumentException(StringResolver.Decode(-75913312));} } }

            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            System.Collections.IEnumerator inner;
            [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
            PdfTemplateCollection collection;
        }
        /// <summary>
        /// Only the document creates collections. The layout is fetched once through
        /// doc.aubs.use(), and a null document or failing call becomes a PdfDocumentException with
        /// the inner message.
        /// </summary>
        internal PdfTemplateCollection(PdfDocument doc) { try { document = doc; layout = doc.aubs.use(); return;
            } catch (System.Exception ex) { throw new PdfDocumentException(string.Format(StringResolver.Decode(-75913349), ex.Message));} }

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfDocument document;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PageLayout3 layout;
    }

    /// <summary>
    /// Defines a text element.
    /// </summary>
    public class PdfTextElement : PdfElement {
        /// <summary>
        /// Creates an instance of this element.
        /// </summary>
        public PdfTextElement(float x, float y, float width, float height, string text, PdfFont font, PdfColor color) {
            // Text is assigned through its property, so the stored value has already gone through
            // the setter's replacements. multiLine is switched on here, while a negative width or
            // height passed in is kept for Render to interpret.
            this.x = x; this.y = y; Text = text; this.font = font; ForeColor = color; multiLine = true; this.width = width; this.height = height; }
        /// <summary>
        /// Gets/sets the horizontal text align.
        /// </summary>
        public PdfTextHorizontalAlign HorizontalAlign { get { return horizontalAlign; } set { horizontalAlign = value; } }
        /// <summary>
        /// Gets/sets the vertical text align.
        /// </summary>
        public PdfTextVerticalAlign VerticalAlign { get { return verticalAlign; } set { verticalAlign = value; } }
        /// <summary>
        /// Gets/sets the right to left text flow.
        /// </summary>
        public bool RightToLeft { get { return rightToLeft; } set { rightToLeft = value; } }
        /// <summary>
        /// Gets/sets the character spacing.
        /// </summary>
        public float CharacterSpacing { get { return characterSpacing; } set { characterSpacing = value; } }
        /// <summary>
        /// Gets/sets the word spacing.
        /// </summary>
        public float WordSpacing { get { return wordSpacing; } set { wordSpacing = value; } }
        /// <summary>
        /// Gets/sets the leading.
        /// </summary>
        public float Leading { get { return leading; } set { leading = value; } }
        /// <summary>
        /// Gets/sets the clip rectangle.
        /// </summary>
        public System.Drawing.RectangleF ClipRectangle { get { return clipRectangle; } set { clipRectangle = value; } }
        /// <summary>
        /// Gets/sets the direction.
        /// </summary>
        public float Direction { get { return direction; } set { direction = value; } }
        /// <summary>
        /// Gets/sets the text rise.
        /// </summary>
        public float TextRise { get { return textRise; } set { textRise = value; } }
        /// <summary>
        /// Gets/sets the text.
        /// </summary>
        public string Text { get { try { return text.Replace(StringResolver.Decode(-75918181), StringResolver.Decode(-75914194)).Replace(StringResolver.Decode(-75918191), StringResolver.Decode(-75914190)); } catch { return text; } } set { try { text = value.Replace(StringResolver.Decode(-75914194), StringResolver.Decode(-75918181)).Replace(StringResolver.Decode(-75914190), StringResolver.Decode(-75918191)); } catch { text = value; } } }

        /// <summary>
        /// Gets/sets the X coordinate.
        /// </summary>
        public float X { get { return x; } set { x = value; } }
        /// <summary>
        /// Gets/sets the Y coordinate.
        /// </summary>
        public float Y { get { return y; } set { y = value; } }
        /// <summary>
        /// Gets/sets the width.
        /// </summary>
        public float Width { get { return width; } set { width = value; } }
        /// <summary>
        /// Gets/sets the height.
        /// </summary>
        public float Height { get { return height; } set { height = value; } }
        /// <summary>
        /// Gets/sets the font.
        /// </summary>
        public PdfFont Font { get { return font; } set { font = value; } }

        /// <summary>
        /// Configures the render options from this element's settings, draws on the canvas, and
        /// packages the leftover text. Width may be rewritten during the call.
        /// </summary>
        internal override PdfRenderingResult Render(PdfCanvas canvas) {
            // aucw receives the graphics before any option is set, and everything below writes
            // into the options object obtained from aucv.
            IGraphicsContext graphics = canvas.auay; RenderContext2 options = aucv; aucw(graphics);
            // Multi-line breaking needs both textBreak and multiLine. Their defaults, from the
            // field initializer and the constructor, are both true; if either is false the text is
            // cropped instead.
            if (textBreak && multiLine) options.__n8d1df3847bd84dd5784ded8e(RenderMode.MultiLineTextBreak);
            else options.__n8d1df3847bd84dd5784ded8e(RenderMode.Cropping);
            // The public alignment enums are converted to the local types the options object
            // accepts.
            options.__n8d1df3847bd84dd5784ded8e(PdfEnumConverter.ToLocalTextHorizontalAlign(HorizontalAlign));
            options.__n8d1df3847bd84dd5784ded8e(PdfEnumConverter.ToLocalTextVerticalAlign(VerticalAlign));
            // Spacing values pass through unchanged, including the -1 defaults of Leading and
            // TextRise.
            options.__n90e5446d4a6f826cf2a8cbae(RightToLeft); options.__n96b50746db64451b04daf9ec(CharacterSpacing);
            options.__nbfc147af524e750f918e5b8c(WordSpacing); options.__nada73f94f59e20098064ee22(Leading);
            options.__n81da62e3594cc8345df11f48(Direction); options.__ne18b235e2afca138596878ef(TextRise);
            // Starts empty, but is replaced below by whatever the drawing call returns.
            string remaining = string.Empty;
            // A negative width means "to the right edge of the canvas", for example a client width
            // of 500 with x 50 gives 450. The result is written back to the field, so Width then
            // returns 450 and later renders reuse it.
            if (width < 0) width = canvas.ClientRectangle.Width - x;
            // A negative height draws from the point with no height bound; otherwise the text is
            // confined to the box. A null font fails inside the try and is rethrown as a
            // PdfDocumentException.
            try { if (height < 0) remaining = graphics.DrawStringAtXYClipped(x, y, width, text, font.fontHandle, options, clipRectangle);
                else remaining = graphics.DrawStringInBoxClippedStyled(x, y, width, height, text, font.fontHandle, options, clipRectangle);
            } catch (Exception ex) { throw new PdfDocumentException(string.Format(StringResolver.Decode(-75913786), ex.Message)); }
            // The page index and bounds are read from the options after drawing, so they reflect
            // this render.
            return new PdfTextElementRenderingResult(remaining, options.__nbcd8f4b83ab3c92358e58a0d(), options.__n5468f3cc1d5f9e40e9eab106()); }

        /// <summary>
        /// Stored in converted form: the Text setter swaps two pairs of resource strings and the
        /// getter reverses them. A null value makes Replace throw, so null is stored as is.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string text;
        /// <summary>
        /// The -1 defaults mean "not fixed" to Render, though the public constructor always
        /// overwrites both.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float x, y, width = -1, height = -1;
        /// <summary>
        /// Passed to both drawing calls alongside the box; its default is an empty rectangle.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.RectangleF clipRectangle;
        /// <summary>
        /// Only its fontHandle is used when drawing.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfFont font;
        /// <summary>
        /// multiLine defaults to false and is set to true by the public constructor. Together with
        /// textBreak it selects the render mode.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool multiLine, textBreak = true;
        /// <summary>
        /// Enum fields start at their zero members until set.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfTextHorizontalAlign horizontalAlign;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfTextVerticalAlign verticalAlign;
        /// <summary>
        /// rightToLeft, characterSpacing, wordSpacing and direction start at zero, while leading
        /// and textRise start at -1. Each is handed to the render options on every render.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool rightToLeft; [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float characterSpacing; [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float wordSpacing; [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float leading = -1; [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float direction; [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float textRise = -1;
    }

    /// <summary>
    /// Defines the information retured after adding a text element.
    /// </summary>
    public class PdfTextElementRenderingResult : PdfRenderingResult {
        /// <summary>
        /// Leaves page index and bounds at the base class defaults.
        /// </summary>
        internal PdfTextElementRenderingResult(string remaining) { remainingText = remaining; }
        /// <summary>
        /// This is the constructor Render uses, with the page index and bounds taken from the
        /// render options.
        /// </summary>
        internal PdfTextElementRenderingResult(string remaining, int pageIndex, System.Drawing.RectangleF bounds) : base(pageIndex, bounds) { remainingText = remaining; }
        /// <summary>
        /// Gets the remaining text (if the add operation had to cut the text).
        /// </summary>
        public string RemainingText { get { return remainingText; } }

        /// <summary>
        /// Holds whatever the drawing call returned as unfitted text.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string remainingText;
    }
}
