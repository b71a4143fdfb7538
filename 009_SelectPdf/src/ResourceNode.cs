/*
 * A typed entry with a capacity of two. After the base builds its elements, it adds three named
 * items: the body, the header wrapped in a WrappedSource, and the footer. Each is added only when
 * its name is not already present, so items that already exist are never replaced.
 */
using System.Diagnostics;

internal sealed class ResourceNode : TypedEntry
{
    protected override int GetCapacity()
    {
        return ResourceNode.DefaultCapacity;
    }

    /// <summary>
    /// The base call must come first so that any names it adds are seen by the ContainsName checks
    /// below. Each time the header item is added, the header gets a fresh WrappedSource wrapper
    /// rather than being stored directly.
    /// </summary>
    protected override void CreateElements()
    {
        base.CreateElements();
        if (!this.ContainsName(StringResolver.Decode(-75624848)))
        {
            this.AddNamedItem(StringResolver.Decode(-75624848), this.Body());
        }
        if (!this.ContainsName(StringResolver.Decode(-75622504)))
        {
            WrappedSource value = new WrappedSource(this.Header());
            this.AddNamedItem(StringResolver.Decode(-75622504), value);
        }
        if (!this.ContainsName(StringResolver.Decode(-75624857)))
        {
            this.AddNamedItem(StringResolver.Decode(-75624857), this.Footer());
        }
    }

    public CompositeBase Header()
    {
        return this.header;
    }

    /// <summary>
    /// Assigns only when the new value differs from the stored one; nothing else happens in either
    /// case.
    /// </summary>
    public void Header(CompositeBase value)
    {
        if (this.header != value)
        {
            this.header = value;
        }
    }

    public PdfArray Body()
    {
        return this.body;
    }

    public void Body(PdfArray value)
    {
        if (this.body != value)
        {
            this.body = value;
        }
    }

    public PdfArray Footer()
    {
        return this.footer;
    }

    public void Footer(PdfArray value)
    {
        if (value != this.footer)
        {
            this.footer = value;
        }
    }

    /// <summary>
    /// DefaultCapacity is set once here and is what GetCapacity reports for every instance.
    /// </summary>
    static ResourceNode()
    {
        ResourceNode.DefaultCapacity = 2;
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private static readonly int DefaultCapacity;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfArray body;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private CompositeBase header;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfArray footer;
}
