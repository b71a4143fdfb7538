/*
 * Builds one page entry of the output file and keeps its size, orientation, margins, header,
 * footer and side bars in step. A bounds rectangle holds the full page, and a cached content size
 * is derived from it by subtracting the margins and any visible header, footer and bar; every
 * setter that affects these calls UpdateContentSize. The header, footer and bars fall back to the
 * document's shared page layout unless the page sets its own. When the page is written or copied,
 * EnsureLayout builds the contents array once, layering background layout items, the page's own
 * payload, foreground items and then the bars. EnsureRequiredEntries and WriteChildEntries then
 * add any missing entries, and rotation is looked up up the chain of parent tables.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal class DocumentPage : NamedObjectTable, PdfPage2, ILayoutMetrics, PdfOwnedObject, System.IDisposable {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public bool isFixed;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    protected System.Drawing.SizeF contentSize;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    protected LocalPageOrientation orientation;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    protected ShapeBounds bounds;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    protected PdfObject dataSource;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool headerHidden;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool footerHidden;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool leftBarHidden;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool rightBarHidden;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private LayoutItem2 header;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private LayoutItem2 footer;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private LayoutItem2 leftBar;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private LayoutItem2 rightBar;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfArray childElements;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ComponentBase margins;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private IGraphicsContext renderer;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private BufferedPayload pageRange;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool layoutDone;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool disposed;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Document2 document;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private DocumentPage parentPage;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Margins2 pageMargins = Margins2.Zero();

    /// <summary>
    /// Both document and items are required; Initialize then sets portrait, the A4 default size,
    /// margins and change handlers.
    /// </summary>
    public DocumentPage(Document2 document, ItemSet items, Margins2 initialMargins) {
        if (document == null) {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        if (items == null) {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        this.document = document;
        dataSource = items;
        this.Initialize(initialMargins);
    }

    /// <summary>
    /// An empty size keeps the A4 default set by Initialize.
    /// </summary>
    public DocumentPage(Document2 document, ItemSet items, System.Drawing.SizeF size, Margins2 initialMargins) : this(document, items, initialMargins) {
        if (!size.IsEmpty) {
            this.SetSize(size);
        }
    }

    /// <summary>
    /// Runs after the size is set, and SetSize has already derived an orientation from it, so a
    /// different value here swaps the sides: 842x595 becomes landscape, then asking for portrait
    /// yields 595x842.
    /// </summary>
    public DocumentPage(Document2 document, ItemSet items, System.Drawing.SizeF size, LocalPageOrientation pageOrientation, Margins2 initialMargins) : this(document, items, size, initialMargins) {
        this.SetOrientation(pageOrientation);
    }

    /// <summary>
    /// Copy path used by CloneForDocument; it skips Initialize, so the caller must supply bounds,
    /// margins, the payload and handlers.
    /// </summary>
    protected DocumentPage(Document2 document, NamedObjectTable source) : base(source) {
        if (source == null) {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        this.document = document;
    }

    /// <summary>
    /// Returns the cached value; it is not recomputed on read.
    /// </summary>
    public float GetContentHeight() {
        do {
            return this.contentSize.Height;
        } while (false);
    }

    public float GetContentWidth() {
        do {
            return this.contentSize.Width;
        } while (false);
    }

    public System.Drawing.SizeF GetContentSize() {
        for (;;) {
            return this.contentSize;
        }
    }

    /// <summary>
    /// Sets bounds and content size as a pair without calling UpdateContentSize or deriving
    /// orientation, so the caller must pass values that agree.
    /// </summary>
    internal void SetBounds(System.Drawing.RectangleF rect, System.Drawing.SizeF size) {
        bounds = new ShapeBounds(rect);
        contentSize = size;
    }

    public System.Drawing.SizeF GetSize() {
        for (;;) {
            return this.bounds.GetSize();
        }
    }

    /// <summary>
    /// Builds a new bounds only when the size really changes, so repeated calls with the same size
    /// keep the content size and orientation as they are. The content size is recomputed first.
    /// UpdateOrientation then derives the orientation from the new shape. Because that orientation
    /// matches the shape, ApplyOrientation keeps the dimensions: 500x700 becomes portrait and stays
    /// 500x700.
    /// </summary>
    public void SetSize(System.Drawing.SizeF size) {
        if (bounds == null || bounds.GetSize() != size) {
            bounds = new ShapeBounds(size);
            this.UpdateContentSize();
            this.UpdateOrientation(bounds);
        }
    }

    public bool IsFixed() {
        for (;;) {
            return isFixed;
        }
    }

    public void SetFixed(bool value) {
        isFixed = value;
    }

    public DocumentPage GetParentPage() {
        for (;;) {
            return this.parentPage;
        }
    }

    public void SetParentPage(DocumentPage page) {
        parentPage = page;
    }

    /// <summary>
    /// isFixed takes priority over the stored flag; the footer and bar getters below follow the
    /// same rule.
    /// </summary>
    public virtual bool IsHeaderHidden() {
        if (isFixed) {
            do {
                return true;
            } while (false);
        }

        do {
            return this.headerHidden;
        } while (false);
    }

    /// <summary>
    /// Recomputes the content size only when the flag actually changes; the other three bar setters
    /// work the same way.
    /// </summary>
    public virtual void SetHeaderHidden(bool hidden) {
        if (headerHidden != hidden) {
            headerHidden = hidden;
            this.UpdateContentSize();
        }
    }

    public virtual bool IsFooterHidden() {
        if (isFixed) {
            return true;
        }

        do {
            return this.footerHidden;
        } while (false);
    }

    public virtual void SetFooterHidden(bool hidden) {
        if (footerHidden != hidden) {
            footerHidden = hidden;
            this.UpdateContentSize();
        }
    }

    public virtual bool IsLeftBarHidden() {
        if (isFixed) {
            return true;
        }

        do {
            return this.leftBarHidden;
        } while (false);
    }

    public virtual void SetLeftBarHidden(bool hidden) {
        if (leftBarHidden != hidden) {
            leftBarHidden = hidden;
            this.UpdateContentSize();
        }
    }

    public virtual bool IsRightBarHidden() {
        if (isFixed) {
            return true;
        }

        do {
            return this.rightBarHidden;
        } while (false);
    }

    public virtual void SetRightBarHidden(bool hidden) {
        if (rightBarHidden != hidden) {
            rightBarHidden = hidden;
            this.UpdateContentSize();
        }
    }

    /// <summary>
    /// A page-level header wins; otherwise the shared layout's header is returned, which may itself
    /// be null.
    /// </summary>
    public virtual LayoutItem2 GetHeader() {
        do {
            if (header != null) {
                return this.header;
            }
        } while (false);

        do {
            return GetDocument().GetPageLayout().Header();
        } while (false);
    }

    /// <summary>
    /// The item is tagged as a header and taken out of the shared layout list. Without that removal
    /// RenderElements would also draw it, on every page. DrawBars draws it for this page only.
    /// </summary>
    public virtual void SetHeader(LayoutItem2 item) {
        if (ReferenceEquals(header, item) == false) {
            this.header = item;
            header.BarKind(BarPosition.Header);

            if (this.GetDocument().GetPageLayout().Items().Contains(header)) {
                this.GetDocument().GetPageLayout().Items().Remove(header);
            }

            this.UpdateContentSize();
        }
    }

    public virtual LayoutItem2 GetFooter() {
        do {
            if (footer != null) {
                return this.footer;
            }
        } while (false);

        do {
            return GetDocument().GetPageLayout().Footer();
        } while (false);
    }

    /// <summary>
    /// Same steps as SetHeader, for the footer slot.
    /// </summary>
    public virtual void SetFooter(LayoutItem2 item) {
        if (ReferenceEquals(this.footer, item) == false) {
            this.footer = item;
            this.footer.BarKind(BarPosition.Footer);

            if (this.GetDocument().GetPageLayout().Items().Contains(footer)) {
                this.GetDocument().GetPageLayout().Items().Remove(footer);
            }

            this.UpdateContentSize();
        }
    }

    public virtual LayoutItem2 GetLeftBar() {
        do {
            if (leftBar != null) {
                return this.leftBar;
            }
        } while (false);

        do {
            return GetDocument().GetPageLayout().LeftBar();
        } while (false);
    }

    /// <summary>
    /// Same steps as SetHeader, for the left bar slot.
    /// </summary>
    public virtual void SetLeftBar(LayoutItem2 item) {
        if (ReferenceEquals(leftBar, item) == false) {
            this.leftBar = item;
            this.leftBar.BarKind(BarPosition.LeftBar);

            if (this.GetDocument().GetPageLayout().Items().Contains(leftBar)) {
                GetDocument().GetPageLayout().Items().Remove(leftBar);
            }

            this.UpdateContentSize();
        }
    }

    public virtual LayoutItem2 GetRightBar() {
        do {
            if (rightBar != null) {
                return this.rightBar;
            }
        } while (false);

        do {
            return GetDocument().GetPageLayout().RightBar();
        } while (false);
    }

    /// <summary>
    /// Same steps as SetHeader, for the right bar slot.
    /// </summary>
    public virtual void SetRightBar(LayoutItem2 item) {
        if (object.ReferenceEquals(rightBar, item) == false) {
            this.rightBar = item;
            this.rightBar.BarKind(BarPosition.RightBar);

            if (this.GetDocument().GetPageLayout().Items().Contains(this.rightBar)) {
                this.GetDocument().GetPageLayout().Items().Remove(this.rightBar);
            }

            this.UpdateContentSize();
        }
    }

    public LocalPageOrientation GetOrientation() {
        for (;;) {
            return this.orientation;
        }
    }

    /// <summary>
    /// Only a real change reorders the page's width and height through ApplyOrientation.
    /// </summary>
    public void SetOrientation(LocalPageOrientation value) {
        if (orientation != value) {
            this.orientation = value;
            this.ApplyOrientation(this.orientation);
        }
    }

    /// <summary>
    /// Created on first call, so the result is never null while the page is alive.
    /// </summary>
    public PdfArray GetChildElements() {
        if (childElements == null) {
            childElements = new PdfArray();
        }

        return this.childElements;
    }

    public void SetChildElements(PdfArray elements) {
        if (ReferenceEquals(childElements, elements) == false) {
            childElements = elements;
        }
    }

    public Margins2 GetPageMargins() {
        for (;;) {
            return this.pageMargins;
        }
    }

    /// <summary>
    /// Detaches OnMarginsChanged from the previous margins object before replacing it, then
    /// recomputes the content size against the new values.
    /// </summary>
    public void SetMargins(Margins2 value) {
        if (!ReferenceEquals(pageMargins, value)) {
            this.pageMargins.RemoveChangedHandler(new System.EventHandler(this.OnMarginsChanged));
            pageMargins = value;
            this.pageMargins.AddChangedHandler(new System.EventHandler(this.OnMarginsChanged));
            this.UpdateContentSize();
        }
    }

    public virtual ComponentBase GetMargins() {
        for (;;) {
            return this.margins;
        }
    }

    /// <summary>
    /// Null is rejected. The object is kept in the field and also written into the page table under
    /// its named entry.
    /// </summary>
    public virtual void SetMargins(ComponentBase value) {
        if (value == null) {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        if (object.ReferenceEquals(margins, value) == false) {
            margins = value;
            base[StringResolver.Decode(-75517609)] = (PdfObject)this.margins;
        }
    }

    /// <summary>
    /// Created on first call and bound to this page; AddPageMarker casts it to DocumentLayout.
    /// </summary>
    public virtual IGraphicsContext GetRenderer() {
        if (renderer == null) {
            renderer = new DocumentLayout(GetDocument(), this);
        }

        return this.renderer;
    }

    public BufferedPayload GetPageRange() {
        if (pageRange == null) {
            pageRange = CreatePayload();
        }

        return this.pageRange;
    }

    /// <summary>
    /// Shifts the page rectangle by the margins exactly as written: with rect (0,0,600,800) and
    /// margins Top 10, Left 20, Right 30, Bottom 40 the result is (10,-20,570,760).
    /// </summary>
    protected virtual ShapeBounds GetInnerBounds() {
        if (bounds == null) {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        System.Drawing.RectangleF rect = bounds.GetBounds();
        rect.X += GetPageMargins().Top();
        rect.Y -= GetPageMargins().Left();
        rect.Width -= GetPageMargins().Right();
        rect.Height -= GetPageMargins().Bottom();
        return new ShapeBounds(rect);
    }

    /// <summary>
    /// Always returns null in this class.
    /// </summary>
    protected internal FrameImageEncoder GetDefaultContent() {
        do {
            return null;
        } while (false);
    }

    /// <summary>
    /// Each of these four offsets adds one margin value to one bar extent. For example, Top 10 plus
    /// a visible left bar 50 wide gives 60. A hidden or absent bar counts as 0.
    /// </summary>
    public float GetWidthFactor() {
        return this.GetPageMargins().Top() + this.GetLeftBarWidth();
    }

    public float GetHeaderOffset() {
        return this.GetPageMargins().Left() + this.GetHeaderHeight();
    }

    public float GetLeftOffset() {
        return this.GetPageMargins().Right() + this.GetRightBarWidth();
    }

    public float GetTopOffset() {
        return this.GetPageMargins().Bottom() + this.GetFooterHeight();
    }

    /// <summary>
    /// Returns the child collection of the page payload, creating the payload if needed.
    /// </summary>
    public ImageFrameCollection GetBounds() {
        return this.GetPageRange().GetChildren();
    }

    /// <summary>
    /// Returns 0 when the header is absent or hidden, so UpdateContentSize subtracts nothing for
    /// it; the other size getters below follow the same rule.
    /// </summary>
    internal float GetHeaderHeight() {
        for (;;) {
            if (this.GetHeader() != null && !this.IsHeaderHidden()) {
                return this.GetHeader().Size().Height;
            }

            return 0f;
        }
    }
    internal float GetHeaderWidth() {
        if (GetHeader() != null && !IsHeaderHidden()) {
            return GetHeader().Size().Width;
        }

        do {
            return 0f;
        } while (false);
    }

    internal float GetFooterHeight() {
        if (GetFooter() != null && !IsFooterHidden())
            return GetFooter().Size().Height;
        else
            return 0f;
    }

    internal float GetFooterWidth() {
        if (GetFooter() != null && !IsFooterHidden())
            return GetFooter().Size().Width;
        else
            return 0f;
    }

    internal float GetLeftBarWidth() {
        if (GetLeftBar() != null && !IsLeftBarHidden())
            return GetLeftBar().Size().Width;
        else
            return 0f;
    }

    internal float GetRightBarWidth() {
        if (GetRightBar() != null && !IsRightBarHidden())
            return GetRightBar().Size().Width;
        else
            return 0f;
    }

    public Document2 GetDocument() {
        for (;;) {
            return this.document;
        }
    }

    /// <summary>
    /// Null is rejected so later GetDocument calls can dereference the result.
    /// </summary>
    public void SetDocument(Document2 value) {
        if (value == null) {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        this.document = value;
    }

    public bool IsDisposed() {
        return this.disposed;
    }

    /// <summary>
    /// Recomputed on every call from the table chain, so a parent's value is seen until this page
    /// sets its own.
    /// </summary>
    public LocalPageRotation GetRotation() {
        return this.ComputeRotation();
    }

    /// <summary>
    /// Stores the enum's integer value as a FixedValue under the rotation entry that
    /// ComputeRotation reads.
    /// </summary>
    public void SetRotation(LocalPageRotation rotation) {
        base[StringResolver.Decode(-75609468)] = (PdfObject)new FixedValue((long)(int)rotation);
    }

    /// <summary>
    /// Walks from this table up through each parent table and stops at the first one that holds a
    /// usable rotation. A WrappedSource yields its inner value, and a DoubleOperand's scale is
    /// truncated to an integer. Anything else is cast directly, and a failed cast or conversion is
    /// ignored so the walk goes on. With no value anywhere the result is 0. A negative value gets
    /// 360 added, so -90 gives 270.
    /// </summary>
    private LocalPageRotation ComputeRotation() {
        NamedObjectTable table = (NamedObjectTable)this;
        FixedValue rotation = null;
        while (table != null && rotation == null) {
            if (table.GetItem(StringResolver.Decode(-75609468)) is WrappedSource) {
                rotation = (FixedValue)((WrappedSource)table.GetItem(StringResolver.Decode(-75609468))).Inner();
            } else if (table.GetItem(StringResolver.Decode(-75609468)) is DoubleOperand) {
                try {
                    rotation = new FixedValue((long)(int)((DoubleOperand)table.GetItem(StringResolver.Decode(-75609468))).GetScale());
                } catch {
                }
            } else {
                try {
                    rotation = (FixedValue)table.GetItem(StringResolver.Decode(-75609468));
                } catch {
                }
            }

            // Follows the same named entry that SetDataSource and EnsureRequiredEntries fill with
            // the item set, resolving indirect references; the loop ends when that entry does not
            // resolve to a table.
            table = PdfWriter.ResolveIndirect(table.GetItem(StringResolver.Decode(-75609455))) as NamedObjectTable;
        }

        if (rotation == null) {
            rotation = new FixedValue(0L);
        }

        if (rotation.Value() < 0L) {
            rotation.Value(360L + rotation.Value());
        }

        return (LocalPageRotation)(int)rotation.Value();
    }

    /// <summary>
    /// Runs its body once. Margins and the page payload are disposed because the page created them,
    /// while the bars, child elements and renderer are only dropped. The pageMargins handler is
    /// detached so the margins no longer call back into this page.
    /// </summary>
    public override void Dispose() {
        if (disposed == false) {
            base.Dispose();

            if (header != null) {
                this.header = null;
            }

            if (footer != null) {
                this.footer = null;
            }

            if (leftBar != null) {
                this.leftBar = null;
            }

            if (rightBar != null) {
                this.rightBar = null;
            }

            if (childElements != null) {
                this.childElements = null;
            }

            if (margins != null) {
                this.margins.Dispose();
                this.margins = null;
            }

            if (renderer != null) {
                renderer = null;
            }

            if (pageRange != null) {
                this.pageRange.Dispose();
                this.pageRange = null;
            }

            if (pageMargins != null) {
                pageMargins.RemoveChangedHandler(new System.EventHandler(this.OnMarginsChanged));
                pageMargins = null;
            }

            if (document != null && document.GetPageLayout() != null) {
                document.GetPageLayout().RemoveChangedHandler(new System.EventHandler(this.OnLayoutChanged));
            }

            this.layoutDone = false;
            this.disposed = true;
        }
    }

    /// <summary>
    /// Returns the page that follows this one in the document's page tree. When this is the last
    /// page, a new page with the same size, orientation and margins is appended and returned. For
    /// example, on the third of three pages it adds a fourth.
    /// </summary>
    public ILayoutMetrics GetParentMetrics() {
        IItemCollection pages = this.GetDocument().GetPageTree();
        int index = pages.LastIndexOf(this);

        if (index != pages.Count - 1) {
            return this.GetDocument().GetPageTree()[index + 1] as ILayoutMetrics;
        }
        return this.GetDocument().AddPageWithSizeAndLayout(this.GetSize(), this.GetOrientation(), this.GetPageMargins()) as ILayoutMetrics;
    }

    /// <summary>
    /// Always throws here.
    /// </summary>
    public virtual ContentBlock CreateContent() {
        throw new System.NotSupportedException(StringResolver.Decode(-75894564));
    }

    /// <summary>
    /// The layout and entries are finished first so the copied table already holds the contents
    /// array and required entries. The copy gets the same bounds object and its own margins
    /// component. Its payload is rebuilt from this payload's table and bytes. AttachHandlers runs
    /// last because the protected constructor did not.
    /// </summary>
    internal DocumentPage CloneForDocument(Document2 targetDocument, ItemSet items) {
        EnsureLayout(true);
        EnsureRequiredEntries();
        WriteChildEntries();
        DocumentPage copy = new DocumentPage(targetDocument, (NamedObjectTable)this) {
            bounds = this.bounds,
            contentSize = this.contentSize, orientation = this.orientation
        };
        copy.SetDataSource((PdfObject)items);
        copy.SetMargins(new ComponentBase(GetMargins()));
        copy.pageRange = new BufferedPayload((NamedObjectTable)GetPageRange(), GetPageRange().ToBytes());
        copy.AttachHandlers();
        return copy;
    }

    /// <summary>
    /// A null writer is rejected. The same three preparation steps as CloneForDocument run before
    /// the base class writes the table, and EnsureLayout does its work only once.
    /// </summary>
    public override void WriteTo(CompressingWriter writer) {
        if (writer == null) {
            throw new System.Exception(StringResolver.Decode(-75901133));
        }

        this.EnsureLayout(true);
        this.EnsureRequiredEntries();
        this.WriteChildEntries();
        base.WriteTo(writer);
    }

    /// <summary>
    /// Does the same cleanup as Dispose after base.Release, but leaves pageMargins and its handler
    /// in place; it also marks the page disposed.
    /// </summary>
    public override void Release() {
        base.Release(); if (header != null) {
            this.header = null;
        }

        if (footer != null) {
            this.footer = null;
        }

        if (leftBar != null) {
            this.leftBar = null;
        }

        if (rightBar != null) {
            this.rightBar = null;
        }

        if (childElements != null) {
            this.childElements = null;
        }

        if (margins != null) {
            margins.Dispose();
            margins = null;
        }

        if (renderer != null) {
            renderer = null;
        }

        if (pageRange != null) {
            pageRange.Dispose();
            pageRange = null;
        }

        layoutDone = false;
        disposed = true;
    }

    /// <summary>
    /// Writes each element of the contents entry through the given writer.
    /// </summary>
    internal void ApplyEnvironment(CompressingWriter writer) {
        this.WriteContents(writer);
    }

    private void OnLayoutChanged(object sender, System.EventArgs e) {
        this.UpdateContentSize();
    }

    /// <summary>
    /// Keeps the cached content size in step when the margins object reports a change.
    /// </summary>
    private void OnMarginsChanged(object sender, System.EventArgs e) {
        this.UpdateContentSize();
    }

    /// <summary>
    /// Also writes the source wrapped under the named entry that ComputeRotation follows to reach
    /// the parent.
    /// </summary>
    private void SetDataSource(PdfObject source) {
        this.dataSource = source;
        this.SetNamed(StringResolver.Decode(-75609455), (PdfObject)new WrappedSource(source));
    }

    /// <summary>
    /// Draws the shared layout items into a fresh payload. Only if something was drawn is the
    /// payload wrapped and inserted: at index 0 for the background pass, at the end for the
    /// foreground pass. A null or empty layout list inserts nothing.
    /// </summary>
    protected void InsertPageElements(PdfArray elements, bool background, bool drawAll) {
        if (elements == null) {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        ShapeCollection items = GetDocument().GetPageLayout().Items();

        if (items != null) {
            if (items.Count > 0) {
                BufferedPayload payload = this.CreatePayload();
                if (this.RenderElements(background, payload, drawAll)) {
                    WrappedSource wrapped = this.WrapPayload(payload);
                    int position = background ? 0 : elements.Count;
                    elements.InsertItem(position, (PdfObject)wrapped);
                }
            }
        }
    }

    /// <summary>
    /// Points pageRange at the given payload for the loop, so anything drawn through GetPageRange
    /// lands there. The finally block restores the previous payload even if a DrawTo throws.
    /// Calling GetPageRange first also creates the page's own payload if it did not exist. Returns
    /// true when at least one item passed ShouldDraw.
    /// </summary>
    protected bool RenderElements(bool background, BufferedPayload payload, bool drawAll) {
        if (payload == null) {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        int i;
        LayoutItem2 item;
        ShapeCollection items = GetDocument().GetPageLayout().Items();
        bool drawn = false;
        BufferedPayload previous = null;

        try {
            previous = GetPageRange();
            this.pageRange = payload;

            int count = items.Count;
            for (i = 0; i < count; i++) {
                item = items[i];

                if (this.ShouldDraw(item, background)) {
                    item.DrawTo(this, drawAll);
                    this.AddLinks(item);
                    drawn = true;
                }
            }
        } finally {
            this.pageRange = previous;
        }

        return drawn;
    }

    /// <summary>
    /// Registers one clickable area per text item of a DrawingElement view. The area's position is
    /// the item's rectangle location plus the text's offset, and its size is the text's own. For
    /// example, an item at (100,50) with text bounds (10,5,80,12) gives the area (110,55,80,12).
    /// Other view types add nothing.
    /// </summary>
    private void AddLinks(LayoutItem2 item) {
        DrawingElement element = item.GetView() as DrawingElement;

        if (element != null) {
            foreach (PositionedText text in element.GetTextItems()) {
                RectangleF rect = item.ComputeRect(this);
                float itemX = rect.Location.X;
                rect = text.Bounds();
                float x = itemX + rect.X;
                rect = item.ComputeRect(this);
                float itemY = rect.Location.Y;
                rect = text.Bounds();
                PointF location = new PointF(x, itemY + rect.Y);
                rect = text.Bounds();
                float width = rect.Width;
                rect = text.Bounds();
                RectangleF area = new RectangleF(location, new SizeF(width, rect.Height));
                this.document.AddShape((PdfPage2)this, area, text.Text());
            }
        }
    }

    /// <summary>
    /// With size 600x800, margins Top 20, Left 30, Right 20, Bottom 30, a 50-wide left bar and a
    /// 40-high header, the content size is 510x700; hidden bars count as 0.
    /// </summary>
    protected void UpdateContentSize() {
        float width = GetSize().Width - GetPageMargins().Top() - GetPageMargins().Right() - GetLeftBarWidth() - GetRightBarWidth();
        float height = GetSize().Height - GetPageMargins().Left() - GetPageMargins().Bottom() - GetHeaderHeight() - GetFooterHeight();
        contentSize = new System.Drawing.SizeF(width, height);
    }

    /// <summary>
    /// Portrait puts the shorter side in width and the longer in height, and landscape does the
    /// opposite, so 842x595 made portrait becomes 595x842. The existing bounds object is resized in
    /// place, then the content size is recomputed.
    /// </summary>
    protected void ApplyOrientation(LocalPageOrientation value) {
        float width, height;
        System.Drawing.SizeF size;

        if (value == LocalPageOrientation.Portrait) {
            size = GetSize();
            float sizeWidth = size.Width;
            System.Drawing.SizeF current = GetSize();

            do {
                float smaller = System.Math.Min(sizeWidth, size.Height);
                size = current;
                width = smaller;
                size = GetSize();
                float otherWidth = size.Width;
                size = GetSize();
                height = System.Math.Max(otherWidth, size.Height);
            } while (false);
        } else {
            size = GetSize();
            float sizeWidth = size.Width;
            size = GetSize();
            height = System.Math.Min(sizeWidth, size.Height);
            size = GetSize();
            float otherWidth = size.Width;
            size = GetSize();
            width = System.Math.Max(otherWidth, size.Height);
        }

        this.ResizeBounds(new System.Drawing.SizeF(width, height));
        this.UpdateContentSize();
    }

    /// <summary>
    /// Width less than height gives portrait; an equal width and height gives landscape.
    /// </summary>
    protected void UpdateOrientation(ShapeBounds shape) {
        if (shape == null) {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        bool portrait = shape.GetWidth() < shape.GetHeight();
        this.SetOrientation(portrait ? LocalPageOrientation.Portrait : LocalPageOrientation.Landscape);
    }

    private BufferedPayload CreatePayload() {
        return new BufferedPayload();
    }

    /// <summary>
    /// Adds a sibling page of the same size and orientation. It gets a new Margins2 built from this
    /// page's four values, so the two pages do not share one margins object, and the same hidden
    /// flags.
    /// </summary>
    internal PdfPage2 CreateChildPage() {
        Document2 owner = GetDocument();
        System.Drawing.SizeF size = GetSize();
        DocumentPage page = owner.AddPageWithOrientation(size, GetOrientation()) as DocumentPage;
        page.SetMargins(new Margins2(GetPageMargins().Top(), GetPageMargins().Left(), GetPageMargins().Right(), GetPageMargins().Bottom()));
        page.SetHeaderHidden(IsHeaderHidden());
        page.SetFooterHidden(IsFooterHidden());
        page.SetLeftBarHidden(IsLeftBarHidden());
        page.SetRightBarHidden(IsRightBarHidden());
        return page;
    }

    /// <summary>
    /// Order decides drawing order, since later entries paint over earlier ones. WrapContents may
    /// bracket the existing entries first. Background items then go to the front, the page payload
    /// follows the existing entries, and foreground items go last. With existing [a], the result is
    /// [background, a, page payload, foreground]. The bars are drawn after the array is stored.
    /// </summary>
    internal void EnsureLayout(bool drawAll) {
        if (!layoutDone) {
            PdfArray contents = this.GetChildCollection();

            if (contents == null) {
                contents = new PdfArray();
            }

            this.WrapContents(contents);
            this.InsertPageElements(contents, true, drawAll);
            WrappedSource wrapped = this.WrapPayload(this.GetPageRange());
            contents.AddItem((PdfObject)wrapped);
            this.InsertPageElements(contents, false, drawAll);
            this.SetNamed(StringResolver.Decode(-75671123), (PdfObject)contents);
            this.DrawBars();
            layoutDone = true;
        }
    }

    /// <summary>
    /// Subscribes to layout and margins changes so the cached content size follows them.
    /// </summary>
    private void AttachHandlers() {
        PageLayout3 layout = this.GetDocument().GetPageLayout();
        layout.AddChangedHandler(new System.EventHandler(this.OnLayoutChanged));
        this.GetPageMargins().RemoveChangedHandler(new System.EventHandler(this.OnMarginsChanged));
        this.GetPageMargins().AddChangedHandler(new System.EventHandler(this.OnMarginsChanged));
    }

    /// <summary>
    /// Does nothing when the payload is empty. Otherwise a clip rectangle goes first among its
    /// children, built as x = Top, y = Bottom, width = page width minus Top and Right, height =
    /// page height minus Bottom and Left. For a 600x800 page with all margins 10 that is
    /// (10,10,580,780).
    /// </summary>
    protected virtual void AddPageMarker() {
        if (GetPageRange().GetLength() > 0L || GetPageRange().GetChildren().Count > 0) {
            float x = GetPageMargins().Top();
            float y = GetPageMargins().Bottom();
            float width = this.GetSize().Width - GetPageMargins().Top() - GetPageMargins().Right();
            float height = this.GetSize().Height - GetPageMargins().Bottom() - GetPageMargins().Left();
            Annotation clip = (this.GetRenderer() as DocumentLayout).CreateClipRectangle(x, y, width, height);
            this.GetPageRange().GetChildren().InsertItem(0, (PdfObject)clip);
        }
    }

    /// <summary>
    /// Draws only the per-page bar overrides, always with drawAll true; shared bar items are drawn
    /// in RenderElements, and ShouldDraw makes the two sets exclusive.
    /// </summary>
    private void DrawBars() {
        if (!IsHeaderHidden() && this.header != null) {
            header.DrawTo(this, true);
            this.AddLinks(header);
        }

        if (!IsFooterHidden() && this.footer != null) {
            footer.DrawTo(this, true);
            AddLinks(footer);
        }

        if (!IsLeftBarHidden() && this.leftBar != null) {
            leftBar.DrawTo(this, true);
            AddLinks(leftBar);
        }

        if (!IsRightBarHidden() && this.rightBar != null) {
            rightBar.DrawTo(this, true);
            AddLinks(rightBar);
        }
    }

    /// <summary>
    /// Changes the existing bounds object in place, so bounds must not be null.
    /// </summary>
    private void ResizeBounds(System.Drawing.SizeF size) {
        this.bounds.SetWidth(size.Width);
        this.bounds.SetHeight(size.Height);
    }

    /// <summary>
    /// Order matters: orientation and margins exist before SetSize reads them. The named key entry
    /// is added only if missing. The page keeps the result of Clone on the caller's margins, not
    /// the caller's object. AttachHandlers runs last, so it attaches to those final margins.
    /// </summary>
    private void Initialize(Margins2 initialMargins) {
        orientation = LocalPageOrientation.Portrait;
        this.margins = new ComponentBase();
        this.SetSize(PaperSizes.A4);

        if (!this.ContainsName(StringResolver.Decode(-75527449))) {
            ObjectUri key = (ObjectUri)this.ToKey(StringResolver.Decode(-75619295));
            this.AddNamedItem(StringResolver.Decode(-75527449), (PdfObject)key);
        }

        if (initialMargins != null) {
            this.SetMargins(initialMargins.Clone() as Margins2);
        }

        this.AttachHandlers();
    }

    /// <summary>
    /// Writes childElements under its key when that entry is missing or still holds a
    /// WrappedSource, so a direct value already there is kept. The document's font resource count
    /// is recorded only when it is above zero.
    /// </summary>
    private void WriteChildEntries() {
        if (childElements != null) {
            if (!ContainsName(StringResolver.Decode(-75575491)) || this.GetItem(StringResolver.Decode(-75575491)) is WrappedSource) {
                ObjectUri key = (ObjectUri)ToKey(StringResolver.Decode(-75575491));
                this.SetKeyed(key, (PdfObject)childElements);
            }
        }

        if (this.GetDocument().GetFontResource().GetCount() > 0) {
            FixedValue count = new FixedValue((long)GetDocument().GetFontResource().GetCount());
            this.AddNamedItem(StringResolver.Decode(-75595130), (PdfObject)count);
        }
    }

    /// <summary>
    /// Each entry is added only if missing, so repeated calls do not add it again. A missing bounds
    /// defaults to A4. PDF/X-1a conformance adds a second entry holding the same bounds object.
    /// AddPageMarker runs on every call.
    /// </summary>
    private void EnsureRequiredEntries() {
        if (!this.ContainsName(StringResolver.Decode(-75623370))) {
            if (bounds == null) {
                bounds = new ShapeBounds(PaperSizes.A4);
            }

            ObjectUri boundsKey = (ObjectUri)this.ToKey(StringResolver.Decode(-75623370));
            this.AddItem(boundsKey, (PdfObject)bounds);
        }

        if (document.GetConformanceLevel() == PdfConformance2.Pdf_X_1a && !ContainsName(StringResolver.Decode(-75594718))) {
            ObjectUri trimKey = (ObjectUri)this.ToKey(StringResolver.Decode(-75594718));
            this.AddItem(trimKey, (PdfObject)bounds);
        }

        if (!ContainsName(StringResolver.Decode(-75517609))) {
            ObjectUri marginsKey = (ObjectUri)this.ToKey(StringResolver.Decode(-75517609));
            this.AddItem(marginsKey, (PdfObject)GetMargins());
        }

        if (!ContainsName(StringResolver.Decode(-75609455)) && dataSource != null) {
            ObjectUri sourceKey = (ObjectUri)this.ToKey(StringResolver.Decode(-75609455));
            WrappedSource wrapped = new WrappedSource(dataSource);
            this.AddItem(sourceKey, (PdfObject)wrapped);
        }

        AddPageMarker();
    }

    /// <summary>
    /// The contents entry may be an array or a single object; each element, or that one object,
    /// goes to ApplyToElement.
    /// </summary>
    private void WriteContents(CompressingWriter writer) {
        if (writer == null) {
            throw new System.Exception(StringResolver.Decode(-75901133));
        }

        PdfObject contents = this.GetItem(StringResolver.Decode(-75671123));
        PdfArray array = contents as PdfArray;

        if (array != null) {
            for (int i = 0; i < array.Count; ++i) {
                PdfObject element = array[i];
                this.ApplyToElement(element, writer);
            }
        } else {
            this.ApplyToElement(contents, writer);
        }
    }

    /// <summary>
    /// Wrapped elements are unwrapped and written through the current sink's object registry. When
    /// that sink reports itself registered, owned elements are disposed right after being written.
    /// </summary>
    protected virtual void ApplyToElement(PdfObject element, CompressingWriter writer) {
        if (writer == null) {
            throw new System.Exception(StringResolver.Decode(-75901133));
        }

        if (element != null) {
            if (element is WrappedSource) {
                element = ((WrappedSource)element).Inner();
            }

            writer.GetCurrentSink().GetObjectRegistry().WriteObject(element, writer);

            if (writer.GetCurrentSink().GetIsRegistered()) {
                PdfOwnedObject owned = element as PdfOwnedObject;

                if (owned != null) {
                    owned.Dispose();
                }
            }
        }
    }

    /// <summary>
    /// Returns null when the contents entry is missing or is not an array.
    /// </summary>
    protected PdfArray GetChildCollection() {
        for (;;) {
            return this.GetItem(StringResolver.Decode(-75671123)) as PdfArray;
        }
    }

    /// <summary>
    /// Zero in this class, which turns WrapContents off.
    /// </summary>
    protected virtual int GetPageLimit() {
        do {
            return 0;
        } while (false);
    }

    /// <summary>
    /// Returns at once when the limit is 0 or the array has fewer entries than the limit. Otherwise
    /// it may bracket the first limit entries with an opening and a closing payload. With limit 2
    /// and [a,b,c] the result is [open,a,b,close,c]. An array exactly at the limit is wrapped only
    /// if the page payload or the shared layout has content.
    /// </summary>
    private void WrapContents(PdfArray contents) {
        int limit = this.GetPageLimit();

        if (limit == 0 || contents.Count < limit) {
            return;
        }

        if (contents.Count > limit || this.GetPageRange().GetLength() > 0L || this.GetPageRange().GetChildren().Count > 0 || (this.GetDocument().GetPageLayout().Items() != null && this.GetDocument().GetPageLayout().Items().Count > 0)) {
            BufferedPayload opening = this.CreatePayload();
            opening.WriteString(StringResolver.Decode(-75892227));
            BufferedPayload closing = this.CreatePayload();
            closing.WriteString(StringResolver.Decode(-75894541));
            contents.InsertItem(0, (PdfObject)this.WrapPayload(opening));
            contents.InsertItem(limit + 1, (PdfObject)this.WrapPayload(closing));
        }
    }

    /// <summary>
    /// The item must be visible on this page, and its Hidden flag must match the pass, so the
    /// background pass draws items whose Hidden() is true. A shared bar item is drawn only when
    /// that bar is not hidden and the page has no override of its own for it. For example, a
    /// page-level header suppresses the shared header item.
    /// </summary>
    private bool ShouldDraw(LayoutItem2 item, bool background) {
        if (item == null) {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        bool visible = item.IsItemVisible((PdfPage2)this) && item.Hidden() == background;

        if (visible) {
            if (item.BarKind() != BarPosition.None) {
                switch (item.BarKind()) {
                    case BarPosition.Header:
                        return !IsHeaderHidden() && header == null;
                    case BarPosition.Footer:
                        return !IsFooterHidden() && footer == null;
                    case BarPosition.LeftBar:
                        return !IsLeftBarHidden() && leftBar == null;
                    case BarPosition.RightBar:
                        return !IsRightBarHidden() && rightBar == null;
                }
            }
        }

        return visible;
    }

    /// <summary>
    /// Marks the wrapper indirect before it is placed in the contents array.
    /// </summary>
    private WrappedSource WrapPayload(BufferedPayload payload) {
        if (payload == null) {
            throw new System.Exception(StringResolver.Decode(-75901179));
        }

        WrappedSource wrapped = new WrappedSource(payload);

        wrapped.SetIndirect(true);

        return wrapped;
    }
}
