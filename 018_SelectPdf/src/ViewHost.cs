/*
 * Hosts one page view over a DocumentEngine. Each constructor clones the page template into its
 * own settings, builds a ViewAdapter tied to the engine and this host, registers that adapter with
 * the engine through owm, and then asks the engine's RenderFactory for the renderer. The renderer
 * backs Document and Selection. Title, description, label, timestamp, active flag and input
 * handler are plain fields kept here. CreateView builds a sibling on another engine with the same
 * page size and text fields, and Reposition moves the view onto a new layout node.
 */
using System;
using System.IO.Compression;

#nullable enable

internal sealed class ViewHost :
    IPageSettings
{
    private ViewSettings? settings;
    private string? label;
    private DocumentEngine engine;
    private ViewAdapter adapter;
    private ElementNode? layout;
    private string? title;
    private string? description;
    private System.DateTime timestamp;
    private ViewRenderer renderer;
    private bool isActive;
    private InputHandler? inputHandler;

    public ViewHost(
        DocumentEngine document,
        IArchiveEntry pageTemplate,
        ElementNode graphicsManager,
        System.Drawing.RectangleF absoluteLocation)
    {
        if (document == null)
        {
            throw new Exception(ResourceStrings.msu(-1997754039));
        }
        if (pageTemplate == null)
        {
            throw new Exception(ResourceStrings.msu(-1997754039));
        }

        engine = document;
        // The template is cloned so later edits to it do not reach this view; a clone that is not
        // a ViewSettings leaves settings null, which Configuration then returns as is.
        this.settings = pageTemplate.Clone() as ViewSettings;
        layout = graphicsManager;
        // The adapter must exist before owm and epo run, since both receive it; the renderer is
        // created last, and every member backed by the renderer needs it.
        adapter = new ViewAdapter(engine, this);
        this.GetModel().owm(adapter);
        renderer = (document.owk() as RenderFactory)!.epo(graphicsManager, absoluteLocation, adapter);
    }

    internal ViewHost(
        DocumentEngine document,
        IArchiveEntry pageTemplate,
        System.Drawing.SizeF pageSize)
    {
        if (document == null)
        {
            throw new Exception(ResourceStrings.msu(-1997754039));
        }
        if (pageTemplate == null)
        {
            throw new Exception(ResourceStrings.msu(-1997754039));
        }

        engine = document;
        this.settings = pageTemplate.Clone() as ViewSettings;
        adapter = new ViewAdapter(engine, this);
        this.GetModel().owm(adapter);
        // Without a layout node the page spans a rectangle at the origin of the given size, so a
        // size of 595 by 842 gives (0, 0, 595, 842); layout stays null until Layout or Reposition
        // sets it.
        renderer = (document.owk() as RenderFactory)!.epo(new System.Drawing.RectangleF(System.Drawing.PointF.Empty, pageSize), adapter);
    }

    public Document Document()
    {
        return this.renderer.cvd();
    }

    public string? Title()
    {
        return this.title;
    }

    public void Title(string? value)
    {
        if (value != this.title)
        {
            this.title = value;
        }
    }

    public string? Description()
    {
        return this.description;
    }

    public void Description(string? value)
    {
        if (value != this.description)
        {
            this.description = value;
        }
    }

    public System.DateTime Timestamp()
    {
        return this.timestamp;
    }

    public void Timestamp(System.DateTime value)
    {
        if (value != this.timestamp)
        {
            this.timestamp = value;
        }
    }
    public DocumentEngine GetModel()
    {
        return this.engine;
    }

    public string? Label()
    {
        return this.label;
    }

    public void Label(string? value)
    {
        if (value != this.label)
        {
            this.label = value;
        }
    }

    public IArchiveEntry Configuration()
    {
        return this.settings!;
    }

    public AnnotationFlags Selection()
    {
        return this.renderer.cvg().__ndd337dc0c2909a153a81f9d6();
    }

    public void Selection(AnnotationFlags value)
    {
        // The renderer's flags are written only when they differ from the current value.
        if (this.renderer.cvg().__ndd337dc0c2909a153a81f9d6() != value)
        {
            this.renderer.cvg().__n459f0f3df6ae0e0f8013b367(value);
        }
    }

    internal ElementNode Layout()
    {
        return this.layout!;
    }

    internal void Layout(ElementNode graphicsManager)
    {
        if (graphicsManager != this.layout)
        {
            this.layout = graphicsManager;
        }
    }

    internal ViewAdapter Adapter()
    {
        return this.adapter;
    }
    public bool IsActive()
    {
        return this.isActive;
    }

    public void IsActive(bool value)
    {
        this.isActive = value;
    }


    public InputHandler? InputHandler()
    {
        return this.inputHandler;
    }

    public void InputHandler(InputHandler? value)
    {
        this.inputHandler = value;
    }
    public ViewHost CreateView(DocumentEngine document)
    {
        if (document == null)
        {
            throw new Exception(ResourceStrings.msu(-1997754039));
        }
        // The copy takes only the page size from the current renderer, not its position, and goes
        // through the page-size constructor, so it has no layout node; selection, active flag and
        // input handler are not carried over.
        System.Drawing.SizeF size = this.renderer.cvg().__nf8b42b96d0c91c4cf9978af1().Size;
        ViewHost copy = new ViewHost(document, this.Configuration(), size);
        copy.Label(this.label);
        copy.Title(this.title);
        copy.Description(this.description);
        copy.Timestamp(this.timestamp);
        return copy;
    }

    internal void Reposition(ElementNode graphicsManager, System.Drawing.RectangleF absoluteLocation)
    {
        if (graphicsManager == null)
        {
            throw new Exception(ResourceStrings.msu(-1997754039));
        }
        this.layout = graphicsManager;
        // The new node is stored here and then passed to the renderer and to its cvg object, so
        // all three refer to the same layout.
        this.renderer.cuw(graphicsManager);
        this.renderer.cvg().ggz(graphicsManager);
    }
}
