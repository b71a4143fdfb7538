/*
 * Keeps a document's ordered page list on top of NotifyingList and in step with the owning
 * document. Pages from another document are cloned into the owner, linked back to their source and
 * recorded in the owner's replacement map before they are stored. Every mutating call first runs
 * SyncModifiedState. Add removes a page along with outline entries that point at it. The Create
 * methods build new pages sized from the last page.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;

[Serializable]
internal class ElementCollection3 : NotifyingList, IItemCollection, ICollection, IEnumerable
{
    /// <summary>
    /// Layer shared by every page this collection creates or clones; it stays null until
    /// InitializeRootLayer runs.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    protected ItemSet rootLayer;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public virtual PdfPage2 this[int index]
    {
        get
        {
            // An empty list makes the owner load its pages first, so the first read of a lazily
            // loaded document still finds the page at index.
            if (Count == 0)
            {
                Owner().EnsurePagesLoaded();
            }
            return (PdfPage2)base[index];
        }
        set
        {
            ((ImageFrameCollection)this)[index] = value as PdfObject;
        }
    }

    internal virtual ItemSet GetRootLayer()
    {
        return rootLayer;
    }

    /// <summary>
    /// Appends the page unless it is already stored, and returns its position either way, so a page
    /// is never added a second time here.
    /// </summary>
    public int IndexOf(PdfPage2 page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75903119));
        }
        if (Contains(page))
        {
            return LastIndexOf(page);
        }
        SyncModifiedState();
        GetRootLayer();
        DocumentPage documentPage = page as DocumentPage;
        // A page owned by another document is cloned into the owner with the shared root layer,
        // marked fixed when it is a PdfPage5, linked to its source and registered so that
        // references to the source resolve to the clone.
        if (Owner() != page.GetDocument())
        {
            documentPage = (page as DocumentPage).CloneForDocument(Owner(), GetRootLayer());
            documentPage.SetFixed(page is PdfPage5);
            documentPage.SetParentPage(page as DocumentPage);
            Owner().GetReplacementMap().Replace(page as PdfObject, documentPage);
        }
        base.AddItem(documentPage);
        return LastIndexOf(documentPage);
    }

    public void Insert(int index, PdfPage2 page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75903213));
        }
        SyncModifiedState();
        GetRootLayer();
        DocumentPage documentPage = page as DocumentPage;
        // Foreign pages are cloned exactly as in IndexOf, then the insert at index moves later
        // pages up one place.
        if (Owner() != page.GetDocument())
        {
            documentPage = (page as DocumentPage).CloneForDocument(Owner(), GetRootLayer());
            documentPage.SetFixed(page is PdfPage5);
            documentPage.SetParentPage(page as DocumentPage);
            Owner().GetReplacementMap().Replace(page as PdfObject, documentPage);
        }
        base.InsertItem(index, documentPage);
    }

    public void Add(PdfPage2 page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75903184));
        }
        SyncModifiedState();
        GetRootLayer();
        // Any failure while editing outlines is swallowed, so the page itself is still removed.
        try
        {
            RemoveOutlines(page as DocumentPage);
        }
        catch
        {
        }
        base.RemoveItem(page as PdfObject);
    }

    private void RemoveOutlines(DocumentPage page)
    {
        if (page == null)
        {
            return;
        }
        // The set holds the page and every source it was cloned from, found through GetParentPage,
        // so an outline aimed at a clone's original also goes.
        Hashtable pages = new Hashtable();
        pages[page] = page;
        DocumentPage current = page;
        while (current.GetParentPage() != null)
        {
            current = current.GetParentPage();
            pages[current] = current;
        }
        NodeCollection5 outlines = Owner().GetOutlines() as NodeCollection5;
        RemoveOutlines(outlines, pages);
    }

    private void RemoveOutlines(NodeCollection5 nodes, Hashtable pages)
    {
        if (nodes == null || nodes.Count == 0)
        {
            return;
        }
        int index = 0;
        // The index moves on only when a node is kept, because a removal shifts the next node, or
        // the first promoted child, into the current slot.
        while (index < nodes.Count)
        {
            DocumentNode node = nodes[index] as DocumentNode;
            if (node == null || node.GetDestination() == null || node.GetDestination().GetPage() == null)
            {
                index++;
                continue;
            }
            if (pages.Contains(node.GetDestination().GetPage()))
            {
                NodeCollection5 children = node.GetChildren() as NodeCollection5;
                // A removed node's children take its place in order: with nodes [A, B, C] and B
                // holding x and y, the list becomes [A, x, y, C], and x is checked next.
                nodes.RemoveAt11(index);
                if (children != null && children.Count > 0)
                {
                    int position = index;
                    IItemSource enumerator = children.GetEnumerator();
                    try
                    {
                        while (enumerator.MoveNext())
                        {
                            DocumentNode child = (DocumentNode)enumerator.GetCurrent();
                            nodes.Insert(position++, (NativeBookmark)child);
                            // Reparenting to this level's owner stops the promoted child from
                            // pointing at the removed node.
                            child.Parent(nodes.AsOwner());
                        }
                    }
                    finally
                    {
                        IDisposable disposable = enumerator as IDisposable;
                        if (disposable != null)
                        {
                            disposable.Dispose();
                        }
                    }
                }
            }
            else
            {
                index++;
                RemoveOutlines(node.GetChildren() as NodeCollection5, pages);
            }
        }
    }

    public void AddRange(PdfPage2[] pages)
    {
        if (pages == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // Each page goes through IndexOf, so pages from another document are cloned into the
        // owner before they are stored.
        for (int i = 0, count = pages.Length; i < count; i++)
        {
            IndexOf(pages[i]);
        }
    }

    public bool Contains(PdfPage2 page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return base.ContainsItem(page as PdfObject);
    }

    public int LastIndexOf(PdfPage2 page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        return IndexOfItem(page as PdfObject);
    }

    public virtual void Remove(PdfPage2 page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        base.RemoveItem(page as PdfObject);
    }

    /// <summary>
    /// Goes through InsertItem, so the page is placed at index and later pages move up one place
    /// rather than being overwritten.
    /// </summary>
    public virtual void SetItem(int index, PdfPage2 page)
    {
        InsertItem(index, page as DocumentPage);
    }

    /// <summary>
    /// With pages present, size and orientation copy the last page; an empty list gives SizeF.Empty
    /// in portrait.
    /// </summary>
    public PdfPage2 Create(Margins2 margins)
    {
        if (Count > 0)
        {
            PdfPage2 lastPage = this[Count - 1];
            return CreateSizedStyled(lastPage.GetSize(), lastPage.GetOrientation(), margins);
        }
        return CreateSized(SizeF.Empty, margins);
    }

    public PdfPage2 CreateSized(SizeF size, Margins2 margins)
    {
        if (Count > 0)
        {
            PdfPage2 lastPage = this[Count - 1];
            return CreateSizedStyled(size, lastPage.GetOrientation(), margins);
        }
        return CreateSizedStyled(size, LocalPageOrientation.Portrait, margins);
    }

    public PdfPage2 CreateSizedStyled(SizeF size, LocalPageOrientation orientation, Margins2 margins)
    {
        // The page is created already owned by this document, so IndexOf appends it without
        // cloning.
        PdfPage2 page = new DocumentPage(Owner(), GetRootLayer(), size, orientation, margins);
        IndexOf(page);
        return page;
    }

    public PdfPage2 CreateIndexedSized(int index, SizeF size, LocalPageOrientation orientation, Margins2 margins)
    {
        PdfPage2 page = new DocumentPage(Owner(), GetRootLayer(), size, orientation, margins);
        Insert(index, page);
        return page;
    }

    /// <summary>
    /// Acts only when this instance is a NodeCollection4 whose modified flag is set and which has a
    /// store; the flag is moved to the owner's changed state and cleared, so it is passed on once.
    /// </summary>
    private void SyncModifiedState()
    {
        NodeCollection4 collection = this as NodeCollection4;
        if (collection == null)
        {
            return;
        }
        if (!collection.GetModified())
        {
            return;
        }
        if (collection.GetStore() == null)
        {
            return;
        }
        if (Owner() != null)
        {
            Owner().SetChanged(true);
            collection.SetModified(false);
        }
    }

    protected virtual void InitializeRootLayer()
    {
        rootLayer = new ItemSet(this, Owner().GetItemStore());
        Owner().RegisterObject(rootLayer);
    }

    public IItemEnumerator GetEnumerator()
    {
        return new ItemEnumerator3(this);
    }
}
