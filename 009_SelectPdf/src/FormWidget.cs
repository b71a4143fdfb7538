/*
 * Base for form field widgets that keeps its state in a DocumentView created by WireProperties;
 * bounds, location, size, colors, border width and highlight mode are all delegated to it. The pen
 * and the two brushes are cached snapshots. Setters that change border color, width or style call
 * BuildPen, and a background color change calls BuildBrushes, so the cached objects stay in step
 * with the widget. The constructor adds the widget and its alias to a page's annotations, and
 * AttachTo removes it from a page.
 */
using System.Drawing;

/// <summary>
/// The base class for PDF widget annotations (form fields).
/// </summary>
internal abstract class FormWidget : PropertyNode
{
    /// <summary>
    /// Created in WireProperties; every delegated getter and setter reads through it, so none of
    /// them may run before that.
    /// </summary>
    DocumentView widget;
    /// <summary>
    /// Created on first use by GetActions.
    /// </summary>
    ParagraphStyle actions;

    PdfPage3 pageInfo;
    /// <summary>
    /// Background brush built from the widget's background color and replaced by BuildBrushes.
    /// </summary>
    CloneableNode fillBrush;
    Pen2 pen;
    /// <summary>
    /// Darker variant of the background color, also built by BuildBrushes.
    /// </summary>
    CloneableNode outlineBrush;

    string alias;
    /// <summary>
    /// Starts true, and SetVisible can only turn it off.
    /// </summary>
    bool visible = true;

    /// <summary>
    /// Creates a new instance of the widget annotation and
    /// assigns the alias.
    /// </summary>
    /// <param name="page">
    /// The canvas for the annotation.
    /// </param>
    /// <param name="alias">
    /// The alias of the annotation.
    /// </param>
    public FormWidget(DocumentCanvas page, string alias) : base(page, alias)
    {
        // alias must be stored before AttachNamed runs, because AttachNamed writes it into the
        // widget dictionary.
        this.alias = alias;
        // GetWidget must already return the widget here, so WireProperties has to have run by this
        // point.
        AttachNamed(page, GetWidget());
    }

    internal FormWidget()
    {
    }

    //______________________________________________________________
    //
    // public methods
    //______________________________________________________________

    /// <summary>
    /// Gets boundary dimensions for the form field.
    /// </summary>
    public virtual RectangleF GetBounds()
    {
        return widget.__ncce2382315a208291b92788f();
    }

    /// <summary>
    /// Sets boundary dimensions for the form field.
    /// </summary>
    public virtual void SetBounds(RectangleF value)
    {
        widget.__n7baff8b3f8efde746a3d1825(value);
    }

    /// <summary>
    /// Gets the location of the form field.
    /// </summary>
    public PointF GetLocation()
    {
        return widget.Location();
    }

    /// <summary>
    /// Sets the location of the form field.
    /// </summary>
    public void SetLocation(PointF value)
    {
        widget.rra(value);
    }

    /// <summary>
    /// Gets the width and height of the annotation.
    /// </summary>
    public SizeF GetSize()
    {
        return widget.Size();
    }

    /// <summary>
    /// Sets the width and height of the annotation.
    /// </summary>
    public void SetSize(SizeF value)
    {
        widget.rra(value);
    }

    /// <summary>
    /// Gets the color for the border.
    /// </summary>
    public DeviceColor GetPenColor()
    {
        return widget.KeyBindings().hiq();
    }

    /// <summary>
    /// Sets the color for the border.
    /// </summary>
    public void SetPenColor(DeviceColor value)
    {
        widget.KeyBindings().hip(value);
        // The pen captures the color when it is built, so it is rebuilt to pick up the change.
        BuildPen();
    }

    /// <summary>
    /// Gets the color of the background.
    /// </summary>
    public DeviceColor GetBrushColor()
    {
        return widget.KeyBindings().hir();
    }

    /// <summary>
    /// Sets the color of the background.
    /// </summary>
    public void SetBrushColor(DeviceColor value)
    {
        widget.KeyBindings().hiq(value);
        // Refreshes both the fill brush and its darker outline brush.
        BuildBrushes();
    }

    /// <summary>
    /// Gets the width of the border.
    /// </summary>
    public int GetBorderWidth()
    {
        return widget.PageTable().ytl();
    }

    /// <summary>
    /// Sets the width of the border.
    /// </summary>
    public void SetBorderWidth(int value)
    {
        // The rebuild is skipped when the width is unchanged.
        if (widget.PageTable().ytl() != value)
        {
            widget.PageTable().ytl(value);
            BuildPen();
        }
    }

    /// <summary>
    /// Gets the highlight mode.
    /// </summary>
    public HighlightMode GetBorderMode()
    {
        return widget.HighlightKind();
    }

    /// <summary>
    /// Sets the highlight mode.
    /// </summary>
    public void SetBorderMode(HighlightMode value)
    {
        widget.HighlightKind(value);
    }

    /// <summary>
    /// Gets the style object, creating it on first use.
    /// </summary>
    public ParagraphStyle GetActions()
    {
        if (actions == null)
        {
            // Built on the widget's spooler and stored, wrapped, in the properties on first
            // request, so the entry only appears once a caller asks for it.
            actions = new ParagraphStyle(GetWidget().GetOrCreateSpooler());
            GetProperties().SetWrapped(StringResolver.Decode(-75519770), actions);
        }

        return actions;
    }

    /// <summary>
    /// Gets the border line style.
    /// </summary>
    public BorderStyle2 GetBorderStyle()
    {
        return GetWidget().PageTable().ytm();
    }

    /// <summary>
    /// Sets the border line style.
    /// </summary>
    public void SetBorderStyle(BorderStyle2 value)
    {
        GetWidget().PageTable().ytl(value);
        // Dashing depends on the style, so the pen is rebuilt.
        BuildPen();
    }

    /// <summary>
    /// Determines if a form field is visible.
    /// </summary>
    public bool IsVisible()
    {
        return visible;
    }

    /// <summary>
    /// Hides the form field.
    /// </summary>
    public void SetVisible(bool value)
    {
        // Only a change from visible to hidden does anything: it sets the hidden flag on the
        // widget. Passing true never clears that flag.
        if (visible != value && !value)
        {
            visible = value;
            widget.__n7baff8b3f8efde746a3d1825(AnnotationFlags.Hidden);
        }
    }

    internal CloneableNode GetOutlineBrush()
    {
        return outlineBrush;
    }

    internal DocumentView GetWidget()
    {
        return widget;
    }

    internal PdfPage3 GetPageInfo()
    {
        return pageInfo;
    }

    /// <summary>
    /// Gets the background brush.
    /// </summary>
    internal CloneableNode GetFillBrush()
    {
        return fillBrush;
    }

    /// <summary>
    /// Gets the border pen.
    /// </summary>
    internal Pen2 GetPen()
    {
        return pen;
    }

    //______________________________________________________________
    //
    // internal methods
    //______________________________________________________________

    internal override void Initialize()
    {
        // Hands the widget to AttachTo, which removes it from the given page.
        AttachTo(__nbd3c38190abe05eacd06bcb7(), GetWidget());
    }

    /// <summary>
    /// Removes the widget from the page.
    /// </summary>
    internal void AttachTo(DocumentCanvas page, ContentElement source)
    {
        // A PdfPage4 keeps its own annotation collection, so removal goes through that collection
        // and nothing else is changed.
        PdfPage4 pp = page as PdfPage4;

        if (pp != null)
        {
            pp.EnsureAnnotations().RemoveItem(source);
            return;
        }

        PageElement mgr = page as PageElement;
        PropertyBag3 m = mgr.GetDocumentNode();

        ObjectArray2 ts = null;
        // Otherwise the page's annotation array is resolved through the document, or a new empty
        // array is used when the page has none.
        if (m.ContainsKey2(StringResolver.Decode(-75575491)))
        {
            ts = mgr.GetDocument().WriteObject(
                m.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;

            // A stored value that does not resolve to an array is replaced by a new one.
            if (ts == null)
            {
                ts = new ObjectArray2();
            }
        }
        else
        {
            ts = new ObjectArray2();
        }

        // The widget's page entry is pointed at this page before the reference is removed from the
        // array.
        source.GetProperties().SetEntry(StringResolver.Decode(-75685735), new ValueReference(mgr));

        ts.Remove(new ValueReference(source));
        // The array is written back even when it was newly created, so the page always ends up
        // with the entry.
        page.GetDocumentNode().SetEntry(StringResolver.Decode(-75575491), ts);
    }

    /// <summary>
    /// Adds the widget to the page together with its alias.
    /// </summary>
    internal void AttachNamed(DocumentCanvas page, ContentElement source)
    {
        PdfPage4 pp = page as PdfPage4;

        if (pp != null)
        {
            // For a PdfPage4, the alias is written and the widget added to the page's own
            // collection; the page entry is not set on this path.
            source.GetProperties().SetEntry(StringResolver.Decode(-75685771), new TextValue(alias));
            pp.EnsureAnnotations().AddItem(source);
            return;
        }

        PageElement mgr = page as PageElement;
        PropertyBag3 m = mgr.GetDocumentNode();

        ObjectArray2 ts = null;
        if (m.ContainsKey2(StringResolver.Decode(-75575491)))
        {
            ts = mgr.GetDocument().WriteObject(
                m.GetValue(StringResolver.Decode(-75575491))) as ObjectArray2;

            // A stored value that does not resolve to an array is replaced by a new one.
            if (ts == null)
            {
                ts = new ObjectArray2();
            }
        }
        else
        {
            ts = new ObjectArray2();
        }

        // The widget is pointed back at the page and given its alias, then referenced from the
        // page's array, which is stored back on the page.
        source.GetProperties().SetEntry(StringResolver.Decode(-75685735), new ValueReference(mgr));
        source.GetProperties().SetEntry(StringResolver.Decode(-75685771), new TextValue(alias));

        ts.Add(new ValueReference(source));
        page.GetDocumentNode().SetEntry(StringResolver.Decode(-75575491), ts);
    }

    //______________________________________________________________
    //
    // private methods
    //______________________________________________________________

    /// <summary>
    /// Initializes graphics state objects for the annotation.
    /// </summary>
    protected override void WireProperties()
    {
        // output stream
        widget = new DocumentView();

        // widget must exist before these two calls, because both read its colors and border
        // settings.
        BuildPen();
        BuildBrushes();

        // From here on, this node's properties are the widget's own dictionary, so entries set
        // through GetProperties end up in the widget.
        SetProperties(widget.GetProperties());

        base.WireProperties();
        GetWidget().GetOrCreatePageDetails().aqav(StringResolver.Decode(-75564922));
    }

    /// <summary>
    /// Creates the border pen.
    /// </summary>
    void BuildPen()
    {
        // The width comes from the border settings, and the color from the same getter that
        // GetPenColor uses.
        float b = widget.PageTable().ytl();
        pen = new Pen2(widget.KeyBindings().hiq(), b);

        // set dashed border
        if (GetWidget().PageTable().ytm() == BorderStyle2.Dashed)
        {
            pen.DashStyle(DashKind.Custom);
            // A single-entry dash pattern of 3 divided by the width: width 1 gives 3 and width 3
            // gives 1.
            pen.DashPattern(new float[]
            {
                3 / b
            });
        }
    }

    /// <summary>
    /// Creates the background brush and a darker outline brush.
    /// </summary>
    void BuildBrushes()
    {
        fillBrush = new ColorStyle(widget.KeyBindings().hir());

        DeviceColor clr = new DeviceColor(widget.KeyBindings().hir());
        // Each channel is lowered by 64 and clamped at 0. Example: background (200, 50, 100) gives
        // outline (136, 0, 36).
        byte b = (byte)(clr.GetRedByte() - 64 >= 0 ? clr.GetRedByte() - 64 : 0);
        clr.SetRedByte(b);
        b = (byte)(clr.GetGreenByte() - 64 >= 0 ? clr.GetGreenByte() - 64 : 0);
        clr.SetGreenByte(b);
        b = (byte)(clr.GetBlueByte() - 64 >= 0 ? clr.GetBlueByte() - 64 : 0);
        clr.SetBlueByte(b);
        outlineBrush = new ColorStyle(clr);
    }
}   // class
