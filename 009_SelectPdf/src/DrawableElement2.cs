/*
 * Base form field that keeps its name, value, caption, description, tag and flags and writes them
 * as entries into its own named object table. A constructor records a document or page, writes the
 * descriptor entry at once and resets the flags to their defaults. ConnectHost adds a wrapper to
 * the page's child elements and subscribes LoadFromSource to the document's before-write event,
 * and AttachHost undoes both. At write time LoadFromSource names the field if needed, sizes the
 * widget, lets the subclass prepare, copies the widget's entries, writes the field's own entries
 * and may register the field with the form. The painting helpers draw beveled borders as nested
 * rings, shrinking the rectangle passed by reference.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;

internal abstract class DrawableElement2 : NamedObjectTable, IFormField2
{
    /// <summary>
    /// Read once by GetDescriptor and cached. Because every constructor calls Initialize, the
    /// subclass override runs before the subclass constructor body, so it must not depend on
    /// subclass fields set there.
    /// </summary>
    internal protected abstract string GetDescriptorKey();

    /// <summary>
    /// Called from LoadFromSource after the widget bounds are applied and before the widget's
    /// entries are copied.
    /// </summary>
    protected abstract void PrepareDocument(Document2 document);

    /// <summary>
    /// Sets host and no page, so GetBuilder creates its widget against the document.
    /// </summary>
    public DrawableElement2(Document2 document, RectangleF bounds)
    {
        if (document == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.host = document;
        this.SetBounds(bounds);
        this.Initialize();

        // Runs after Initialize, so the descriptor entry is already written, and any flags set
        // earlier are replaced by the defaults.
        SetFlags(ComboFlags.Default);
    }

    /// <summary>
    /// Sets only the page. GetBuilder then uses the page, and host stays null.
    /// </summary>
    public DrawableElement2(PdfPage2 page, RectangleF bounds)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.SetBounds(bounds);
        this.source = page;
        Initialize();

        SetFlags(ComboFlags.Default);
    }

    /// <summary>
    /// Leaves page, host and bounds unset; AttachSource can supply the page later.
    /// </summary>
    internal DrawableElement2()
    {
        Initialize();

        SetFlags(ComboFlags.Default);
    }

    public bool IsReadOnly()
    {
        return (this.flags & ComboFlags.ReadOnly) != 0;
    }

    public void IsReadOnly(bool value)
    {
        if (value)
        {
            this.flags |= ComboFlags.ReadOnly;
            return;
        }
        this.flags &= ~ComboFlags.ReadOnly;
    }

    public bool IsRequired()
    {
        return (this.flags & ComboFlags.Required) != 0;
    }

    public void IsRequired(bool value)
    {
        if (value)
        {
            this.flags |= ComboFlags.Required;
            return;
        }
        this.flags &= ~ComboFlags.Required;
    }

    /// <summary>
    /// The bit is inverted: the field is exportable while NoExport is clear, so passing false sets
    /// NoExport.
    /// </summary>
    public bool IsExportable()
    {
        return (this.flags & ComboFlags.NoExport) == 0;
    }

    public void IsExportable(bool value)
    {
        if (!value)
        {
            this.flags |= ComboFlags.NoExport;
            return;
        }
        this.flags &= ~ComboFlags.NoExport;
    }

    public string Name()
    {
        return this.name;
    }

    /// <summary>
    /// Null names are rejected. WriteName and LoadFromSource treat a name that was never set as
    /// null.
    /// </summary>
    public void Name(string value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (this.name != value)
        {
            this.name = value;
        }
    }

    /// <summary>
    /// Created lazily on first read. The setter rejects null, so after this call the getter never
    /// returns null.
    /// </summary>
    public ColorPalette2 PaintStyle()
    {
        if (this.paintStyle == null)
        {
            this.paintStyle = ResourceSet.Create();
        }
        return this.paintStyle;
    }

    public void PaintStyle(ColorPalette2 value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (this.paintStyle != value)
        {
            this.paintStyle = value;
        }
    }

    public string GetValue()
    {
        return this.value;
    }

    /// <summary>
    /// Unlike Name, null is accepted here. WriteValue then simply omits the value entry.
    /// </summary>
    public void SetValue(string value)
    {
        if (this.value != value)
        {
            this.value = value;
        }
    }

    /// <summary>
    /// Only strings are accepted: null throws, and any other type raises NotSupportedException.
    /// </summary>
    void IFormField2.SetValue(object value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (value is string)
        {
            string text = value as string;
            this.SetValue(text);
            return;
        }
        throw new NotSupportedException(StringResolver.Decode(-75892157));
    }

    object IFormField2.GetValue()
    {
        return this.GetValue();
    }

    public string GetCaption()
    {
        return this.caption;
    }

    public void SetCaption(string value)
    {
        if (this.caption != value)
        {
            this.caption = value;
        }
    }

    /// <summary>
    /// Returns the field directly, so a caption that was never set comes back as null.
    /// </summary>
    object IFormField2.GetCaption()
    {
        return this.caption;
    }

    void IFormField2.SetCaption(object value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (value is string)
        {
            string text = value as string;
            this.SetCaption(text);
            return;
        }
        throw new NotSupportedException(StringResolver.Decode(-75892125));
    }

    public virtual RectangleF GetBounds()
    {
        return this.bounds;
    }

    public virtual void SetBounds(RectangleF value)
    {
        this.bounds = value;
    }

    public string GetDescription()
    {
        return this.description;
    }

    public void SetDescription(string value)
    {
        if (this.description != value)
        {
            this.description = value;
        }
    }

    private ObjectUri GetDescriptor()
    {
        if (this.descriptor == null)
        {
            this.descriptor = this.ToKey(this.GetDescriptorKey());
        }
        return this.descriptor;
    }

    protected ComboFlags GetFlags()
    {
        return this.flags;
    }

    protected void SetFlags(ComboFlags value)
    {
        this.flags = value;
    }

    /// <summary>
    /// Lays out the current builder. On the first call this creates the widget from the bounds held
    /// at that moment.
    /// </summary>
    public IContentSection BuildResult()
    {
        return this.GetBuilder().Layout();
    }

    /// <summary>
    /// Never returns null, which is why WriteTag always writes a tag entry.
    /// </summary>
    public string Tag()
    {
        return (this.tag != null) ? this.tag : string.Empty;
    }

    public void Tag(string value)
    {
        this.tag = value;
    }

    protected ArrayList GetItems()
    {
        return this.builders;
    }

    public PdfPage2 GetSource()
    {
        return this.source;
    }

    /// <summary>
    /// Only the last widget in the list is used. The first call creates one with the Print flag and
    /// the bounds current at that time. Later SetBounds calls do not reach it until
    /// ApplyWidgetBounds runs.
    /// </summary>
    internal FormWidget2 GetBuilder()
    {
        FormWidget2 widget;
        if (this.builders.Count > 0)
        {
            widget = (FormWidget2)this.builders[this.builders.Count - 1];
        }
        else
        {
            widget = ((this.source == null) ? new FormWidget2(this.host, this.bounds) : new FormWidget2(this.GetSource(), this.bounds));
            widget.Flags(PageContent2.Print);
            this.builders.Add(widget);
        }
        return widget;
    }

    /// <summary>
    /// True if set explicitly or after MarkDefault. Passing false to the setter cannot clear the
    /// isDefault part.
    /// </summary>
    public bool HasOverride()
    {
        return this.hasOverride || this.isDefault;
    }

    public void HasOverride(bool value)
    {
        this.hasOverride = value;
    }

    public ContextHolder2 Options()
    {
        if (this.options == null)
        {
            this.options = new ContextHolder2();
        }
        return this.options;
    }

    public void Options(ContextHolder2 value)
    {
        if (this.options != value)
        {
            this.options = value;
        }
    }

    /// <summary>
    /// Without an override the size is kept but the location moves to the origin, e.g. (10, 20,
    /// 100, 30) becomes (0, 0, 100, 30).
    /// </summary>
    protected virtual RectangleF AdjustBounds(RectangleF rectangle)
    {
        if (!this.HasOverride())
        {
            rectangle.Location = PointF.Empty;
        }
        return rectangle;
    }

    internal void MarkDefault()
    {
        this.isDefault = true;
    }

    /// <summary>
    /// Besides recording the page, this connects the field to the page's document, so the page must
    /// already belong to one.
    /// </summary>
    internal void AttachSource(PdfPage2 page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.source = page;
        this.ConnectHost(page.GetDocument());
    }

    /// <summary>
    /// Removes the wrapper from the page's children only if ConnectHost created one. It then
    /// unsubscribes a fresh delegate with the same target and method that ConnectHost registered.
    /// </summary>
    public virtual void AttachHost(Document2 document)
    {
        if (this.wrappedSource != null)
        {
            ((this.source as DocumentPage).GetChildElements()).RemoveItem(this.wrappedSource);
        }
        document.RemoveBeforeWriteHandler(new Callback(this.LoadFromSource));
    }

    /// <summary>
    /// The wrapper is created once and reused on later connects. The page must be a DocumentPage:
    /// otherwise the as-cast yields null and the next line throws.
    /// </summary>
    public virtual void ConnectHost(Document2 document)
    {
        if (this.wrappedSource == null)
        {
            this.wrappedSource = new WrappedSource(this);
        }
        (this.source as DocumentPage).GetChildElements().AddItem(this.wrappedSource);
        document.AddBeforeWriteHandler(new Callback(this.LoadFromSource));
    }

    /// <summary>
    /// Stores the combined flag bits as a single integer entry.
    /// </summary>
    protected void AddFlagsEntry()
    {
        FixedValue value = new FixedValue((long)this.flags);
        this.AddNamedItem(StringResolver.Decode(-75576905), value);
    }

    protected void PaintShadow(IGraphicsContext graphics, RenderContext2 context, ref RectangleF bounds)
    {
        this.PaintBorder(graphics, context, ref bounds, false);
    }

    /// <summary>
    /// Uses a half-unit line width and draws two rings. Each PaintEdge insets the rectangle twice
    /// by 0.5, so the caller's (0, 0, 20, 10) leaves as (1, 1, 18, 8). The pressed case uses
    /// different colour pairs for the two rings.
    /// </summary>
    protected void PaintBorder(IGraphicsContext graphics, RenderContext2 context, ref RectangleF bounds, bool pressed)
    {
        if (graphics == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (context == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        context.SetWidth(0.5f);
        if (!pressed)
        {
            this.PaintEdge(graphics, context, ref bounds, Color.Gray, Color.LightGray);
            this.PaintEdge(graphics, context, ref bounds, Color.DimGray, Color.DarkGray);
            return;
        }
        this.PaintEdge(graphics, context, ref bounds, Color.DarkGray, Color.DimGray);
        this.PaintEdge(graphics, context, ref bounds, Color.White, Color.Gray);
    }

    /// <summary>
    /// Shrinks the total width and height by amount, half on each side. For example, amount 1 turns
    /// (0, 0, 10, 10) into (0.5, 0.5, 9, 9).
    /// </summary>
    protected void InsetBounds(ref RectangleF rectangle, float amount)
    {
        rectangle.X += amount / 2f;
        rectangle.Y += amount / 2f;
        rectangle.Height -= amount;
        rectangle.Width -= amount;
    }

    /// <summary>
    /// Insets before building the segments and again afterwards, so consecutive calls draw
    /// concentric rings. The top line is stroked in the first colour and the right line in the
    /// second, both from the origin (X, Y + Height).
    /// </summary>
    protected void PaintEdge(IGraphicsContext graphics, RenderContext2 context, ref RectangleF bounds, Color firstColor, Color secondColor)
    {
        this.InsetBounds(ref bounds, 0.5f);
        PathSegment2[] topEdge = new PathSegment2[]
        {
            new PathSegment2(bounds.X, bounds.Y),
            new PathSegment2(bounds.Width + bounds.X, bounds.Y)
        };
        PathSegment2[] rightEdge = new PathSegment2[]
        {
            new PathSegment2(bounds.Width + bounds.X, bounds.Height + bounds.Y),
            new PathSegment2(bounds.Width + bounds.X, bounds.Y)
        };
        context.SetStrokeColor(firstColor);
        graphics.DrawGlyphRunStyled(bounds.X, bounds.Height + bounds.Y, topEdge, context);
        context.SetStrokeColor(secondColor);
        graphics.DrawGlyphRunStyled(bounds.X, bounds.Height + bounds.Y, rightEdge, context);
        this.InsetBounds(ref bounds, 0.5f);
    }

    /// <summary>
    /// Uses its own pen, so the caller's graphics state is untouched. With no container border the
    /// stroke is cleared and the rectangle is not inset. Nothing is drawn when both colours are
    /// empty.
    /// </summary>
    protected void PaintOutline(IGraphicsContext graphics)
    {
        if (graphics == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RenderContext2 pen = new DefaultPen();
        pen.SetFillColor(this.PaintStyle().Outline());
        pen.SetStrokeColor(this.PaintStyle().Shadow());
        pen.SetRenderMode(RenderMode.Cropping);
        pen.SetWidth(1f);
        RectangleF rectangle = this.GetBounds();
        if (this.PaintStyle().Container() != BorderStyle4.None)
        {
            this.InsetBounds(ref rectangle, pen.GetWidth());
        }
        else
        {
            pen.SetStrokeColor(ColorValue.GetEmpty());
        }
        if (!pen.GetFillColor().IsEmpty() || !pen.GetStrokeColor().IsEmpty())
        {
            graphics.DrawRectangleStyled(rectangle, pen);
        }
    }

    protected void PaintFrame(IGraphicsContext graphics)
    {
        this.PaintFrameWithFill(graphics, false);
    }

    /// <summary>
    /// Unlike PaintOutline, this changes the graphics' own render context, so the fill, cap and
    /// mode stay set after it returns. When filled and the palette has no outline colour, the fill
    /// falls back to SystemColors.Control. The border is drawn inside the already inset fill
    /// rectangle and is pressed exactly when filled.
    /// </summary>
    protected void PaintFrameWithFill(IGraphicsContext graphics, bool filled)
    {
        if (graphics == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        RenderContext2 context = graphics.GetTransform();
        context.SetFillColor(this.PaintStyle().Outline());
        context.SetLineCap(LocalLineCapStyle.ProjectingSquareCap);
        context.SetRenderMode(RenderMode.Cropping);
        RectangleF rectangle = this.GetBounds();
        if (filled && context.GetFillColor().IsEmpty())
        {
            context.SetFillColor(SystemColors.Control);
        }
        if (!context.GetFillColor().IsEmpty())
        {
            context.SetStrokeColor(ColorValue.GetEmpty());
            this.InsetBounds(ref rectangle, 0.5f);
            graphics.DrawRectangleStyled(rectangle, context);
        }
        this.PaintBorder(graphics, context, ref rectangle, filled);
    }

    /// <summary>
    /// Replaces any existing name with a generated one, unlike LoadFromSource, which does this only
    /// when the name is null.
    /// </summary>
    protected internal virtual void ApplyHostBounds(Document2 document)
    {
        this.Name(document.GenerateUniqueId());
    }

    /// <summary>
    /// The widget sits 1.5 units inside the field on each side, e.g. (0, 0, 100, 20) gives (1.5,
    /// 1.5, 97, 17).
    /// </summary>
    protected virtual void ApplyWidgetBounds(FormWidget2 widget)
    {
        RectangleF rectangle = this.GetBounds();
        this.InsetBounds(ref rectangle, 3f);
        widget.Bounds(rectangle);
    }

    /// <summary>
    /// Converts the widget's bounds to display coordinates and refreshes it. It then copies every
    /// entry except one excluded key path into this table and unbinds the widget afterwards.
    /// </summary>
    protected virtual void RebuildContent()
    {
        FormWidget2 widget = this.GetBuilder();
        RectangleF rectangle = widget.Bounds();
        widget.Bounds(widget.ToDisplayRect(rectangle));
        widget.Refresh();
        foreach (FormEntry entry in widget)
        {
            if (entry.GetKey().GetPath() != StringResolver.Decode(-75574190))
            {
                this.AddItem(entry.GetKey(), entry.GetValue());
            }
        }
        widget.Unbind();
    }

    /// <summary>
    /// Value, caption and name are written only when set, while flags and tag are always written.
    /// </summary>
    protected virtual void WriteEntries()
    {
        this.WriteValue();
        this.WriteCaption();
        this.WriteName();
        this.AddFlagsEntry();
        this.WriteTag();
        this.WriteAction();
    }

    /// <summary>
    /// The action entry is written only when a context is set. A context that is not an ActionBase
    /// is stored as null.
    /// </summary>
    private void WriteAction()
    {
        if (this.Options().GetContext() != null)
        {
            ObjectUri key = this.ToKey(StringResolver.Decode(-75685348));
            this.AddItem(key, this.Options().GetContext() as ActionBase);
        }
    }

    private void WriteDescriptor()
    {
        ObjectUri key = this.ToKey(StringResolver.Decode(-75618882));
        this.AddItem(key, this.GetDescriptor());
    }

    private void WriteName()
    {
        if (this.name != null)
        {
            TextString text = new TextString(this.Name());
            this.AddNamedItem(StringResolver.Decode(-75685771), text);
        }
    }

    private void WriteValue()
    {
        if (this.GetValue() != null)
        {
            TextString text = new TextString(this.GetValue());
            this.AddNamedItem(StringResolver.Decode(-75685825), text);
        }
    }

    private void WriteCaption()
    {
        if (this.caption != null)
        {
            TextString text = new TextString(this.GetCaption());
            this.AddNamedItem(StringResolver.Decode(-75564225), text);
        }
    }

    private void WriteTag()
    {
        TextString text = new TextString(this.Tag());
        ObjectUri key = this.ToKey(StringResolver.Decode(-75576898));
        this.AddItem(key, text);
    }

    /// <summary>
    /// The only work done in every constructor: the descriptor entry exists before any other entry
    /// is written.
    /// </summary>
    private void Initialize()
    {
        this.WriteDescriptor();
    }

    /// <summary>
    /// Runs on each before-write event of the document, rewriting the entries each time. The field
    /// joins the form's fields only when HasOverride is true.
    /// </summary>
    protected void LoadFromSource(object sender, StateChangedEventArgs args)
    {
        Document2 document = args.Source().GetDocument();
        if (this.Name() == null)
        {
            this.Name(document.GenerateUniqueId());
        }
        this.ApplyWidgetBounds(this.GetBuilder());
        this.PrepareDocument(document);
        this.RebuildContent();
        this.WriteEntries();
        if (this.HasOverride())
        {
            document.GetForm().GetFields().AddField(this);
        }
    }

    /// <summary>
    /// Holds FormWidget2 instances, and GetBuilder only ever uses the last one.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ArrayList builders = new ArrayList();

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string caption;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string name;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string description;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ObjectUri descriptor;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ColorPalette2 paintStyle;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ComboFlags flags;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RectangleF bounds;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfPage2 source;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string tag;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool hasOverride;

    /// <summary>
    /// Set only by MarkDefault and never cleared, so it forces HasOverride to true.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool isDefault;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ContextHolder2 options;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string value;

    /// <summary>
    /// Kept so that AttachHost can remove the same wrapper that ConnectHost added.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private WrappedSource wrappedSource;

    /// <summary>
    /// Set only by the document constructor and read by GetBuilder when there is no page.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Document2 host;
}
