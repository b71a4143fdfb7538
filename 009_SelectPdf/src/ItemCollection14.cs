/*
 * Presents a document's pages as one flat, zero-based list, though the pages are stored as
 * children of several containers in the document's resource registry. Counting, indexing, IndexOf
 * and insertion all walk the containers in registry order, adding up child counts to turn a flat
 * index into a container and a position within it. New pages join the last container, or a new one
 * when orientation or layout differ, and get a sequence number in the indexes dictionary. Change
 * handlers are combined lock-free, and Release detaches everything, leaving the collection
 * unusable.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;

public sealed partial class ItemCollection14 : IEnumerable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Dictionary<PdfPage4, int> indexes = new Dictionary<PdfPage4, int>();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfDocument2 document;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal int NextIndex;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private StatusChangedHandler changedHandler;

    internal ItemCollection14(PdfDocument2 document)
    {
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75593750));
        }
        this.document = document;
    }

    public int Count()
    {
        return this.ComputeCount();
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public PdfPage4 this[int index]
    {
        get
        {
            return this.GetItemAt(index);
        }
    }

    internal Dictionary<PdfPage4, int> Indexes()
    {
        return this.indexes;
    }

    public void AddChangedHandler(StatusChangedHandler handler)
    {
        // Lock-free add: combine with the snapshot and publish only if the field still holds that
        // snapshot; otherwise retry with the value another thread stored.
        StatusChangedHandler current = this.changedHandler;
        StatusChangedHandler previous;
        do
        {
            previous = current;
            StatusChangedHandler value = (StatusChangedHandler)Delegate.Combine(previous, handler);
            current = Interlocked.CompareExchange<StatusChangedHandler>(ref this.changedHandler, value, previous);
        }
        while (current != previous);
    }

    public void RemoveChangedHandler(StatusChangedHandler handler)
    {
        StatusChangedHandler current = this.changedHandler;
        StatusChangedHandler previous;
        do
        {
            previous = current;
            StatusChangedHandler value = (StatusChangedHandler)Delegate.Remove(previous, handler);
            current = Interlocked.CompareExchange<StatusChangedHandler>(ref this.changedHandler, value, previous);
        }
        while (current != previous);
    }

    public PdfPage4 CreateNewItem()
    {
        PdfPage4 page = new PdfPage4();
        // For the PDF/A-2 and PDF/A-3 conformance levels, an empty dictionary is added to the page
        // node under a fixed key before the page is appended.
        if (PdfDocument2.conformance == PdfConformance.Pdf_A3B || PdfDocument2.conformance == PdfConformance.Pdf_A3A || PdfDocument2.conformance == PdfConformance.Pdf_A3U || PdfDocument2.conformance == PdfConformance.Pdf_A2B || PdfDocument2.conformance == PdfConformance.Pdf_A2A || PdfDocument2.conformance == PdfConformance.Pdf_A2U)
        {
            PdfName key = new PdfName(StringResolver.Decode(-75517609));
            page.GetDocumentNode().GetEntries().Add(key, new PropertyBag3());
        }
        // The page is marked modified only while it is being appended and is returned unmodified.
        page.IsModified = true;
        this.AppendItem(page);
        page.IsModified = false;
        return page;
    }

    public PdfPage4 AddNewItem(PageLayout5 layout)
    {
        PdfPage4 page = new PdfPage4();
        if (PdfDocument2.conformance == PdfConformance.Pdf_A3B || PdfDocument2.conformance == PdfConformance.Pdf_A3A || PdfDocument2.conformance == PdfConformance.Pdf_A3U || PdfDocument2.conformance == PdfConformance.Pdf_A2B || PdfDocument2.conformance == PdfConformance.Pdf_A2A || PdfDocument2.conformance == PdfConformance.Pdf_A2U)
        {
            PdfName key = new PdfName(StringResolver.Decode(-75517609));
            page.GetDocumentNode().GetEntries().Add(key, new PropertyBag3());
        }
        page.IsModified = true;
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75668731));
        }
        // Unlike CreateNewItem, every call starts a new container with the given layout, so the
        // returned page is that container's only child.
        ShapeContainer container = new ShapeContainer((Document3)this.document, layout);
        this.document.GetResourceRegistry().AddAnnotation(container);
        if (!this.indexes.ContainsKey(page))
        {
            this.indexes.Add(page, this.NextIndex++);
        }
        container.AddChild(page);
        page.IsModified = false;
        return page;
    }

    internal void AppendItem(PdfPage4 page)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75593759));
        }
        ShapeContainer container = this.GetLastContainer();
        // A new container is created when the last one's orientation differs from the document's
        // page size orientation; otherwise the page joins the last container. GetLastContainer
        // first creates a container if the registry is empty.
        if (this.GetLastContainer().GetBaseFormat().Orientation() != this.document.GetPageSize().Orientation())
        {
            container = this.document.GetResourceRegistry().CreateAnnotation();
            container.GetBaseFormat().Orientation(this.document.GetPageSize().Orientation());
        }
        if (!this.indexes.ContainsKey(page))
        {
            this.indexes.Add(page, this.NextIndex++);
        }
        container.AddChild(page);
    }

    public void ReplaceItem(int index, PdfPage4 page)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75593732));
        }
        if (index < 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75593845));
        }
        // The index may equal Count, which appends; only values above Count are rejected.
        if (index > this.Count())
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75593850), StringResolver.Decode(-75593827));
        }
        // A page that already belongs to a document is detached and removed from every container
        // reporting it as a child before it is placed again.
        if (page.Document != null)
        {
            page.SetDocument(null);
            for (int i = 0; i < this.document.GetResourceRegistry().GetCount(); i++)
            {
                if (this.document.GetResourceRegistry()[i].GetController().hel(page))
                {
                    this.document.GetResourceRegistry()[i].RemoveChild(page);
                }
            }
        }
        // Example: with containers holding 3 and 2 children, index 4 is reached in the second
        // container at j = 1, after the first container counted 0 to 2, and the page is inserted
        // before that child.
        if (index == this.Count())
        {
            this.GetLastContainer().AddChild(page);
            return;
        }
        int num = 0;
        for (int i = 0; i < this.document.GetResourceRegistry().GetCount(); i++)
        {
            ShapeContainer container = this.document.GetResourceRegistry()[i];
            for (int j = 0; j < container.GetController().hej(); j++)
            {
                if (num == index)
                {
                    container.InsertChild(j, page);
                    return;
                }
                num++;
            }
        }
    }

    public void ImportItemAt(int index, DocumentCanvas page)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75593888));
        }
        if (index < 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75593857), StringResolver.Decode(-75570978));
        }
        if (index > this.Count())
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75593974), StringResolver.Decode(-75571058));
        }
        PropertyBag3 node = page.GetDocumentNode();
        // When the node links to a parent dictionary under this key, two entries the node lacks
        // are copied down from the parent. The first of them may also come from the grandparent,
        // found through the parent's own link under the same key.
        if (node.ContainsKey2(StringResolver.Decode(-75609455)))
        {
            PropertyBag3 parent = DocumentWriter2.UnwrapIndirect(node.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
            if (parent != null)
            {
                if (parent.ContainsKey2(StringResolver.Decode(-75623370)) && !node.ContainsKey2(StringResolver.Decode(-75623370)))
                {
                    node.GetEntries().Add((PdfName)StringResolver.Decode(-75623370), parent.GetValue(StringResolver.Decode(-75623370)));
                }
                if (parent.ContainsKey2(StringResolver.Decode(-75609468)) && !node.ContainsKey2(StringResolver.Decode(-75609468)))
                {
                    node.GetEntries().Add((PdfName)StringResolver.Decode(-75609468), parent.GetValue(StringResolver.Decode(-75609468)));
                }
            }
            if (!node.ContainsKey2(StringResolver.Decode(-75623370)) && parent != null)
            {
                PropertyBag3 grandParent = DocumentWriter2.UnwrapIndirect(parent.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
                if (grandParent != null && grandParent.GetValue(StringResolver.Decode(-75623370)) != null)
                {
                    node.GetEntries().Add((PdfName)StringResolver.Decode(-75623370), grandParent.GetValue(StringResolver.Decode(-75623370)));
                }
            }
        }
        // The content entry is replaced by the collected content array only if that array has at
        // least one child; an empty result leaves the original entry.
        if (node.ContainsKey2(StringResolver.Decode(-75671123)))
        {
            ObjectArray2 contents = page.CollectContentArray();
            if (contents.GetChildren().Count > 0)
            {
                node[StringResolver.Decode(-75671123)] = contents;
            }
        }
        if (node.ContainsKey2(StringResolver.Decode(-75517609)))
        {
            PropertyBag3 resolvedRoot = page.BuildResolvedRoot();
            // The resolved root is built whenever the key is present, but it replaces the entry
            // only when the entry is an indirect reference.
            if (node.GetValue(StringResolver.Decode(-75517609)) as ValueReference != null)
            {
                node[StringResolver.Decode(-75517609)] = new ValueReference(resolvedRoot);
            }
        }
        if (node.ContainsKey2(StringResolver.Decode(-75575491)))
        {
            AnnotationObject hostObject = (page as PageElement).GetHost().apoe();
            PropertyBag3 entry = null;
            // The host's entry is read either through an indirect reference or directly as a
            // dictionary. ResolveItemList runs even when none is found, and only a found entry is
            // written back to the document object as a reference, marking that object dirty.
            if (hostObject.ContainsKey2(StringResolver.Decode(-75619215)))
            {
                if (hostObject.GetValue(StringResolver.Decode(-75619215)) as ValueReference != null)
                {
                    PropertyBag3 resolved = DocumentWriter2.UnwrapIndirect(hostObject.GetValue(StringResolver.Decode(-75619215))) as PropertyBag3;
                    if (resolved != null)
                    {
                        entry = resolved;
                    }
                }
                else
                {
                    entry = (hostObject.GetValue(StringResolver.Decode(-75619215)) as PropertyBag3);
                }
            }
            page.ResolveItemList(entry);
            if (entry != null)
            {
                AnnotationObject documentObject = this.document.apoe();
                documentObject.GetEntries()[(PdfName)StringResolver.Decode(-75619215)] = new ValueReference(entry);
                documentObject.MarkDirty();
            }
        }
        if (node.ContainsKey2(StringResolver.Decode(-75567425)))
        {
            page.ResolveRootNode();
        }
        // Placement matches ReplaceItem: index == Count appends to the last container, otherwise
        // the page goes before the child at that flat index. Here the page is not first removed
        // from other containers.
        if (index == this.Count())
        {
            ShapeContainer last = this.GetLastContainer();
            last.InsertItem(last.CountItems(), page);
            return;
        }
        int num = 0;
        for (int i = 0; i < this.document.GetResourceRegistry().GetCount(); i++)
        {
            ShapeContainer container = this.document.GetResourceRegistry()[i];
            for (int j = 0; j < container.GetController().hej(); j++)
            {
                if (num == index)
                {
                    container.InsertItem(j, page);
                    return;
                }
                num++;
            }
        }
    }

    public int IndexOf(PdfPage4 page)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75593983));
        }
        // Returns -1 when no container holds the page. Example: containers of 3 and 2 pages, with
        // the page at position 1 of the second, give 1 + 3 = 4.
        int num = -1;
        int num2 = 0;
        for (int i = 0; i < this.document.GetResourceRegistry().GetCount(); i++)
        {
            ShapeContainer container = this.document.GetResourceRegistry()[i];
            if ((num = container.IndexOfChild(page)) >= 0)
            {
                num += num2;
                break;
            }
            num2 += container.CountItems();
        }
        return num;
    }

    internal ShapeContainer FindOwner(PdfPage4 page)
    {
        if (page == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75593956));
        }
        ShapeContainer container = null;
        int i = 0;
        int num = this.document.GetResourceRegistry().GetCount();
        // If no container reports the page, the loop ends holding the last container checked, so
        // that container is returned; the result is null only when the registry is empty.
        while (i < num)
        {
            container = this.document.GetResourceRegistry()[i];
            if (container.GetController().hel(page))
            {
                container.GetController().hej(page);
                break;
            }
            i++;
        }
        return container;
    }

    private void ReleaseItems()
    {
        ShapeContainer container = null;
        for (int i = 0; i < this.document.GetResourceRegistry().GetCount(); i++)
        {
            container = this.document.GetResourceRegistry()[i];
            for (int j = 0; j < container.GetController().hej(); j++)
            {
                // Each page is passed to its container's controller and then releases its own
                // resources; the loop limit is re-read on every pass.
                PdfPage4 page = container.GetController()[j];
                container.GetController().hej(page);
                page.ReleaseResources();
            }
        }
    }

    internal void Release()
    {
        // Afterwards the document and indexes fields are null, so any later call that reaches them
        // throws NullReferenceException.
        this.ReleaseItems();
        this.indexes.Clear();
        this.indexes = null;
        this.document = null;
    }

    private int ComputeCount()
    {
        int num = 0;
        foreach (ShapeContainer container in this.document.GetResourceRegistry())
        {
            num += container.CountItems();
        }
        return num;
    }

    private PdfPage4 GetItemAt(int index)
    {
        // Valid indexes run from 0 to Count - 1, and Count is recomputed over all containers on
        // each call.
        if (index < 0 || index >= this.Count())
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75593941), StringResolver.Decode(-75593827));
        }
        PdfPage4 result = null;
        int num = 0;
        int num2 = 0;
        int i = 0;
        for (int j = 0; j < this.document.GetResourceRegistry().GetCount(); j++)
        {
            ShapeContainer container = this.document.GetResourceRegistry()[j];
            num2 = container.CountItems();
            i = index - num;
            // Example: containers of 3 and 2 pages and index 4. The first container gives i = 4,
            // not below 3, so the offset becomes 3; the second gives i = 1, and container[1] is
            // returned.
            if (index >= num && i < num2)
            {
                result = container[i];
                break;
            }
            num += num2;
        }
        return result;
    }

    private ShapeContainer GetLastContainer()
    {
        AnnotationCollection containers = this.document.GetResourceRegistry();
        // An empty registry gets one new container, so callers always receive a container.
        if (containers.GetCount() == 0)
        {
            containers.CreateAnnotation();
        }
        return containers[containers.GetCount() - 1];
    }

    internal void RaiseChanged(PayloadEventArgs args)
    {
        // Handlers run synchronously with this collection as sender; nothing happens when none are
        // registered.
        if (this.changedHandler != null)
        {
            this.changedHandler(this, args);
        }
    }

    internal DocumentCanvas BuildItem(PdfDocument3 owner, DocumentCanvas source, List<ObjectArray2> references)
    {
        if (owner == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75570348));
        }
        if (source == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75593946));
        }
        ShapeContainer container;
        // IsLastContainerCompatible returns false for every source, so each built page gets a new
        // container. That container's layout is filled from the source's size, frame layout,
        // rotation and content origin, with the margins then passed through acfg(0f).
        if (!this.IsLastContainerCompatible(source))
        {
            container = this.document.GetResourceRegistry().CreateAnnotation();
            PageLayout5 layout = container.GetBaseFormat();
            layout.Size(source.__n2233a72ebfd72adeb1235ea9());
            layout.Margins(source.GetFrameLayout());
            layout.PaperSource(source.GetRotation());
            layout.sourceSet = false;
            layout.Margins().acfg(0f);
            layout.Origin(source.GetContentOrigin());
        }
        else
        {
            container = this.GetLastContainer();
        }
        PdfPage4 page = container.CreateChild();
        // The page was just created, so Add cannot meet an existing key.
        this.indexes.Add(page, this.NextIndex++);
        ObjectArray2 array = source.GetDocumentNode().GetValue(StringResolver.Decode(-75623388)) as ObjectArray2;
        if (array != null)
        {
            page.GetDocumentNode().SetEntry(StringResolver.Decode(-75623388), array);
        }
        page.__n2233a72ebfd72adeb1235ea9();
        if (source.GetDocumentNode().ContainsKey2(StringResolver.Decode(-75623370)))
        {
            array = (source.GetDocumentNode().GetValue(StringResolver.Decode(-75623370)) as ObjectArray2);
            if (array != null)
            {
                page.GetDocumentNode().SetEntry(StringResolver.Decode(-75623370), array);
            }
        }
        if (source.GetOrCreateContainer().GetCount() > 0)
        {
            PdfObject2 item = null;
            ImageResourceCache resources = null;
            foreach (PdfObject2 child in source.GetOrCreateContainer())
            {
                // When the document's apog() is true, each source child and the resource
                // dictionary pass through a call with apod() before use. Otherwise the source
                // objects themselves are shared with the new page.
                if (this.document.apog())
                {
                    item = child.__n4a4bbe736eb102be06612eda(this.document.apod());
                }
                else
                {
                    item = child;
                }
                page.GetOrCreateContainer().Add(item);
            }
            if (this.document.apog())
            {
                resources = (new ImageResourceCache(source.__nb507e7ba8e4e38eddee13c9a().__n4a4bbe736eb102be06612eda(this.document.apod()) as PropertyBag3));
            }
            else
            {
                resources = source.__nb507e7ba8e4e38eddee13c9a();
            }
            // Annotations are resolved against the owner's resources only when owner.adwk() is
            // true; the resources are stored in the page node either way.
            if (owner.adwk())
            {
                page.SetResources(owner.GetOwner());
                page.ResolveAnnotations(resources, page);
            }
            page.GetDocumentNode()[StringResolver.Decode(-75517609)] = resources;
            page.SetResourceDictionary(resources);
        }
        // Children are applied from the owner only in the untransformed case.
        if (!this.document.apog())
        {
            page.ApplyChildren(owner, source, references);
        }
        return page;
    }

    private bool IsLastContainerCompatible(DocumentCanvas source)
    {
        return false;
    }

    public IEnumerator GetEnumerator()
    {
        return new ItemCollection14.Enumerator(this);
    }

    private partial struct Enumerator : IEnumerator
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ItemCollection14 collection;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int index;

        internal Enumerator(ItemCollection14 collection)
        {
            if (collection == null)
            {
                throw new ArgumentNullException(StringResolver.Decode(-75593761));
            }
            this.collection = collection;
            // Starts before the first element, so MoveNext must be called before Current.
            this.index = -1;
        }

        public object Current
        {
            get
            {
                this.CheckIndex();
                return this.collection[this.index];
            }
        }

        public bool MoveNext()
        {
            this.index++;
            // Count is recomputed on each step, so adding or removing pages during enumeration
            // moves the stopping point. Current goes through the indexer, which throws for an
            // out-of-range index.
            return this.index < this.collection.Count();
        }

        public void Reset()
        {
            this.index = -1;
        }
    }
}
