/*
 * Builds a new PDF document from a fixed-layout package read from a path, a stream or a byte
 * array, creating one PDF page for each page found in the source. Each entry point first opens the
 * source with PackageReader3. When that reports a document, each IDocument is rendered through an
 * ItemRenderer on a XamlCanvasRenderer. Otherwise the source is reopened with PackageReader, and
 * each ItemContainer is rendered through an ElementRenderer on a FixedPageRenderer. Page sizes go
 * through ToPoints, and the isFixedDocument field carries the branch choice from the first reader
 * to the fallback.
 */
using System.IO;
using System.Drawing;

internal sealed class ImageDocumentConverter
{
    public ImageDocumentConverter()
    {
        // ToPoints uses this converter for every page width and height, so all page sizes go
        // through the same base value of 96.
        this.dpiConverter = new DpiConverter(96f);
    }

    public ImageDocumentConverter(FlagHolder settings)
    {
        this.dpiConverter = new DpiConverter(96f);
        // Replaces the empty FlagHolder that the field initializer created.
        this.SetSettings(settings);
    }

    public FlagHolder GetSettings()
    {
        return this.settings;
    }

    public void SetSettings(FlagHolder settings)
    {
        // Null is stored as given, and the renderers that take settings later receive whatever is
        // stored here.
        this.settings = settings;
    }

    public PdfDocument2 ConvertFile(string path)
    {
        IDocument[] documents;
        int i;
        PdfDocument2 pdf = new PdfDocument2();
        // Applied once to the new document, before any page object is obtained for it.
        pdf.GetPageSize().rvk().acfg(0f);
        this.isFixedDocument = true;
        // When the path's extension equals this resolved string, the PackageReader3 attempt is
        // skipped and the file goes straight to the PackageReader branch. Path.GetExtension
        // includes the dot, and == compares ordinally and case-sensitively.
        if (Path.GetExtension(path) == StringResolver.Decode(-76001913))
        {
            this.isFixedDocument = false;
        }

        // isFixedDocument is reset to true at the start of each call, so a value left by an
        // earlier call on the same instance has no effect here.
        if (this.isFixedDocument)
        {
            using (PackageReader3 package = new PackageReader3(path))
            {
                // This result chooses the branch; false makes the PackageReader block below open
                // the same path.
                this.isFixedDocument = package.HasDocument();
                if (this.isFixedDocument)
                {
                    documents = package.GetContents();
                    for (i = 0; i < documents.Length; i++)
                    {
                        IDocument document = documents[i];
                        // One page object is obtained for each source document, in array order.
                        ShapeContainer page = pdf.GetResourceRegistry().nhr();
                        // Width and height are converted to points separately before the page size
                        // is set.
                        page.GetBaseFormat().rvg(new SizeF(this.ToPoints((double)document.Width), this.ToPoints((double)document.Height)));
                        // The test is strictly greater. A square page such as 816 by 816 keeps the
                        // default orientation, while 1056 by 816 is switched to landscape after
                        // its size is set.
                        if (document.Width > document.Height)
                        {
                            page.GetBaseFormat().rvg(Orientation.Landscape);
                        }

                        // The renderer takes the open package, so it is created, used and disposed
                        // inside the package's using block.
                        using (XamlCanvasRenderer renderer = new XamlCanvasRenderer(page.GetController().hek(), package))
                        {
                            renderer.SetFontCache(pdf);
                            renderer.SetStyleStack(this.settings);
                            using (ItemRenderer itemRenderer = new ItemRenderer(document, renderer))
                            {
                                // The item renderer is disposed before the canvas renderer it
                                // draws through, and both are disposed before the next page
                                // starts.
                                itemRenderer.Render();
                            }
                        }
                    }
                }
            }
        }

        // Runs when the extension matched above or when PackageReader3 found no document.
        if (!this.isFixedDocument)
        {
            using (PackageReader reader = new PackageReader(path))
            {
                // Load is always called before GetPageParts.
                reader.Load();
                ItemContainer[] parts = reader.GetPageParts();
                for (i = 0; i < parts.Length; i++)
                {
                    ItemContainer part = parts[i];
                    ShapeContainer page2 = pdf.GetResourceRegistry().nhr();
                    page2.GetBaseFormat().rvg(new SizeF(this.ToPoints((double)part.Width), this.ToPoints((double)part.Height)));
                    if (part.Width > part.Height)
                    {
                        page2.GetBaseFormat().rvg(Orientation.Landscape);
                    }

                    using (FixedPageRenderer pageRenderer = new FixedPageRenderer(page2.GetController().hek(), reader))
                    {
                        // Only settings is passed here; this branch gives the renderer no font
                        // cache from the PDF document.
                        pageRenderer.SetFontContext(this.settings);
                        using (ElementRenderer elementRenderer = new ElementRenderer(part, pageRenderer))
                        {
                            elementRenderer.Render();
                        }
                    }
                }
            }
        }

        // When the chosen reader returns no pages, the document comes back with no pages added
        // here.
        return pdf;
    }

    /// <summary>
    /// Follows the same flow as ConvertFile but has no extension check, so PackageReader3 always
    /// gets the first look at the stream. PackageReader reads the same stream object afterwards
    /// when no document is found.
    /// </summary>
    public PdfDocument2 ConvertStream(Stream stream)
    {
        IDocument[] documents;
        int i;
        PdfDocument2 pdf = new PdfDocument2();
        pdf.GetPageSize().rvk().acfg(0f);
        using (PackageReader3 package = new PackageReader3(stream))
        {
            // Always reassigned here, so a value left by an earlier call has no effect on this
            // path.
            this.isFixedDocument = package.HasDocument();
            if (this.isFixedDocument)
            {
                documents = package.GetContents();
                for (i = 0; i < documents.Length; i++)
                {
                    IDocument document = documents[i];
                    ShapeContainer page = pdf.GetResourceRegistry().nhr();
                    page.GetBaseFormat().rvg(new SizeF(this.ToPoints((double)document.Width), this.ToPoints((double)document.Height)));
                    if (document.Width > document.Height)
                    {
                        page.GetBaseFormat().rvg(Orientation.Landscape);
                    }

                    using (XamlCanvasRenderer renderer = new XamlCanvasRenderer(page.GetController().hek(), package))
                    {
                        renderer.SetFontCache(pdf);
                        renderer.SetStyleStack(this.settings);
                        using (ItemRenderer itemRenderer = new ItemRenderer(document, renderer))
                        {
                            itemRenderer.Render();
                        }
                    }
                }
            }
        }

        if (!this.isFixedDocument)
        {
            // The same stream instance is passed on, and this method does not reset its position.
            using (PackageReader reader = new PackageReader(stream))
            {
                reader.Load();
                ItemContainer[] parts = reader.GetPageParts();
                for (i = 0; i < parts.Length; i++)
                {
                    ItemContainer part = parts[i];
                    ShapeContainer page2 = pdf.GetResourceRegistry().nhr();
                    page2.GetBaseFormat().rvg(new SizeF(this.ToPoints((double)part.Width), this.ToPoints((double)part.Height)));
                    if (part.Width > part.Height)
                    {
                        page2.GetBaseFormat().rvg(Orientation.Landscape);
                    }

                    using (FixedPageRenderer pageRenderer = new FixedPageRenderer(page2.GetController().hek(), reader))
                    {
                        pageRenderer.SetFontContext(this.settings);
                        using (ElementRenderer elementRenderer = new ElementRenderer(part, pageRenderer))
                        {
                            elementRenderer.Render();
                        }
                    }
                }
            }
        }

        return pdf;
    }

    /// <summary>
    /// Wraps the bytes in a MemoryStream and then follows the ConvertStream flow.
    /// </summary>
    public PdfDocument2 ConvertBytes(byte[] data)
    {
        IDocument[] documents;
        int i;
        PdfDocument2 pdf = new PdfDocument2();
        pdf.GetPageSize().rvk().acfg(0f);
        Stream stream = new MemoryStream(data);
        using (PackageReader3 package = new PackageReader3(stream))
        {
            this.isFixedDocument = package.HasDocument();
            if (this.isFixedDocument)
            {
                documents = package.GetContents();
                for (i = 0; i < documents.Length; i++)
                {
                    IDocument document = documents[i];
                    ShapeContainer page = pdf.GetResourceRegistry().nhr();
                    page.GetBaseFormat().rvg(new SizeF(this.ToPoints((double)document.Width), this.ToPoints((double)document.Height)));
                    if (document.Width > document.Height)
                    {
                        page.GetBaseFormat().rvg(Orientation.Landscape);
                    }

                    using (XamlCanvasRenderer renderer = new XamlCanvasRenderer(page.GetController().hek(), package))
                    {
                        renderer.SetFontCache(pdf);
                        renderer.SetStyleStack(this.settings);
                        using (ItemRenderer itemRenderer = new ItemRenderer(document, renderer))
                        {
                            itemRenderer.Render();
                        }
                    }
                }
            }
        }

        if (!this.isFixedDocument)
        {
            using (PackageReader reader = new PackageReader(stream))
            {
                reader.Load();
                ItemContainer[] parts = reader.GetPageParts();
                for (i = 0; i < parts.Length; i++)
                {
                    ItemContainer part = parts[i];
                    ShapeContainer page2 = pdf.GetResourceRegistry().nhr();
                    page2.GetBaseFormat().rvg(new SizeF(this.ToPoints((double)part.Width), this.ToPoints((double)part.Height)));
                    if (part.Width > part.Height)
                    {
                        page2.GetBaseFormat().rvg(Orientation.Landscape);
                    }

                    using (FixedPageRenderer pageRenderer = new FixedPageRenderer(page2.GetController().hek(), reader))
                    {
                        pageRenderer.SetFontContext(this.settings);
                        using (ElementRenderer elementRenderer = new ElementRenderer(part, pageRenderer))
                        {
                            elementRenderer.Render();
                        }
                    }
                }
            }
        }

        return pdf;
    }

    /// <summary>
    /// The double is narrowed to float before conversion, so page dimensions carry float precision.
    /// MeasureUnit2.Point selects the target unit.
    /// </summary>
    private float ToPoints(double value)
    {
        return this.dpiConverter.FromBase((float)value, MeasureUnit2.Point);
    }

    /// <summary>
    /// Starts true. ConvertStream and ConvertBytes overwrite it on every call, while ConvertFile
    /// resets it to true before reading it.
    /// </summary>
    private bool isFixedDocument = true;

    private DpiConverter dpiConverter;

    /// <summary>
    /// Each instance gets its own FlagHolder, so an instance made with the parameterless
    /// constructor still has non-null settings.
    /// </summary>
    private FlagHolder settings = new FlagHolder();
}
