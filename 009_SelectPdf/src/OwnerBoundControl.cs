/*
 * Models a page-bound annotation as a named-object table. Constructors store the document, write
 * the bounds and a fixed tag entry, and add a wrapper of this object to a page's child elements.
 * Colour, line width, flags and container live in fields and become entries only when WriteTo runs
 * WriteDefaults, WriteAppearance and ValidateConformance. The base write then runs with the bounds
 * converted to display coordinates. Under an archival conformance level, WriteAppearance forces
 * the flags, and forbidden subtypes or action types throw.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;

internal class OwnerBoundControl : NamedObjectTable, IHasKind
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfPage2 owner;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Color foreColor = Color.Empty;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float lineWidth;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfContentSection contentSection;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PageContent2 flags;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ActionBase container;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private WrappedSource ownerReference;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Document2 document;

    /// <summary>
    /// The document must be set before Initialize runs. Owner is still null at that point, so
    /// RebindOwner does nothing from this constructor.
    /// </summary>
    public OwnerBoundControl(Document2 document, RectangleF rectangle)
    {
        if (document == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.document = document;
        Bounds(rectangle);
        Initialize();
    }

    public OwnerBoundControl(PdfPage2 page, RectangleF rect)
        : this((page as DocumentPage).GetDocument(), rect)
    {
        // Owner is set before BindOwner so GetOwner returns the page even when BindOwner leaves
        // owner untouched.
        owner = page;
        BindOwner(page);
    }

    public OwnerBoundControl(PdfPage2 page, RectangleF rectangle, string content)
        : this(page, rectangle)
    {
        Text(content);
    }

    [SpecialName]
    public RectangleF Bounds()
    {
        // Bounds are read back from the stored ShapeBounds entry rather than a field; with no
        // entry the result is RectangleF.Empty.
        if (GetItem(StringResolver.Decode(-75575781)) is ShapeBounds shape)
        {
            return shape.GetBounds();
        }
        return RectangleF.Empty;
    }

    [SpecialName]
    public void Bounds(RectangleF value)
    {
        if (GetItem(StringResolver.Decode(-75575781)) is ShapeBounds shape)
        {
            shape.GetBounds();
        }
        // Every set replaces the entry with a new ShapeBounds.
        WriteBounds(value);
    }

    [SpecialName]
    public string Text()
    {
        if (GetItem(StringResolver.Decode(-75671123)) is TextString textString)
        {
            return textString.xoq();
        }
        return null;
    }

    [SpecialName]
    public void Text(string value)
    {
        // The current text is read as in Text(), null when absent, so an equal value writes
        // nothing; this includes setting null when no entry exists.
        string text = ((!(GetItem(StringResolver.Decode(-75671123)) is TextString textString)) ? ((string)null) : textString.xoq());
        if (text != value)
        {
            WriteText(value);
        }
    }

    public PdfPage2 GetOwner()
    {
        return owner;
    }

    [SpecialName]
    public Color ForeColor()
    {
        return foreColor;
    }

    [SpecialName]
    public void ForeColor(Color value)
    {
        if (foreColor != value)
        {
            foreColor = value;
        }
    }

    [SpecialName]
    public float LineWidth()
    {
        return lineWidth;
    }

    [SpecialName]
    public void LineWidth(float value)
    {
        if (lineWidth != value)
        {
            lineWidth = value;
        }
    }

    [SpecialName]
    public IContentSection Layout()
    {
        // The section is created on first access using the bounds at that moment, and later Bounds
        // changes are not passed to it. WriteAppearance adds it only once it exists.
        if (contentSection == null)
        {
            contentSection = new PdfContentSection(document, Bounds());
        }
        return contentSection;
    }

    [SpecialName]
    public PageContent2 Flags()
    {
        return flags;
    }

    [SpecialName]
    public void Flags(PageContent2 value)
    {
        if (flags != value)
        {
            flags = value;
        }
    }

    [SpecialName]
    public ActionReference Container()
    {
        return container;
    }

    [SpecialName]
    public void Container(ActionReference value)
    {
        if ((object)container != value)
        {
            // Only ActionBase instances are kept; any other ActionReference is stored as null.
            container = value as ActionBase;
        }
    }

    [SpecialName]
    public virtual AnnotationType Style()
    {
        return AnnotationType.Default;
    }

    public override void WriteTo(CompressingWriter value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901133));
        }
        // All state entries are written first. The stored rectangle is then swapped for its
        // display form during the base write and restored afterwards, so Bounds() keeps returning
        // the caller's rectangle.
        WriteAllState();
        if (!(GetItem(StringResolver.Decode(-75575781)) is ShapeBounds shape))
        {
            base.WriteTo(value);
            return;
        }
        RectangleF rc = shape.GetBounds();
        shape.SetBounds(ToDisplayRect(rc));
        base.WriteTo(value);
        shape.SetBounds(rc);
    }

    /// <summary>
    /// Initialize and WriteDefaults both call this, so a control with an owner is added back to the
    /// page's children if it is missing.
    /// </summary>
    protected virtual void RebindOwner()
    {
        if (GetOwner() != null)
        {
            BindOwner(GetOwner());
        }
    }

    internal void BindOwner(PdfPage2 page)
    {
        if (page == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        DocumentPage documentPage = page as DocumentPage;
        // One wrapper is created and reused, so repeated binds and Unbind all work with the same
        // instance.
        if (ownerReference == null)
        {
            ownerReference = new WrappedSource(this);
        }
        // Nothing changes, and owner is not updated, when the page already holds the wrapper or is
        // not a DocumentPage.
        if (documentPage != null && !documentPage.GetChildElements().ContainsItem(ownerReference))
        {
            documentPage.GetChildElements().AddItem(ownerReference);
            owner = page;
        }
    }

    internal virtual void Unbind()
    {
        (GetOwner() as DocumentPage).GetChildElements().RemoveItem(ownerReference);
    }

    protected AnnotationType ParseStyle(string value)
    {
        // Null and empty strings are rejected with separate messages before Enum.Parse, which
        // throws for names that are not AnnotationType members.
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (value == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75891585));
        }
        Type typeFromHandle = typeof(AnnotationType);
        string value2 = value;
        return (AnnotationType)Enum.Parse(typeFromHandle, value2);
    }

    protected void WriteStyle(AnnotationType value)
    {
        // NotSpecified is written as Text, so the entry always holds a concrete name.
        value = ((value == AnnotationType.NotSpecified) ? AnnotationType.Text : value);
        ObjectUri dictionaryWrapper = new ObjectUri(DrawingHelpers.EnumToName(value));
        SetNamed(StringResolver.Decode(-75527467), dictionaryWrapper);
    }

    protected void WriteBounds(RectangleF rect)
    {
        ShapeBounds rectangleWrapper = new ShapeBounds(rect);
        SetNamed(StringResolver.Decode(-75575781), rectangleWrapper);
    }

    protected void WriteText(string value)
    {
        TextString stringWrapper = new TextString(value);
        SetNamed(StringResolver.Decode(-75671123), stringWrapper);
    }

    protected void SendCommand(ActionTarget value)
    {
        if (!(value is PdfObject command))
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        AddNamedItem(StringResolver.Decode(-75576531), command);
    }

    protected void WriteTag()
    {
        ObjectUri dictionaryWrapper = new ObjectUri(StringResolver.Decode(-75573006));
        AddNamedItem(StringResolver.Decode(-75527449), dictionaryWrapper);
    }

    private void Initialize()
    {
        WriteTag();
        foreColor = Color.Empty;
        lineWidth = 0f;
        RebindOwner();
    }

    private void WriteDefaults()
    {
        RebindOwner();
        // Colour is written only when it is set and no colour entry exists yet. An existing entry,
        // including one from an earlier WriteTo, is therefore not replaced by later ForeColor
        // changes.
        if (!ForeColor().IsEmpty && !ContainsName(StringResolver.Decode(-75684922)))
        {
            PdfArray value = new PdfArray(DrawingHelpers.ColorToVector(ForeColor()));
            SetNamed(StringResolver.Decode(-75684922), value);
        }
        // The border array is [0, 0, LineWidth], for example [0, 0, 0] at the default width, and
        // it is likewise written only once.
        if (!ContainsName(StringResolver.Decode(-75574190)))
        {
            FixedValue value2 = new FixedValue(0L);
            PdfArray border = new PdfArray();
            border.AddItem(value2);
            border.AddItem(value2);
            border.AddItem(new DoubleOperand(LineWidth()));
            AddNamedItem(StringResolver.Decode(-75574190), border);
        }
        // Style() is virtual, so subclasses supply their subtype here; the base class returns
        // Default.
        if (!ContainsName(StringResolver.Decode(-75527467)))
        {
            WriteStyle(Style());
        }
    }

    private void WriteAppearance()
    {
        if (contentSection != null)
        {
            AddNamedItem(StringResolver.Decode(-75574937), contentSection);
        }
        // Under an archival level, Print is set and Invisible, Hidden and NoView are cleared; for
        // example, Hidden|NoView becomes Print alone.
        if (Document2.IsPdfA(document.GetConformanceLevel()))
        {
            flags |= PageContent2.Print;
            flags &= ~(PageContent2.Invisible | PageContent2.Hidden | PageContent2.NoView);
        }
        if (flags != 0)
        {
            WriteFlags();
        }
        WriteContainer();
    }

    private void WriteContainer()
    {
        if (container != null)
        {
            ObjectUri dictionaryWrapper = ToKey(StringResolver.Decode(-75685348));
            AddItem(dictionaryWrapper, container);
        }
    }

    protected virtual void WriteAllState()
    {
        WriteDefaults();
        WriteAppearance();
        ValidateConformance();
    }

    private void ValidateConformance()
    {
        // Checks run only when a document reports an archival level.
        if (document == null || !Document2.IsPdfA(document.GetConformanceLevel()))
        {
            return;
        }
        // The style entry is checked with IsForbiddenStyle and the container's action type with
        // IsForbiddenAction; a match throws with the offending value in the message.
        if (GetItem(StringResolver.Decode(-75527467)) is ObjectUri style && IsForbiddenStyle(style.GetPath()))
        {
            throw new Exception(StringResolver.Decode(-75896700) + style.GetPath() + StringResolver.Decode(-75896650));
        }
        if ((GetItem(StringResolver.Decode(-75685348)) as NamedObjectTable)?.GetItem(StringResolver.Decode(-75685778)) is ObjectUri action && IsForbiddenAction(action.GetPath()))
        {
            throw new Exception(StringResolver.Decode(-75896700) + action.GetPath() + StringResolver.Decode(-75896496));
        }
    }

    private static bool IsForbiddenStyle(string subtype)
    {
        // A subtype equal to any of the four resolved names is forbidden.
        if (!(subtype == StringResolver.Decode(-75576315)) && !(subtype == StringResolver.Decode(-75567376)) && !(subtype == StringResolver.Decode(-75587678)))
        {
            return subtype == StringResolver.Decode(-75519481);
        }
        return true;
    }

    private static bool IsForbiddenAction(string subtype)
    {
        // A null action type is never forbidden; any other value is forbidden only if it equals
        // one of the eleven resolved names.
        if (subtype == null)
        {
            return false;
        }
        return subtype == StringResolver.Decode(-75576315)
            || subtype == StringResolver.Decode(-75567376)
            || subtype == StringResolver.Decode(-75595108)
            || subtype == StringResolver.Decode(-75897322)
            || subtype == StringResolver.Decode(-75564818)
            || subtype == StringResolver.Decode(-75897306)
            || subtype == StringResolver.Decode(-75897289)
            || subtype == StringResolver.Decode(-75577487)
            || subtype == StringResolver.Decode(-75578172)
            || subtype == StringResolver.Decode(-75896892)
            || subtype == StringResolver.Decode(-75896877);
    }

    internal RectangleF ToDisplayRect(RectangleF rc)
    {
        // The rectangle is flipped on the Y axis and its origin converted through the owner's
        // DocumentLayout, while the size is kept. This requires an owner whose renderer is a
        // DocumentLayout.
        RectangleF rectangleF = rc;
        DocumentLayout layout = owner.GetRenderer() as DocumentLayout;
        layout.FlipRectangleY(ref rectangleF);
        PointF point = layout.ConvertCoordinates(rectangleF.X, rectangleF.Y);
        return new RectangleF(point, rectangleF.Size);
    }

    private void WriteFlags()
    {
        FixedValue value = new FixedValue((long)flags);
        SetNamed(StringResolver.Decode(-75684969), value);
    }
}
