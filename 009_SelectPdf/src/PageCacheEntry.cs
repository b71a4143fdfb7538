/*
 * Maintains a named-entry table that, each time it is written, refreshes its Root, Pages and Count
 * entries from a node collection and then lets the base table write them. The collection is
 * created lazily by Store or taken from the writer's current sink in WriteTo, so the entries
 * reflect the sink active at write time. On construction, a non-null catalog gets a PageMode entry
 * that wraps this table.
 */
using System;




using System.Runtime;




class PageCacheEntry : NamedObjectTable
{
    private NodeCollection5 nodes;

    private bool enabled = false;

    public PageCacheEntry(CatalogBuilder catalog)
    {
        AttachPageMode(catalog);
    }

    /// <summary>
    /// Creates the collection on first use, so WriteRoot and WritePages always get a non-null
    /// collection to query.
    /// </summary>
    public virtual IDataSource2 Store()
    {
        if (nodes == null)
        nodes = new NodeCollection5(this);
        return nodes;
    }

    public virtual void SetStore(IDataSource2 store)
    {
        // A store that is not a NodeCollection5 leaves nodes null, and the next Store call
        // replaces it with a fresh, empty collection.
        if (nodes != store)
        nodes = store as NodeCollection5;
    }

    public NamedObjectTable ToBase()
    {
        return this;
    }
    public bool IsEnabled2()
    {
        return enabled;
    }
    public void SetEnabled(bool value)
    {
        enabled = value;
    }

    public override void WriteTo(CompressingWriter writer)
    {
        if (writer == null)
        {
            throw new Exception("");
        }

        // Binding the sink before UpdateEntries makes the Root, Pages and Count entries describe
        // this writer's nodes rather than an earlier store's.
        SetStore(writer.GetCurrentSink());
        UpdateEntries();

        base.WriteTo(writer);
    }

    protected virtual void UpdateEntries()
    {
        WriteRoot();
        WritePages();
        WriteCount();
    }

    internal virtual void AcceptDocument(Document2 document)
    {
        if (nodes != null)
        {
            if (nodes.Count > 0)
            {
                nodes.Accept(document);
                return;
            }
        }
    }

    private void WriteRoot()
    {
        // An empty collection yields no first node, so any Root entry left from an earlier write
        // is removed rather than kept.
        DocumentNode first = (Store() as NodeCollection5).GetFirst();
        if (first != null)
        {
            WrappedSource source = new WrappedSource(first);
            AddNamedItem("Root", source);
        }
        else
        {
            RemoveNamed("Root");
        }
    }

    private void WritePages()
    {
        DocumentNode last = (Store() as NodeCollection5).GetLast();
        if (last != null)
        {
            WrappedSource source = new WrappedSource(last);
            this.AddNamedItem("Pages", source);
        }
        else
        {
            RemoveNamed("Pages");
        }
    }

    private void WriteCount()
    {
        if (nodes != null)
        {
            if (nodes.Count > 0)
            {
                // Count is the total number of descendants, not the number of top-level nodes;
                // with no nodes any Count entry left from an earlier write is removed.
                FixedValue count = new FixedValue((long)nodes.CountDescendants());
                AddNamedItem("Count", count);
                return;
            }
        }
        RemoveNamed("Count");
    }

    private void AttachPageMode(CatalogBuilder catalog)
    {
        if (catalog != null)
        {
            ToKey(DrawingHelpers.EnumToName(LocalViewerPageMode.UseOutlines));
            WrappedSource source = new WrappedSource(this);
            catalog.SetNamed("PageMode", source);
        }
    }
}
