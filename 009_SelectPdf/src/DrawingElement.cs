/*
 * Represents a rectangular drawing region in the output document that holds its own child content,
 * margins and an optional transform. Its bounds, identifier, transform and margins are fields read
 * and set through accessor methods, and the renderer and margins are created only when first
 * requested. WriteTo first puts a clip rectangle matching the bounds at the front of the child
 * items. It then records kind, subkind, identifier, bounds, margins and, if one is set, the
 * transform as named entries. Only after that does it let the base class write the content.
 */
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using drawing = System.Drawing;

/// <summary>
/// Serves as its own ILayoutMetrics, reporting zero for all size factors and offsets and exposing
/// the base class's child collection as its bounds list.
/// </summary>
internal sealed class DrawingElement : BufferedPayload, ILayoutMetrics, ContentBlock
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ObjectUri uri;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private drawing::RectangleF bounds;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Transform2D transform;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ComponentBase margins;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private IGraphicsContext renderer;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Document2 document;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private object tag;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool clipInserted;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ArrayList extras;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfWriter writer;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private NamedObjectTable objectTable;

    /// <summary>
    /// Every instance gets its identifier from the owning document's GenerateUniqueId at
    /// construction, so GetId is set before any write.
    /// </summary>
    private DrawingElement(Document2 document)
    {
        this.document = document;

        SetId(this.document.GenerateUniqueId());
    }

    /// <summary>
    /// These bounds later produce both the clip rectangle and the bounds entry, so moving or
    /// resizing the region changes both.
    /// </summary>
    public DrawingElement(Document2 document, drawing::RectangleF bounds)
        : this(document)
    {
        this.bounds = bounds;
    }

    internal PdfWriter GetWriter()
    {
        return writer;
    }

    internal void SetWriter(PdfWriter value)
    {
        writer = value;
    }

    internal NamedObjectTable GetObjectTable()
    {
        return objectTable;
    }

    internal void SetObjectTable(NamedObjectTable value)
    {
        objectTable = value;
    }

    [SpecialName]
    public PointF GetLocation()
    {
        return bounds.Location;
    }

    [SpecialName]
    public void SetLocation(PointF value)
    {
        if (bounds.Location != value)
        {
            bounds.Location = value;
        }
    }

    [SpecialName]
    public SizeF GetSize()
    {
        return bounds.Size;
    }

    [SpecialName]
    public void SetSize(SizeF value)
    {
        if (bounds.Size != value)
        {
            bounds.Size = value;
        }
    }

    [SpecialName]
    public RectangleF GetRectangle()
    {
        return bounds;
    }

    [SpecialName]
    public void SetRectangle(RectangleF value)
    {
        if (bounds != value)
        {
            bounds = value;
        }
    }

    /// <summary>
    /// The renderer is created on first request and then reused; it is always a DocumentLayout,
    /// which InsertClipRectangle relies on when it casts the result.
    /// </summary>
    [SpecialName]
    public IGraphicsContext GetRenderer()
    {
        if (renderer == null)
        {
            renderer = new DocumentLayout(document, this);
        }

        return renderer;
    }

    /// <summary>
    /// If no margins are set, or null was set, an empty ComponentBase is created and kept, so the
    /// margins entry always has a value.
    /// </summary>
    ComponentBase ILayoutMetrics.GetMargins()
    {
        if (margins == null)
        {
            margins = new ComponentBase();
        }

        return margins;
    }

    void ILayoutMetrics.SetMargins(ComponentBase value)
    {
        if (!ReferenceEquals(margins, value))
        {
            margins = value;
        }
    }

    /// <summary>
    /// Returning zero for the factors and offsets means this region reports no scaling or offset to
    /// layout code.
    /// </summary>
    float ILayoutMetrics.GetWidthFactor()
    {
        return 0f;
    }

    float ILayoutMetrics.GetHeightFactor()
    {
        return 0f;
    }

    float ILayoutMetrics.GetLeftOffset()
    {
        return 0f;
    }

    float ILayoutMetrics.GetTopOffset()
    {
        return 0f;
    }

    ImageFrameCollection ILayoutMetrics.GetBounds()
    {
        return GetChildren();
    }

    protected internal string GetId()
    {
        if (uri != null)
        {
            return uri.GetPath();
        }

        return null;
    }

    /// <summary>
    /// A new ObjectUri is created only when the id differs from the current path, so setting the
    /// same id keeps the existing object.
    /// </summary>
    protected internal void SetId(string value)
    {
        if (uri == null || uri.GetPath() != value)
        {
            uri = new ObjectUri(value);
        }
    }

    protected internal ObjectUri GetUri()
    {
        return uri;
    }

    protected internal Transform2D GetTransform()
    {
        return transform;
    }

    protected internal void SetTransform(Transform2D value)
    {
        if (!ReferenceEquals(transform, value))
        {
            transform = value;
        }
    }

    protected internal object GetTag()
    {
        return tag;
    }

    protected internal void SetTag(object value)
    {
        tag = value;
    }

    private ILayoutMetrics AsLayoutMetrics()
    {
        return this;
    }

    public ArrayList GetExtras()
    {
        if (extras == null)
        {
            extras = new ArrayList();
        }

        return extras;
    }

    ILayoutMetrics ILayoutMetrics.GetParentMetrics()
    {
        return this;
    }

    /// <summary>
    /// The entries must be set before base.WriteTo, which writes what has been accumulated; a null
    /// writer is rejected before the element is changed.
    /// </summary>
    public override void WriteTo(CompressingWriter a)
    {
        if (a == null)
        {
            throw new System.Exception(StringResolver.Decode(-75901133));
        }

        WriteRequiredEntries();
        WriteOptionalEntries();

        base.WriteTo(a);
    }

    private void WriteRequiredEntries()
    {
        InsertClipRectangle();
        WriteKindEntry();
        WriteSubkindEntry();
        WriteIdEntry();
        WriteBoundsEntry();
        WriteMarginsEntry();
    }

    private void WriteOptionalEntries()
    {
        WriteTransformEntry();
    }

    /// <summary>
    /// Builds the clip from the current location and size. For example, bounds (10, 20, 100, 50)
    /// give a clip at x 10, y 20 with width 100 and height 50. The clip goes at index 0 so it comes
    /// before every existing child item.
    /// </summary>
    private void InsertClipRectangle()
    {
        if (clipInserted)
        {
            return;
        }

        clipInserted = true;

        DocumentLayout obj = GetRenderer() as DocumentLayout;
        SizeF sizeF = GetSize();

        Annotation item = obj.CreateClipRectangle(GetLocation().X, GetLocation().Y, sizeF.Width, sizeF.Height);

        ((ILayoutMetrics)this).GetBounds().InsertItem(0, item);
    }

    /// <summary>
    /// Kind and subkind use fixed names resolved at run time; only the id, bounds, margins and
    /// transform differ between instances.
    /// </summary>
    private void WriteKindEntry()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75517593));

        SetNamed(StringResolver.Decode(-75527449), key);
    }

    private void WriteSubkindEntry()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75759573));

        SetNamed(StringResolver.Decode(-75527467), key);
    }

    private void WriteIdEntry()
    {
        // The key comes from GetId, which is the path of the uri set in the constructor or by
        // SetId.
        ObjectUri key = ToKey(GetId());

        SetNamed(StringResolver.Decode(-75528125), key);
    }

    private void WriteBoundsEntry()
    {
        ShapeBounds shapeBounds = new ShapeBounds(GetRectangle());

        SetNamed(StringResolver.Decode(-75622485), shapeBounds);
    }

    private void WriteTransformEntry()
    {
        // The whole entry is skipped when no transform is set, so an untransformed region writes
        // no transform entry.
        if(GetTransform() != null)
        {
            SetNamed(StringResolver.Decode(-75501347), DrawingHelpers.MatrixToValueList(GetTransform().Matrix()));
        }
    }

    private void WriteMarginsEntry()
    {
        // Goes through the interface method so the margins are created on demand when none were
        // set.
        SetNamed(StringResolver.Decode(-75517609), AsLayoutMetrics().GetMargins());
    }
}
