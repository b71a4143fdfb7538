/*
 * Builds one section of a PDF document that holds body, header and footer content blocks and
 * writes them as named entries of its own object table. Each part comes either from a
 * ContentBlock, created lazily from the section bounds when first read, or from a SectionAccessor
 * handle, which takes precedence at write time. WriteTo adds the body entry, then the header and
 * footer entries unless the document is Pdf_A_1b, and only after that lets the base table write
 * itself.
 */
using System;
using System.Drawing;

/// <summary>
/// Represents a document section with body, header and footer content.
/// </summary>
internal sealed class PdfContentSection : NamedObjectTable, IContentSection
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ContentBlock body;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ContentBlock header;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ContentBlock footer;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.RectangleF bounds;

    /// <summary>
    /// When set, this handle is written in place of the body block, which AddBodyEntry then
    /// ignores.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfContentSection.SectionAccessor bodyHandle;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfContentSection.SectionAccessor headerHandle;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PdfContentSection.SectionAccessor footerHandle;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Document2 document;

    /// <summary>
    /// Initializes a new instance of the <see cref="PdfContentSection"/> class.
    /// </summary>
    /// <param name="a">The parent document.</param>
    /// <param name="c">The section bounds.</param>
    /// <exception cref="Exception"></exception>
    public PdfContentSection(Document2 a, RectangleF c)
    {
        // Required because CreateDefaultContent and AddHeaderFooterEntries dereference the
        // document later.
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        this.document = a;
        // Bounds are stored before any content exists, so default blocks created later take their
        // size from them.
        this.SetBounds(c);
    }

    /// <summary>
    /// Gets the body content, creating a default one when none is set.
    /// </summary>
    public ContentBlock Body()
    {
        if (this.body == null)
        {
            this.body = this.CreateDefaultContent();
        }

        return this.body;
    }

    /// <summary>
    /// Sets the body content; the footer takes it too when no footer is set.
    /// </summary>
    public void Body(ContentBlock a)
    {
        // Reassigning the same block does nothing, so the footer fallback below runs only on a
        // change.
        if (this.body != a)
        {
            this.body = a;
            // The footer takes the body block only while no footer exists; once Footer() has been
            // read, a default footer is already set and this branch is skipped.
            if (this.footer == null)
            {
                this.footer = this.body;
            }
        }
    }

    /// <summary>
    /// Gets the header content, creating a default one when none is set.
    /// </summary>
    public ContentBlock Header()
    {
        if (this.header == null)
        {
            this.header = this.CreateDefaultContent();
        }

        return this.header;
    }

    /// <summary>
    /// Sets the header content.
    /// </summary>
    public void Header(ContentBlock a)
    {
        // Null is accepted; the next Header() call then creates a new default, while WriteTo
        // leaves out a null header that has no handle.
        this.header = a;
    }

    /// <summary>
    /// Gets the footer content, creating a default one when none is set.
    /// </summary>
    public ContentBlock Footer()
    {
        if (this.footer == null)
        {
            this.footer = this.CreateDefaultContent();
        }

        return this.footer;
    }

    /// <summary>
    /// Sets the footer content.
    /// </summary>
    public void Footer(ContentBlock a)
    {
        this.footer = a;
    }

    /// <summary>
    /// Gets the section bounds.
    /// </summary>
    public System.Drawing.RectangleF GetBounds()
    {
        return this.bounds;
    }

    /// <summary>
    /// Sets the section bounds.
    /// </summary>
    public void SetBounds(System.Drawing.RectangleF a)
    {
        // Only blocks created afterwards use the new size; existing blocks keep the size they were
        // built with.
        this.bounds = a;
    }

    /// <summary>
    /// Gets the body handle.
    /// </summary>
    public PdfContentSection.SectionAccessor BodyHandle()
    {
        // Created on demand and bound to this section; once it exists, WriteTo writes the handle
        // instead of the body block.
        if (this.bodyHandle == null)
        {
            this.bodyHandle = new PdfContentSection.SectionAccessor(this);
        }

        return this.bodyHandle;
    }

    /// <summary>
    /// Sets the body handle.
    /// </summary>
    public void SetBodyHandle(PdfContentSection.SectionAccessor a)
    {
        this.bodyHandle = a;
    }

    /// <summary>
    /// Gets the header handle.
    /// </summary>
    public PdfContentSection.SectionAccessor HeaderHandle()
    {
        if (this.headerHandle == null)
        {
            this.headerHandle = new PdfContentSection.SectionAccessor(this);
        }

        return this.headerHandle;
    }

    /// <summary>
    /// Sets the header handle.
    /// </summary>
    public void SetHeaderHandle(PdfContentSection.SectionAccessor a)
    {
        this.headerHandle = a;
    }

    /// <summary>
    /// Gets the footer handle.
    /// </summary>
    public PdfContentSection.SectionAccessor FooterHandle()
    {
        if (this.footerHandle == null)
        {
            this.footerHandle = new PdfContentSection.SectionAccessor(this);
        }

        return this.footerHandle;
    }

    /// <summary>
    /// Sets the footer handle.
    /// </summary>
    public void SetFooterHandle(PdfContentSection.SectionAccessor a)
    {
        this.footerHandle = a;
    }

    /// <summary>
    /// Writes the section.
    /// </summary>
    /// <param name="a">The writer.</param>
    /// <exception cref="Exception">
    /// </exception>
    public override void WriteTo(CompressingWriter a)
    {
        // Rejected before any entry is added, so a null writer leaves the table unchanged.
        if (a == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }

        // The base write runs last so that it sees the entries added by these two steps.
        this.AddBodyEntry();
        this.AddHeaderFooterEntries();
        base.WriteTo(a);
    }

    private void AddBodyEntry()
    {
        // A body entry is always produced: with neither block nor handle a default block is made,
        // so a section whose Body was never touched still gets one.
        if (this.body == null && this.bodyHandle == null)
        {
            this.body = this.CreateDefaultContent();
        }

        // The handle wins; after BodyHandle() has been called, a block set through Body(block) is
        // not written.
        PdfObject a = (bodyHandle == null ? (PdfObject)this.body : bodyHandle);
        WrappedSource d = new WrappedSource(a);

        this.AddNamedItem(StringResolver.Decode(-75685673), d);
    }

    private void AddHeaderFooterEntries()
    {
        // Under Pdf_A_1b, header and footer are left out even when blocks or handles exist.
        if (document.GetConformanceLevel() == PdfConformance2.Pdf_A_1b)
        {
            return;
        }

        // Unlike the body, no default is made here; a header is written only if a handle exists or
        // Header was read or set.
        PdfObject a = (headerHandle == null ? (PdfObject)this.header : headerHandle);
        if (a != null)
        {
            WrappedSource d = new WrappedSource(a);
            this.AddNamedItem(StringResolver.Decode(-75685821), d);
        }

        // The footer may be the body block itself, set by Body(block), so both entries can wrap
        // one block.
        a = footerHandle == null ? (PdfObject)this.footer : footerHandle;
        if (a != null)
        {
            WrappedSource e = new WrappedSource(a);
            this.AddNamedItem(StringResolver.Decode(-75684883), e);
        }
    }

    /// <summary>
    /// Only the size of the bounds is used; bounds at (20, 30) sized 500 x 700 give a 500 x 700
    /// element regardless of position.
    /// </summary>
    private ContentBlock CreateDefaultContent()
    {
        RectangleF a;
        Document2 p = this.document;
        RectangleF s = GetBounds();
        a = s;
        DrawingElement element = new DrawingElement(p, a.Size);

        return element;
    }

    /// <summary>
    /// Object table bound to its owning section.
    /// </summary>
    [System.Reflection.DefaultMember("Item")]
    public sealed class SectionAccessor : NamedObjectTable
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private PdfContentSection owner;

        /// <summary>
        /// Initializes a new instance of the <see cref="SectionAccessor"/> class.
        /// </summary>
        /// <param name="a">The owning section.</param>
        public SectionAccessor(PdfContentSection a)
        {
            this.owner = a;
        }
    }
}
