/*
 * Sets up a PDF writing engine for a layout document and runs it to completion. Each of the four
 * Initialize methods creates a new PdfDocument2, keeps the encoding, registers this writer with
 * the engine's page contents and links the document back to this writer before opening output. The
 * output is a path, a stream with an HttpContext, a path with an HttpResponse and render options,
 * or a bare stream. Finish then disposes the engine, so some Initialize method must run first.
 * Clone copies the writer with its own document and resource set.
 */
using System;
using System.Diagnostics;
using System.Web;
using System.IO;
using System.Xml;

public sealed class DocumentWriter : ICloneable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private LayoutContainer document;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfDocument2 engine;

    /// <summary>
    /// GetResourceSet sets this writer as owner on every call, so a set passed to SetResourceSet is
    /// claimed on its first read.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private EntryCollection resourceSet = new EntryCollection();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal int index;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DocumentWriterOptions writerOptions;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal Encoding2 encoding;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal XmlWriter xmlWriter;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal ObjectArray2 settings = new ObjectArray2();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal string name = string.Empty;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PageLayout6 options = new PageLayout6();

    public PageLayout6 GetOptions()
    {
        return options;
    }

    /// <summary>
    /// Null is ignored, so options never becomes null; SetName treats null the same way, keeping
    /// name non-null.
    /// </summary>
    public void SetOptions(PageLayout6 a)
    {
        if (a != null)
        {
            options = a;
        }
    }

    public EntryCollection GetResourceSet()
    {
        resourceSet.owner = this;
        return resourceSet;
    }

    internal void SetResourceSet(EntryCollection a)
    {
        resourceSet = a;
    }

    public LayoutContainer GetDocument()
    {
        return document;
    }

    public void SetDocument(LayoutContainer a)
    {
        document = a;
    }

    public string GetName()
    {
        return name;
    }

    public void SetName(string a)
    {
        if (a != null)
        {
            name = a;
        }
    }

    /// <summary>
    /// Prepares the document with the given engine rather than the engine field, using the encoding
    /// from the last Initialize call; without a document it does nothing.
    /// </summary>
    internal void AttachEngine(PdfDocument2 a)
    {
        if (GetDocument() != null)
        {
            GetDocument()
            .Prepare(
                a,
                encoding
            );
        }
    }

    public void Initialize(string a, Encoding2 b)
    {
        engine = new PdfDocument2();
        encoding = b;
        engine
            .GetPageContents()
            .akxb(this);

        if (GetDocument() != null)
        {
            GetDocument().definition = this;
            GetDocument().renderMode = b;
        }

        engine.apns(a);
    }

    public void InitializeFromStream(Stream a, Encoding2 b, HttpContext c)
    {
        engine = new PdfDocument2();
        encoding = b;
        engine
            .GetPageContents()
            .akxb(this);

        if (GetDocument() != null)
        {
            GetDocument().definition = this;
            GetDocument().renderMode = b;
        }

        engine.apns(a, c);
    }

    public void InitializeWithResponse(string a, Encoding2 b, HttpResponse c, RenderOptions2 d)
    {
        engine = new PdfDocument2();
        encoding = b;
        engine
            .GetPageContents()
            .akxb(this);

        if (GetDocument() != null)
        {
            GetDocument().definition = this;
            GetDocument().renderMode = b;
        }

        engine.apns(a, c, d);
    }

    public void InitializeStreamOnly(Stream a, Encoding2 b)
    {
        engine = new PdfDocument2();
        encoding = b;
        engine
            .GetPageContents()
            .akxb(this);

        if (GetDocument() != null)
        {
            GetDocument().definition = this;
            GetDocument().renderMode = b;
        }

        engine.SetIsOpen(a);
    }

    /// <summary>
    /// engine is only set by an Initialize method, so calling Finish before one throws
    /// NullReferenceException.
    /// </summary>
    public void Finish()
    {
        engine.Dispose2(true);
    }

    /// <summary>
    /// MemberwiseClone leaves engine, encoding, xmlWriter, settings and index shared or copied as
    /// they are. The document is replaced by its Clone result (null stays null) and the resource
    /// set by a shallow copy, while options remain the same object.
    /// </summary>
    public object Clone()
    {
        DocumentWriter documentWriter = MemberwiseClone() as DocumentWriter;
        documentWriter.SetDocument(GetDocument()?.Clone() as LayoutContainer);
        documentWriter.SetName(GetName());
        documentWriter.SetResourceSet(GetResourceSet().CloneShallow() as EntryCollection);
        documentWriter.SetOptions(GetOptions());
        return documentWriter;
    }
}
