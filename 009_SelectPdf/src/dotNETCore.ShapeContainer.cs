/*
 * Keeps an ordered list of pages in step with an array of references to them, held inside the
 * property bag that ISource.Provide returns. Adding or inserting a page checks that it is not
 * already present, attaches it, matches its render state to the container's deactivated flag,
 * raises change events and updates the count entry. Page bounds come from the base format's size
 * and margins plus the top, bottom, left and right anchor layouts of the container's spacing
 * object and of the parent document. Layout entries (box, rotation, unit scale) are rewritten when
 * the bag signals a change, and ResolveFormat merges print settings from this container and its
 * parent document. ClearChildren sets every field to null, so the container cannot be used after
 * it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Threading;

public sealed partial class ShapeContainer : ISource, IEnumerable
{
    /// <summary>
    /// References to the pages, stored in the bag by Init; the add, insert and remove methods keep
    /// it index for index with canvases, and CountItems counts this array.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private ObjectArray2 childReferences;
    /// <summary>
    /// Backing bag handed out by Provide; its changing handler refreshes the count and layout
    /// entries, and its changed handler drops the cached resolved format.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PropertyBag3 dictionary;
    /// <summary>
    /// The same object is stored in the bag by Init, so SetInteger updates the bag's count entry in
    /// place.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private NumericValue countValue;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private AnnotationCollection parentCollection;
    /// <summary>
    /// Created on first use by GetResourceBag, which also stores it in the bag.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PropertyBag3 resources;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PageLayout5 baseFormat;
    /// <summary>
    /// Created on first use by GetSpacing; its GetLocked, GetHidden, GetVisible, GetSelected and
    /// GetDirty flags decide whether the document's layouts are counted for the top, bottom, left
    /// and right sides and for the extra layouts.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private RenderFlags spacing;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private ListNumberFormat owner;
    /// <summary>
    /// When true, every page added or inserted is put into a render pass; changed only by
    /// DeactivateChildren and ActivateChildren.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool deactivated;
    /// <summary>
    /// Copy of the format as it was at construction; ResolveFormat compares against it to find
    /// which print settings have been changed since.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private PageLayout5 originalFormat;
    /// <summary>
    /// Cache filled by ResolveFormat and cleared by OnBagChanged.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private StyleSettings2 resolvedFormat;
    /// <summary>
    /// When true, ResolveFormat skips recomputing and returns whatever resolvedFormat holds.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool formatFixed;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private ItemCollection17 controller;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] internal Document3 host;
    /// <summary>
    /// One-shot flag read by AddChild, which always resets it to false.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private bool skipUniquenessCheck;
    /// <summary>
    /// Multicast handler list, changed without locks by AddChangedHandler and RemoveChangedHandler.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private StatusChangedHandler changed;
    /// <summary>
    /// The page objects themselves, in the same order as childReferences.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)] private List<DocumentCanvas> canvases = new List<DocumentCanvas>();

    private ShapeContainer()
    {
        this.Init();
    }

    /// <summary>
    /// The format is cloned twice, so later changes to the caller's object or to baseFormat leave
    /// originalFormat untouched.
    /// </summary>
    internal ShapeContainer(Document3 host, PageLayout5 format)
        : this()
    {
        this.host = host;
        this.baseFormat = (PageLayout5) format.Clone();
        this.originalFormat = (PageLayout5) this.baseFormat.Clone();
    }

    /// <summary>
    /// Created on first call; the same instance is returned until ClearChildren sets it to null.
    /// </summary>
    public ItemCollection17 GetController()
    {
        if (this.controller == null)
            this.controller = new ItemCollection17(this);
        return this.controller;
    }

    public ListNumberFormat GetOwner()
    {
        return this.owner;
    }

    /// <summary>
    /// A non-null value first refreshes the parent collection, so a parent must be set before a
    /// non-null owner is assigned.
    /// </summary>
    public void SetOwner(ListNumberFormat value)
    {
        if (value != null)
            this.GetParent().Refresh();
        this.owner = value;
    }

    public PageLayout5 GetBaseFormat()
    {
        return this.baseFormat;
    }

    /// <summary>
    /// The given object is stored as is; originalFormat keeps the construction-time settings that
    /// ResolveFormat compares against.
    /// </summary>
    public void SetBaseFormat(PageLayout5 value)
    {
        if (value == null)
            throw new ArgumentNullException(StringResolver.Decode(-75593062));
        this.baseFormat = value;
    }

    public RenderFlags GetSpacing()
    {
        if (this.spacing == null)
            this.spacing = new RenderFlags();
        return this.spacing;
    }

    public void SetSpacing(RenderFlags value)
    {
        this.spacing = value;
    }

    /// <summary>
    /// Valid indexes run from 0 to CountItems() - 1, with the count taken from childReferences; the
    /// result is null when the canvas at that slot is not a PdfPage4, which InsertItem allows.
    /// </summary>
    [IndexerName("PdfDocumentIndexer")]
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal PdfPage4 this[int pageNumber]
    {
        get
        {
            if (0 > pageNumber || pageNumber >= this.CountItems())
                throw new ArgumentOutOfRangeException(StringResolver.Decode(-75579537), StringResolver.Decode(-75564050));
            return this.canvases[pageNumber] as PdfPage4;
        }
    }

    internal int CountItems()
    {
        return this.childReferences.GetCount();
    }

    internal AnnotationCollection GetParent()
    {
        return this.parentCollection;
    }

    /// <summary>
    /// The bag holds a reference to the parent only while one is set; a null value removes that
    /// entry.
    /// </summary>
    internal void SetParent(AnnotationCollection value)
    {
        this.parentCollection = value;
        if (value != null)
        {
            this.dictionary[StringResolver.Decode(-75609455)] = new ValueReference((ISource) value);
            return;
        }
        this.dictionary.Remove(StringResolver.Decode(-75609455));
    }

    internal PropertyBag3 GetResourceBag()
    {
        if (this.resources == null)
        {
            this.resources = new PropertyBag3();
            this.dictionary[StringResolver.Decode(-75517609)] = this.resources;
        }
        return this.resources;
    }

    /// <summary>
    /// Requires a parent; with none set, the dereference fails.
    /// </summary>
    internal PdfDocument2 GetParentLayout()
    {
        return this.parentCollection.GetDocument();
    }

    internal Document3 GetHost()
    {
        return this.host;
    }

    /// <summary>
    /// Compare-and-swap loop: if another thread replaced the handler list between the read and the
    /// swap, the combine is redone against the new list, so neither change is lost.
    /// </summary>
    public void AddChangedHandler(StatusChangedHandler handler)
    {
        StatusChangedHandler current = this.changed;
        StatusChangedHandler previous;
        do
        {
            previous = current;
            StatusChangedHandler combined = (StatusChangedHandler) Delegate.Combine(previous, handler);
            current = Interlocked.CompareExchange(ref this.changed, combined, previous);
        } while (current != previous);
    }

    /// <summary>
    /// Same retry loop as AddChangedHandler, using Delegate.Remove; removing a handler that was
    /// never added leaves the list as it is.
    /// </summary>
    public void RemoveChangedHandler(StatusChangedHandler handler)
    {
        StatusChangedHandler current = this.changed;
        StatusChangedHandler previous;
        do
        {
            previous = current;
            StatusChangedHandler remaining = (StatusChangedHandler) Delegate.Remove(previous, handler);
            current = Interlocked.CompareExchange(ref this.changed, remaining, previous);
        } while (current != previous);
    }

    internal PdfPage4 CreateChild()
    {
        PdfPage4 page = new PdfPage4();
        this.skipUniquenessCheck = true;
        this.AddChild(page);
        this.skipUniquenessCheck = false;
        return page;
    }

    /// <summary>
    /// Appends the page to both lists, attaches it, matches its render state and raises the added
    /// events, which also update the count entry.
    /// </summary>
    internal void AddChild(PdfPage4 page)
    {
        // Without a skip requested by the caller, a page whose IsModified is true also bypasses
        // the uniqueness scan.
        if (!this.skipUniquenessCheck)
            this.skipUniquenessCheck = page.IsModified;
        ValueReference reference = null;
        if (!this.skipUniquenessCheck)
            reference = this.CreateUniqueReference(page);
        else
            reference = new ValueReference((ISource) page);
        // Reset here so that the next call checks for duplicates again.
        this.skipUniquenessCheck = false;
        this.canvases.Add(page);
        this.childReferences.Add(reference);
        page.AttachDocument(this);
        // Keeps each new page in the same render state as the pages already present.
        if (this.deactivated)
            page.EnterRenderPass();
        else
            page.ExitRenderPass();
        this.NotifyChildAdded(page);
    }

    /// <summary>
    /// Like AddChild but always checks uniqueness; index must lie between 0 and the current count
    /// for List.Insert.
    /// </summary>
    internal void InsertChild(int index, PdfPage4 page)
    {
        ValueReference reference = this.CreateUniqueReference(page);
        this.canvases.Insert(index, page);
        this.childReferences.Insert(index, reference);
        page.AttachDocument(this);
        if (this.deactivated)
            page.EnterRenderPass();
        else
            page.ExitRenderPass();
        this.NotifyChildAdded(page);
    }

    /// <summary>
    /// Inserts any canvas without attaching it or raising events, and sets the count entry
    /// directly. The canvas's own parent entry is pointed at this container only when the canvas
    /// already has that entry.
    /// </summary>
    internal void InsertItem(int index, DocumentCanvas canvas)
    {
        ValueReference reference = new ValueReference((ISource) canvas);
        // Throws when the canvas is already referenced.
        if (this.childReferences.Contains(reference))
            throw new ArgumentException(StringResolver.Decode(-75594462), StringResolver.Decode(-75579526));
        this.canvases.Insert(index, canvas);
        if (canvas.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75609455)))
        {
            canvas.GetDocumentNode().GetEntries().Remove((PdfName) StringResolver.Decode(-75609455));
            canvas.GetDocumentNode()[StringResolver.Decode(-75609455)] = new ValueReference((ISource) this);
        }
        this.childReferences.Insert(index, reference);
        this.countValue.SetInteger(this.CountItems());
    }

    /// <summary>
    /// Searches the page objects first; if the page is not found, looks up a new reference to it in
    /// childReferences instead.
    /// </summary>
    internal int IndexOfChild(PdfPage4 page)
    {
        if (this.canvases.Contains(page))
            return this.canvases.IndexOf(page);
        ValueReference reference = new ValueReference((ISource) page);
        return this.childReferences.IndexOf(reference);
    }

    internal bool ContainsChild(PdfPage4 page)
    {
        // Any negative index counts as absent.
        int index = this.IndexOfChild(page);
        return 0 <= index;
    }

    /// <summary>
    /// Removes the page from both lists; unlike RemoveChildAt it does not detach the page, and the
    /// count entry is refreshed by the next bag-changing event.
    /// </summary>
    internal void RemoveChild(PdfPage4 page)
    {
        if (page == null)
            throw new ArgumentNullException(StringResolver.Decode(-75579535));
        ValueReference reference = new ValueReference((ISource) page);
        this.childReferences.Remove(reference);
        this.canvases.Remove(page);
    }

    internal void RemoveChildAt(int index)
    {
        // Read through the indexer before removal, which also rejects an out-of-range index.
        PdfPage4 page = this[index];
        this.childReferences.RemoveAt(index);
        this.canvases.RemoveAt(index);
        if (page != null)
            page.AttachDocument((ShapeContainer) null);
    }

    /// <summary>
    /// Removes pages from last to first so each removal leaves the indexes still to visit
    /// unchanged, releases each page's resources, then clears and sets to null all state, leaving
    /// the container unusable.
    /// </summary>
    internal void ClearChildren()
    {
        for (int index = this.canvases.Count - 1; index > -1; index--)
        {
            PdfPage4 page = this.canvases[index] as PdfPage4;
            if (page == null)
                continue;
            this.RemoveChild(page);
            page.ReleaseResources();
        }

        if (this.canvases != null)
            this.canvases.Clear();
        if (this.childReferences != null)
            this.childReferences.Clear();
        if (this.resources != null)
            this.resources.Clear5();
        if (this.dictionary != null)
            this.dictionary.Clear5();
        if (this.controller != null)
            this.controller.Clear();
        while (this.CountItems() > 0)
            this.RemoveChildAt(this.CountItems() - 1);

        this.canvases = null;
        this.resources = null;
        this.childReferences = null;
        this.originalFormat = null;
        this.baseFormat = null;
        this.parentCollection = null;
        this.host = null;
        this.controller = null;
        this.spacing = null;
        this.dictionary = null;
    }

    /// <summary>
    /// The enumerator reads pages by index through the indexer.
    /// </summary>
    public IEnumerator GetEnumerator()
    {
        return new ShapeEnumerator(this);
    }

    PdfObject2 ISource.Provide()
    {
        return this.dictionary;
    }

    /// <summary>
    /// True when at least one document or container layout, anchored or extra, matches the
    /// isForeground flag for this page.
    /// </summary>
    internal bool HasOverlap(PdfDocument2 document, PdfPage4 page, bool isForeground)
    {
        if (document == null)
            throw new ArgumentNullException(StringResolver.Decode(-75579636));
        if (page == null)
            throw new ArgumentNullException(StringResolver.Decode(-75579621));
        ControlLayout[] documentAnchored = this.CollectDocumentLayouts(document, page, true, isForeground);
        ControlLayout[] documentExtras = this.CollectDocumentLayouts(document, page, false, isForeground);
        ControlLayout[] ownAnchored = this.CollectOwnLayouts(page, true, isForeground);
        ControlLayout[] ownExtras = this.CollectOwnLayouts(page, false, isForeground);
        return documentAnchored.Length != 0 || documentExtras.Length != 0 || ownAnchored.Length != 0 ||
               ownExtras.Length != 0;
    }

    /// <summary>
    /// Arranges the four matching layout sets on the target. For the foreground, the container's
    /// own layouts go before the document's; for the background, the order is reversed.
    /// </summary>
    internal void ApplyEffects(PdfPage4 page, Annotation2 target, PdfDocument2 document, bool isForeground)
    {
        if (target == null)
            throw new ArgumentNullException(StringResolver.Decode(-75579626));
        if (document == null)
            throw new ArgumentNullException(StringResolver.Decode(-75579603));
        ControlLayout[] documentAnchored = this.CollectDocumentLayouts(document, page, true, isForeground);
        ControlLayout[] documentExtras = this.CollectDocumentLayouts(document, page, false, isForeground);
        ControlLayout[] ownAnchored = this.CollectOwnLayouts(page, true, isForeground);
        ControlLayout[] ownExtras = this.CollectOwnLayouts(page, false, isForeground);
        if (isForeground)
        {
            this.ArrangeLayouts(target, document, ownAnchored);
            this.ArrangeLayouts(target, document, ownExtras);
            this.ArrangeLayouts(target, document, documentAnchored);
            this.ArrangeLayouts(target, document, documentExtras);
            return;
        }

        this.ArrangeLayouts(target, document, documentAnchored);
        this.ArrangeLayouts(target, document, documentExtras);
        this.ArrangeLayouts(target, document, ownAnchored);
        this.ArrangeLayouts(target, document, ownExtras);
    }

    /// <summary>
    /// With a parent, delegates to ComputeInnerBounds. Without one, uses only the base format: with
    /// innerMargins, the printable area is placed at the left and top margins (for example, margins
    /// 36 and 72 give location (36, 72)); otherwise the full size is placed at (0, 0).
    /// </summary>
    internal RectangleF GetBounds(PdfPage4 page, bool innerMargins)
    {
        if (page == null)
            throw new ArgumentNullException(StringResolver.Decode(-75579592));
        RectangleF bounds;
        if (this.GetParent() != null)
        {
            PdfDocument2 document = this.GetParent().GetDocument();
            if (document == null)
                throw new LayoutException(StringResolver.Decode(-75579593));
            bounds = this.ComputeInnerBounds(document, page, innerMargins);
        }
        else
        {
            SizeF size = innerMargins ? this.GetBaseFormat().PrintableArea() : this.GetBaseFormat().Size();
            float left = innerMargins ? this.GetBaseFormat().Margins().GetLeft() : 0.0f;
            float top = innerMargins ? this.GetBaseFormat().Margins().GetTop() : 0.0f;
            PointF location = new PointF(left, top);
            bounds = new RectangleF(location, size);
        }

        return bounds;
    }

    /// <summary>
    /// Starts at (0, 0) with the base size, shifts the origin by the left and top offsets and
    /// shrinks by both offsets on each axis. For example, width 600 with left 40 and right 30 gives
    /// X 40 and width 530.
    /// </summary>
    internal RectangleF ComputeInnerBounds(PdfDocument2 document, PdfPage4 page, bool innerMargins)
    {
        if (document == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580283));
        if (page == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580272));
        RectangleF bounds = RectangleF.Empty;
        SizeF size = innerMargins ? this.GetBaseFormat().Size() : this.GetBaseFormat().PrintableArea();
        bounds.Size = size;
        float left = this.ComputeLeftOffset(document, page, innerMargins);
        float top = this.ComputeTopOffset(document, page, innerMargins);
        float right = this.ComputeRightOffset(document, page, innerMargins);
        float bottom = this.ComputeBottomOffset(document, page, innerMargins);
        bounds.X += left;
        bounds.Y += top;
        bounds.Width -= left + right;
        bounds.Height -= top + bottom;
        return bounds;
    }

    /// <summary>
    /// Margin (only with innerMargins) plus the container's left anchor width; when
    /// spacing.GetVisible() is true, the larger of the container's and the document's widths is
    /// used instead. Example: margin 20, own 0, document 15 gives 35 with the flag set and 20
    /// without.
    /// </summary>
    internal float ComputeLeftOffset(PdfDocument2 document, PdfPage4 pdfPage, bool innerMargins)
    {
        if (document == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580241));
        if (pdfPage == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580230));
        float num1 = innerMargins ? this.GetBaseFormat().Margins().GetLeft() : 0.0f;
        float num2 = this.GetSpacing().ResolveLeftAnchor(pdfPage) != null ? this.GetSpacing().ResolveLeftAnchor(pdfPage).Width() : 0.0f;
        float num3 = document.GetDocumentInfo().ResolveLeftAnchor(pdfPage) != null ? document.GetDocumentInfo().ResolveLeftAnchor(pdfPage).Width() : 0.0f;
        return num1 + (this.GetSpacing().GetVisible() ? Math.Max(num2, num3) : num2);
    }

    /// <summary>
    /// Same scheme as ComputeLeftOffset, using anchor heights, with GetLocked deciding whether the
    /// document's top anchor counts.
    /// </summary>
    internal float ComputeTopOffset(PdfDocument2 document, PdfPage4 pdfPage, bool innerMargins)
    {
        if (document == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580239));
        if (pdfPage == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580340));
        float num1 = innerMargins ? this.GetBaseFormat().Margins().GetTop() : 0.0f;
        float num2 = this.GetSpacing().ResolveTopAnchor(pdfPage) != null ? this.GetSpacing().ResolveTopAnchor(pdfPage).Height() : 0.0f;
        float num3 = document.GetDocumentInfo().ResolveTopAnchor(pdfPage) != null ? document.GetDocumentInfo().ResolveTopAnchor(pdfPage).Height() : 0.0f;
        return num1 + (this.GetSpacing().GetLocked() ? Math.Max(num2, num3) : num2);
    }

    /// <summary>
    /// Same scheme, with GetSelected deciding whether the document's right anchor counts.
    /// </summary>
    internal float ComputeRightOffset(PdfDocument2 document, PdfPage4 pdfPage, bool innerMargins)
    {
        if (document == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580325));
        if (pdfPage == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580330));
        float num1 = innerMargins ? this.GetBaseFormat().Margins().GetRight() : 0.0f;
        float num2 = this.GetSpacing().ResolveRightAnchor(pdfPage) != null ? this.GetSpacing().ResolveRightAnchor(pdfPage).Width() : 0.0f;
        float num3 = document.GetDocumentInfo().ResolveRightAnchor(pdfPage) != null ? document.GetDocumentInfo().ResolveRightAnchor(pdfPage).Width() : 0.0f;
        return num1 + (this.GetSpacing().GetSelected() ? Math.Max(num2, num3) : num2);
    }

    /// <summary>
    /// Same scheme, using anchor heights, with GetHidden deciding whether the document's bottom
    /// anchor counts.
    /// </summary>
    internal float ComputeBottomOffset(PdfDocument2 document, PdfPage4 pdfPage, bool innerMargins)
    {
        if (document == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580307));
        if (pdfPage == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580296));
        float num1 = innerMargins ? this.GetBaseFormat().Margins().GetBottom() : 0.0f;
        float num2 = this.GetSpacing().ResolveBottomAnchor(pdfPage) != null ? this.GetSpacing().ResolveBottomAnchor(pdfPage).Height() : 0.0f;
        float num3 = document.GetDocumentInfo().ResolveBottomAnchor(pdfPage) != null ? document.GetDocumentInfo().ResolveBottomAnchor(pdfPage).Height() : 0.0f;
        return num1 + (this.GetSpacing().GetHidden() ? Math.Max(num2, num3) : num2);
    }

    /// <summary>
    /// Shifts X by the content's left edge and flips Y so it is measured from the bottom of the
    /// page. For example, format height 800, content top 50 and Y 10 give 800 - 60 = 740.
    /// </summary>
    internal PointF TransformPoint(PdfPage4 page, PointF point)
    {
        RectangleF rectangleF = this.GetBounds(page, true);
        point.X += rectangleF.Left;
        point.Y = this.GetBaseFormat().Height() - (rectangleF.Top + point.Y);
        return point;
    }

    /// <summary>
    /// Arranges in array order; a null or empty array does nothing.
    /// </summary>
    private void ArrangeLayouts(Annotation2 target, PdfDocument2 document, ControlLayout[] items)
    {
        if (target == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580297));
        if (document == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580414));
        if (items == null || items.Length == 0)
            return;
        for (int index = 0; index < items.Length; ++index)
            items[index].Arrange(target, document);
    }

    /// <summary>
    /// The visible parameter receives the callers' isForeground flag. Anchored document layouts are
    /// taken side by side, each only when the matching spacing flag is set, the layout exists and
    /// its IsVisible equals visible; extra layouts are taken only when GetDirty is true.
    /// </summary>
    private ControlLayout[] CollectDocumentLayouts(PdfDocument2 document, PdfPage4 page, bool anchored, bool visible)
    {
        if (document == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580391));
        if (page == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580396));
        List<ControlLayout> layouts = new List<ControlLayout>();
        if (anchored)
        {
            ControlLayout top = document.GetDocumentInfo().ResolveTopAnchor(page);
            if (this.GetSpacing().GetLocked() && top != null && top.IsVisible() == visible)
                layouts.Add(top);
            ControlLayout bottom = document.GetDocumentInfo().ResolveBottomAnchor(page);
            if (this.GetSpacing().GetHidden() && bottom != null && bottom.IsVisible() == visible)
                layouts.Add(bottom);
            ControlLayout left = document.GetDocumentInfo().ResolveLeftAnchor(page);
            if (this.GetSpacing().GetVisible() && left != null && left.IsVisible() == visible)
                layouts.Add(left);
            ControlLayout right = document.GetDocumentInfo().ResolveRightAnchor(page);
            if (this.GetSpacing().GetSelected() && right != null && right.IsVisible() == visible)
                layouts.Add(right);
        }
        else if (this.GetSpacing().GetDirty())
        {
            // The count is read once, before the loop.
            int count = document.GetDocumentInfo().GetOrCreateExtras().GetCount();
            for (int index = 0; index < count; index++)
            {
                ControlLayout layout = document.GetDocumentInfo().GetOrCreateExtras()[index];
                if (layout.IsVisible() == visible)
                    layouts.Add(layout);
            }
        }

        return layouts.ToArray();
    }

    /// <summary>
    /// Same selection as CollectDocumentLayouts, but from the container's own spacing object and
    /// with no flags deciding which sides count.
    /// </summary>
    private ControlLayout[] CollectOwnLayouts(PdfPage4 page, bool anchored, bool visible)
    {
        if (page == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580381));
        List<ControlLayout> layouts = new List<ControlLayout>();
        if (anchored)
        {
            ControlLayout top = this.GetSpacing().ResolveTopAnchor(page);
            if (top != null && top.IsVisible() == visible)
                layouts.Add(top);
            ControlLayout bottom = this.GetSpacing().ResolveBottomAnchor(page);
            if (bottom != null && bottom.IsVisible() == visible)
                layouts.Add(bottom);
            ControlLayout left = this.GetSpacing().ResolveLeftAnchor(page);
            if (left != null && left.IsVisible() == visible)
                layouts.Add(left);
            ControlLayout right = this.GetSpacing().ResolveRightAnchor(page);
            if (right != null && right.IsVisible() == visible)
                layouts.Add(right);
        }
        else
        {
            int count = this.GetSpacing().GetOrCreateExtras().GetCount();
            for (int index = 0; index < count; index++)
            {
                ControlLayout layout = this.GetSpacing().GetOrCreateExtras()[index];
                if (layout.IsVisible() == visible)
                    layouts.Add(layout);
            }
        }

        return layouts.ToArray();
    }

    protected void OnChanged(PayloadEventArgs e)
    {
        // Copied to a local so that a handler removed on another thread between the null check and
        // the call cannot leave a null delegate to invoke.
        StatusChangedHandler handler = this.changed;
        if (handler != null)
            handler(this, e);
    }

    /// <summary>
    /// Idempotent: a second call does nothing until ActivateChildren runs.
    /// </summary>
    internal void DeactivateChildren()
    {
        if (this.deactivated)
            return;
        foreach (PdfPage4 page in this)
            page.EnterRenderPass();
        this.deactivated = true;
    }

    internal void ActivateChildren()
    {
        if (!this.deactivated)
            return;
        foreach (PdfPage4 page in this)
            page.ExitRenderPass();
        this.deactivated = false;
    }

    /// <summary>
    /// Requires a parent.
    /// </summary>
    internal void RegisterChild(PdfPage4 page)
    {
        this.GetParent().AddAction(page);
    }

    /// <summary>
    /// With a parent, scans every container in the parent collection and stops at the first one
    /// holding the page; without a parent, checks only this container's references. Throws
    /// ArgumentException on a duplicate.
    /// </summary>
    private ValueReference CreateUniqueReference(PdfPage4 page)
    {
        ValueReference reference = new ValueReference((ISource) page);
        bool exists = false;
        if (this.parentCollection != null)
        {
            foreach (ShapeContainer container in this.GetParent())
            {
                exists |= container.ContainsChild(page);
                if (exists)
                    break;
            }
        }
        else
        {
            exists = this.childReferences.Contains(reference);
        }

        if (exists)
            throw new ArgumentException(StringResolver.Decode(-75594462), StringResolver.Decode(-75580354));
        return reference;
    }

    /// <summary>
    /// Writes only the entries whose values differ from inherited; a null inherited writes them
    /// all. The box comes from the base format's origin and size, and the unit entry holds one
    /// base-format unit converted to points.
    /// </summary>
    private void WriteLayoutEntries(PropertyBag3 target, PageLayout5 inherited)
    {
        if (target == null)
            throw new ArgumentNullException(StringResolver.Decode(-75580363));
        if (inherited == null || this.GetBaseFormat().Size() != inherited.Size())
        {
            RectangleF box = new RectangleF(this.GetBaseFormat().Origin(), this.GetBaseFormat().Size());
            target[StringResolver.Decode(-75623370)] = ObjectArray2.FromRectangle(box);
        }

        if (inherited == null || this.GetBaseFormat().PaperSource() != inherited.PaperSource())
        {
            // Rotation is 90 times the PaperSource value (a value of 2 gives 180). The own value
            // is used if the own source is set and the parent's is not; else if the parent's is
            // not set and the own value is non-zero; else if the own source is set. Otherwise the
            // inherited value is used.
            int rotation = 0;
            if (this.parentCollection != null)
            {
                if (this.GetBaseFormat().sourceSet && !this.GetParentLayout().GetPageSize().sourceSet)
                    rotation = 90 * (int) this.GetBaseFormat().PaperSource();
                else if (!this.GetParentLayout().GetPageSize().sourceSet && (int) this.GetBaseFormat().PaperSource() != 0)
                    rotation = 90 * (int) this.GetBaseFormat().PaperSource();
                else if (this.GetBaseFormat().sourceSet)
                    rotation = 90 * (int) this.GetBaseFormat().PaperSource();
                else if (inherited != null)
                    rotation = 90 * (int) inherited.PaperSource();
            }
            else
            {
                rotation = 90 * (int) this.GetBaseFormat().PaperSource();
            }

            NumericValue rotationValue = new NumericValue(rotation);
            // A zero rotation is never written.
            if (rotationValue.IntValue() != 0)
                target[StringResolver.Decode(-75609468)] = rotationValue;
        }

        if (inherited == null || this.GetBaseFormat().Unit() != inherited.Unit())
        {
            DpiConverter converter = new DpiConverter();
            float scale = converter.Convert(1f, this.GetBaseFormat().Unit(), MeasureUnit2.Point);
            target[StringResolver.Decode(-75579968)] = new NumericValue(scale);
        }
    }

    /// <summary>
    /// Creates the bag, hooks its changing and changed handlers, then stores the count, a name
    /// entry and the reference array in it.
    /// </summary>
    private void Init()
    {
        this.childReferences = new ObjectArray2();
        this.dictionary = new PropertyBag3();
        this.dictionary.AddChangingHandler(new FrameHandler(this.OnBagChanging));
        this.dictionary.AddChangedHandler(new FrameHandler(this.OnBagChanged));
        this.countValue = new NumericValue(0);
        this.dictionary[StringResolver.Decode(-75619106)] = this.countValue;
        this.dictionary[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75619008));
        this.dictionary[StringResolver.Decode(-75619268)] = this.childReferences;
    }

    /// <summary>
    /// Recomputes on every call unless formatFixed is set, and requires a parent. Only the parent
    /// has settings: they are cloned. Only this format has them: they are cloned. Neither has them:
    /// the previous result is kept.
    /// </summary>
    internal StyleSettings2 ResolveFormat()
    {
        if (!this.formatFixed)
        {
            if (this.baseFormat.PrintSettingsOrNull() == null)
            {
                if (this.GetParentLayout().GetPageSize().PrintSettingsOrNull() != null)
                    this.resolvedFormat = (StyleSettings2) this.GetParentLayout().GetPageSize().PrintSettings().Clone();
            }
            else if (this.GetParentLayout().GetPageSize().PrintSettingsOrNull() == null)
            {
                this.resolvedFormat = (StyleSettings2) this.baseFormat.PrintSettings().Clone();
            }
            else
            {
                // For each property, the inherited value is taken when the current value equals it
                // and differs from the original; otherwise the current value is kept. Example:
                // original Scale 1 and inherited 2 give 2 when current is 2, and 3 when current is 3.
                this.resolvedFormat = new StyleSettings2();
                StyleSettings2 original = this.originalFormat.PrintSettings();
                StyleSettings2 inherited = this.GetParentLayout().GetPageSize().PrintSettings();
                StyleSettings2 current = this.baseFormat.PrintSettings();

                bool ownSame = original.Offset() == current.Offset();
                bool inheritedSame = inherited.Offset() == current.Offset();
                this.resolvedFormat.Offset(inheritedSame && !ownSame ? inherited.Offset() : current.Offset());

                ownSame = original.Alignment() == current.Alignment();
                inheritedSame = inherited.Alignment() == current.Alignment();
                this.resolvedFormat.Alignment(inheritedSame && !ownSame ? inherited.Alignment() : current.Alignment());

                ownSame = original.Layout() == current.Layout();
                inheritedSame = inherited.Layout() == current.Layout();
                this.resolvedFormat.Layout(inheritedSame && !ownSame ? inherited.Layout() : current.Layout());

                ownSame = original.Direction() == current.Direction();
                inheritedSame = inherited.Direction() == current.Direction();
                this.resolvedFormat.Direction(inheritedSame && !ownSame ? inherited.Direction() : current.Direction());

                ownSame = original.Spacing() == current.Spacing();
                inheritedSame = inherited.Spacing() == current.Spacing();
                this.resolvedFormat.Spacing(inheritedSame && !ownSame ? inherited.Spacing() : current.Spacing());

                ownSame = original.BlendMode() == current.BlendMode();
                inheritedSame = inherited.BlendMode() == current.BlendMode();
                this.resolvedFormat.BlendMode(inheritedSame && !ownSame ? inherited.BlendMode() : current.BlendMode());

                ownSame = original.Scale() == current.Scale();
                inheritedSame = inherited.Scale() == current.Scale();
                this.resolvedFormat.Scale(inheritedSame && !ownSame ? inherited.Scale() : current.Scale());
            }
        }

        return this.resolvedFormat;
    }

    /// <summary>
    /// Writes all layout entries as if nothing were inherited, then copies the box value to a
    /// second key.
    /// </summary>
    internal void Refresh()
    {
        this.WriteLayoutEntries(this.dictionary, null);
        this.dictionary[StringResolver.Decode(-75623388)] = this.dictionary.GetValue(StringResolver.Decode(-75623370));
    }

    /// <summary>
    /// Raises this container's event, then the parent document's page-added event, then refreshes
    /// the count entry.
    /// </summary>
    private void NotifyChildAdded(PdfPage4 page)
    {
        PayloadEventArgs args = new PayloadEventArgs(page);
        this.OnChanged(args);
        AnnotationCollection collection = this.GetParent();
        if (collection != null)
            collection.GetDocument().GetPdfaContext().RaisePageAdded(args);
        this.countValue.SetInteger(this.CountItems());
    }

    /// <summary>
    /// When the change context targets a document, only entries that differ from the document's
    /// page size are written; otherwise all entries are written.
    /// </summary>
    private void OnBagChanging(object sender, ContextEventArgs2 e)
    {
        this.countValue.SetInteger(this.CountItems());
        PdfDocument2 document = e.Context().GetTarget() as PdfDocument2;
        if (document != null)
        {
            this.WriteLayoutEntries(this.dictionary, document.GetPageSize());
            return;
        }

        this.WriteLayoutEntries(this.dictionary, null);
    }

    private void OnBagChanged(object sender, ContextEventArgs2 e)
    {
        this.resolvedFormat = null;
    }

    private partial struct ShapeEnumerator : IEnumerator
    {
        /// <summary>
        /// GetEnumerator returns this struct as IEnumerator, so it is boxed and position persists
        /// across calls on that box.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private ShapeContainer container;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private int position;

        /// <summary>
        /// Starts before the first page, so MoveNext must be called before Current.
        /// </summary>
        internal ShapeEnumerator(ShapeContainer container)
        {
            if (container == null)
                throw new ArgumentNullException(StringResolver.Decode(-75579568));
            this.container = container;
            this.position = -1;
        }

        public object Current
        {
            get
            {
                this.VerifyPosition();
                return this.container[this.position];
            }
        }

        /// <summary>
        /// The count is read again on each call, so pages added during enumeration are also
        /// visited.
        /// </summary>
        public bool MoveNext()
        {
            this.position++;
            return this.position < this.container.CountItems();
        }

        public void Reset()
        {
            this.position = -1;
        }
    }
}
