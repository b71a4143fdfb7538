/// <summary>
/// Draws the items of an IDocument onto a XamlCanvasRenderer. Render binds the private RenderAction
/// delegate to RenderAll on first use and then invokes it. RenderAll walks document.Items in order
/// and sends each Canvas, Glyphs or Path2 to the matching renderer method, always with the
/// renderer's own context; any other object is skipped. The DpiConverter is built for 96 units per
/// inch.
/// </summary>
internal sealed class ItemRenderer : System.IDisposable
{
    private IDocument document;
    private XamlCanvasRenderer canvasRenderer;
    private RenderAction renderAction;
    private DpiConverter dpiConverter;
    public ItemRenderer(IDocument document, XamlCanvasRenderer canvasRenderer)
    {
        this.document = document;
        this.canvasRenderer = canvasRenderer;
        dpiConverter = new DpiConverter(96f);
    }
    internal XamlCanvasRenderer GetCanvas()
    {
        return canvasRenderer;
    }
    public void Render()
    {
        if (renderAction == null)
        {
            renderAction = RenderAll;
        }
        renderAction();
    }
    private void DrawCanvas(Canvas canvas)
    {
        // aoom is called on the context before the canvas is drawn, and the RenderContext it
        // returns is handed to aonl afterwards; glyphs and paths are drawn without this
        // bracketing.
        RenderContext state = GetCanvas().GetContext().aoom();
        GetCanvas().RenderCanvas(canvas, GetCanvas().GetContext());
        GetCanvas().GetContext().aonl(state);
    }
    private void DrawGlyphs(Glyphs glyphs)
    {
        GetCanvas().RenderGlyphs(glyphs, GetCanvas().GetContext());
    }
    private void DrawPath(Path2 path)
    {
        GetCanvas().RenderPath(path, GetCanvas().GetContext());
    }
    internal void RenderAll()
    {
        // A null Items collection draws nothing.
        if (document.Items != null)
        {
            foreach (object e in document.Items)
            {
                if (e is Canvas)
                {
                    DrawCanvas((Canvas)e);
                }
                else
                {
                    if (e is Glyphs)
                    {
                        DrawGlyphs((Glyphs)e);
                    }
                    else
                    {
                        if (e is Path2)
                        {
                            DrawPath((Path2)e);
                        }
                    }
                }
            }
        }
    }
    private float ToPoints(double value)
    {
        return dpiConverter.FromBase((float)value, MeasureUnit2.Point);
    }
    public void Dispose()
    {
    }
    private delegate void RenderAction();
}
