/*
 * Parser steps here write a popped value into an array, dictionary or character buffer, or pop the
 * parser's dictionary stack. DeferredNode builds an outline tree lazily: the first call to
 * Previous, Next or Store walks the first-child and next-sibling chain of its table, reads each
 * child's colour, style, target and title, keeps the usable children, then recurses into them.
 * EndpointPair holds two device colours and an optional anchor. LinkElement ties a link annotation
 * to an action target. NamedItem4 reads and writes label, description and location through cached
 * XML children.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;

internal sealed class IndexedStoreOperation : CommandHandler
{
    /// <summary>
    /// Operands come off the result stack in reverse order, so the caller must have pushed target,
    /// then key, then value. If the target is none of the three handled kinds, all three operands
    /// are still consumed and nothing is stored.
    /// </summary>
    public override void Execute(ObjectStreamParser parser)
    {
        object value = parser.GetResult().PopValue();
        object key = parser.GetResult().PopValue();
        object target = parser.GetResult().PopValue();
        if (target is MatrixArray)
        {
            MatrixArray array = (MatrixArray)target;
            int index;
            // The key becomes the array slot; the conversion's return value is not checked.
            ValueConversion.TryGetInt(key, out index);
            array[index] = value;
            return;
        }
        if (target is DynamicDictionary)
        {
            ((DynamicDictionary)target)[(string)key] = value;
            return;
        }
        if (target is CharBuffer)
        {
            CharBuffer buffer = (CharBuffer)target;
            int position;
            ValueConversion.TryGetInt(key, out position);
            int code;
            ValueConversion.TryGetInt(value, out code);
            // The value is taken as a character code, so a value of 65 stores 'A' at that
            // position.
            buffer[position] = (char)code;
            return;
        }
    }
}

internal sealed class StackPopOperation : CommandHandler
{
    public override void Execute(ObjectStreamParser parser)
    {
        // Removes the top dictionary of the parser's dictionary stack and nothing else.
        parser.GetDictionaryStack().Pop();
    }
}

internal sealed class DeferredNode : DocumentNode
{
    /// <summary>
    /// A writer is required because every later read resolves entries of the table through it.
    /// </summary>
    internal DeferredNode(NamedObjectTable table, PdfWriter writer) : base(table)
    {
        if (writer == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.writer = writer;
    }

    [SpecialName]
    protected internal override DocumentNode Previous()
    {
        // Children load on first access only; the flag is set at the start of LoadChildren, so
        // repeated calls do not walk the chain again.
        if (!this.loaded)
        {
            this.LoadChildren();
        }
        return base.Previous();
    }

    [SpecialName]
    protected internal override void Parent(DocumentNode node)
    {
        // The setters in this class delegate straight to the base and never trigger loading.
        base.Parent(node);
    }

    [SpecialName]
    protected internal override DocumentNode Next()
    {
        if (!this.loaded)
        {
            this.LoadChildren();
        }
        return base.Next();
    }

    [SpecialName]
    protected internal override void Sibling(DocumentNode node)
    {
        base.Sibling(node);
    }

    [SpecialName]
    public override IDataSource2 Store()
    {
        if (!this.loaded)
        {
            this.LoadChildren();
        }
        return base.Store();
    }

    [SpecialName]
    public override void SetStore(IDataSource2 store)
    {
        base.SetStore(store);
    }

    private string ReadTitle()
    {
        string text = string.Empty;
        if (this.ToBase().ContainsName(StringResolver.Decode(-75526413)))
        {
            // The entry must resolve to a TextString. Without the entry the title is an empty
            // string, not null.
            text = (this.writer.WriteObject(this.ToBase().GetItem(StringResolver.Decode(-75526413))) as TextString).GetText();
        }
        return text;
    }

    private ColorValue ReadColor()
    {
        ColorValue result = ColorValue.GetEmpty();
        if (this.ToBase().ContainsName(StringResolver.Decode(-75684922)))
        {
            PdfArray components = this.writer.WriteObject(this.ToBase().GetItem(StringResolver.Decode(-75684922))) as PdfArray;
            // Exactly three numeric entries are required; any other shape keeps the empty colour.
            if (components == null || components.Count != 3)
            {
                return result;
            }
            double red;
            if (!TryReadNumber(components[0], out red))
            {
                return result;
            }
            double green;
            if (!TryReadNumber(components[1], out green))
            {
                return result;
            }
            double blue;
            if (!TryReadNumber(components[2], out blue))
            {
                return result;
            }
            // Each 0-1 component is scaled by 255 and truncated toward zero, so 0.5 becomes 127.
            result = new ColorValue((byte)((float)red * 255f), (byte)((float)green * 255f), (byte)((float)blue * 255f));
        }
        return result;
    }

    private LocalBookmarkStyle ReadStyle()
    {
        LocalBookmarkStyle style = LocalBookmarkStyle.Normal;
        if (this.ToBase().ContainsName(StringResolver.Decode(-75684969)))
        {
            double flags;
            if (!TryReadNumber(this.writer.WriteObject(this.ToBase().GetItem(StringResolver.Decode(-75684969))), out flags))
            {
                return style;
            }
            // The numeric flags are OR-ed into Normal. A value that cannot be read as a number
            // leaves the style at Normal.
            style = (LocalBookmarkStyle)((int)style | (int)flags);
        }
        return style;
    }

    private void WriteColor(ColorValue value)
    {
        // Writes the colour back as a three-number 0-1 array under the same key ReadColor reads.
        PdfArray components = new PdfArray(new float[]
        {
            value.GetRedByte() / 255f,
            value.GetGreenByte() / 255f,
            value.GetBlueByte() / 255f
        });
        this.ToBase()[StringResolver.Decode(-75684922)] = components;
    }

    private PdfDestination3 ReadDestination()
    {
        // Reads a target only while none is set; otherwise it falls through and returns the
        // existing destination. The direct entry is tried before the action entry.
        if (this.ToBase().ContainsName(StringResolver.Decode(-75576531)) && base.Destination() == null)
        {
            PdfArray destinationArray = this.ResolveDestinationArray(this.writer.WriteObject(this.ToBase().GetItem(StringResolver.Decode(-75576531))));
            if (destinationArray == null)
            {
                return null;
            }
            PdfPage5 page = ResolvePage(destinationArray);
            if (page == null)
            {
                return null;
            }
            base.SetAction(new PdfDestination3(page));
            // Index 0 holds the page and index 1 the fit type. In this branch only the fit type
            // handled by ApplyXyzPosition changes the location.
            ObjectUri fitType = destinationArray[1] as ObjectUri;
            if (fitType != null && fitType.GetPath() == StringResolver.Decode(-75577168))
            {
                this.ApplyXyzPosition(destinationArray, page);
            }
        }
        else if (this.ToBase().ContainsName(StringResolver.Decode(-75685348)) && base.Destination() == null)
        {
            NamedObjectTable action = this.writer.WriteObject(this.ToBase().GetItem(StringResolver.Decode(-75685348))) as NamedObjectTable;
            // The action table must resolve to a NamedObjectTable; its destination item may be an
            // array, a name or a string.
            PdfArray destinationArray = this.ResolveDestinationArray(action.GetItem(StringResolver.Decode(-75684883)));
            if (destinationArray == null)
            {
                return null;
            }
            PdfPage5 page = ResolvePage(destinationArray);
            if (page == null)
            {
                return null;
            }
            base.SetAction(new PdfDestination3(page));
            ObjectUri fitType = destinationArray[1] as ObjectUri;
            if (fitType != null)
            {
                if (fitType.GetPath() == StringResolver.Decode(-75578762))
                {
                    double top;
                    float y = 0f;
                    if (TryReadNumber(destinationArray[2], out top))
                    {
                        // Flips the vertical coordinate against the page height, so a top of 700
                        // on a 792-high page gives y = 92. For this fit type, index 2 is the top
                        // and x stays 0.
                        y = (float)(page.GetSize().Height - top);
                    }
                    base.Destination().SetLocation(new PointF(0f, y));
                }
                else if (fitType.GetPath() == StringResolver.Decode(-75577168))
                {
                    this.ApplyXyzPosition(destinationArray, page);
                }
            }
        }
        return base.Destination() as PdfDestination3;
    }

    private PdfArray ResolveDestinationArray(PdfObject destinationObject)
    {
        // An array is used as is. A name or string is looked up in the document, and stays
        // unresolved (null) when no document is available.
        PdfArray destinationArray = destinationObject as PdfArray;
        ObjectUri destinationName = destinationObject as ObjectUri;
        TextString destinationString = destinationObject as TextString;
        Document2 document = this.writer.GetContentWriter();
        if (document != null)
        {
            if (destinationName != null)
            {
                destinationArray = document.GetDestinationByName(destinationName);
            }
            else if (destinationString != null)
            {
                destinationArray = document.GetDestinationByString(destinationString);
            }
        }
        return destinationArray;
    }

    private static PdfPage5 ResolvePage(PdfArray destinationArray)
    {
        // The first array entry must wrap a PdfPage5; anything else yields null and no destination
        // is set.
        WrappedSource pageSource = destinationArray[0] as WrappedSource;
        if (pageSource == null || pageSource.Inner() == null)
        {
            return null;
        }
        return pageSource.Inner() as PdfPage5;
    }

    private void ApplyXyzPosition(PdfArray destinationArray, PdfPage5 page)
    {
        // Indices 2, 3 and 4 are left, top and zoom. Entries that are not numbers keep x or y at 0
        // and leave the zoom unchanged.
        object leftItem = destinationArray[2];
        object topItem = destinationArray[3];
        object zoomItem = destinationArray[4];
        float x = 0f;
        float y = 0f;
        double top;
        if (TryReadNumber(topItem, out top))
        {
            // The same height flip as above: top 600 on a 792-high page puts the target at y =
            // 192.
            y = (float)(page.GetSize().Height - top);
        }
        double left;
        if (TryReadNumber(leftItem, out left))
        {
            x = (float)left;
        }
        base.Destination().SetLocation(new PointF(x, y));
        double zoom;
        if (TryReadNumber(zoomItem, out zoom))
        {
            base.Destination().SetZoom((float)zoom);
        }
    }

    /// <summary>
    /// Only two numeric operand kinds are accepted. Anything else, including null, returns false
    /// with value 0.
    /// </summary>
    private static bool TryReadNumber(object item, out double value)
    {
        DoubleOperand operand = item as DoubleOperand;
        if (operand != null)
        {
            value = operand.GetScale();
            return true;
        }
        FixedValue fixedValue = item as FixedValue;
        if (fixedValue != null)
        {
            value = fixedValue.Value();
            return true;
        }
        value = 0;
        return false;
    }

    internal void LoadChildren()
    {
        // The flag must be set before base.Store() is reached. Store is overridden to call
        // LoadChildren while the flag is false, so setting it later would recurse without end.
        this.loaded = true;
        DeferredNode child = null;
        try
        {
            child = this.GetFirstChild(this);
        }
        catch
        {
            // If the first child cannot be read, the node stays with no children.
            return;
        }
        while (child != null)
        {
            // Colour, style and target are read in separate try blocks, so a failure in one still
            // lets the others be applied to the same child.
            child.Parent(this);
            try
            {
                child.SetColor(child.ReadColor());
            }
            catch
            {
            }
            try
            {
                child.SetStyle(child.ReadStyle());
            }
            catch
            {
            }
            try
            {
                child.SetAction(child.ReadDestination());
                child.SetLabel(child.ReadTitle());
                // Only children with both a destination and a label are added to the store.
                if (child.Destination() != null && child.Label() != null)
                {
                    base.Store().Add(child);
                }
            }
            catch
            {
            }
            try
            {
                child = child.GetNext() as DeferredNode;
            }
            catch
            {
                // If the next sibling cannot be read, the method returns before the recursion
                // below, so children already stored are not loaded further.
                return;
            }
        }
        // Each stored child then loads its own subtree depth-first. A failure in one subtree is
        // ignored and the loop moves on to the next child.
        IItemSource enumerator = base.Store().GetItems();
        try
        {
            while (enumerator.MoveNext())
            {
                DeferredNode node = (DeferredNode)enumerator.Current();
                try
                {
                    node.LoadChildren();
                }
                catch
                {
                }
            }
        }
        finally
        {
            // The enumerator is disposed only if it implements IDisposable, even when a step
            // throws.
            IDisposable disposable = enumerator as IDisposable;
            if (disposable != null)
            {
                disposable.Dispose();
            }
        }
    }

    private DeferredNode GetFirstChild(DeferredNode node)
    {
        DeferredNode child = null;
        NamedObjectTable table = node.ToBase();
        if (table.ContainsName(StringResolver.Decode(-75618437)))
        {
            // The child entry is resolved through the writer; no object id is copied here, unlike
            // GetNext.
            child = new DeferredNode(this.writer.WriteObject(table.GetItem(StringResolver.Decode(-75618437))) as NamedObjectTable, this.writer);
        }
        return child;
    }

    private DocumentNode GetNext()
    {
        DocumentNode result = null;
        if (this.ToBase().ContainsName(StringResolver.Decode(-75574824)))
        {
            NamedObjectTable table = this.writer.WriteObject(this.ToBase().GetItem(StringResolver.Decode(-75574824))) as NamedObjectTable;
            result = new DeferredNode(table, this.writer);
            // The sibling node receives the object id of the resolved table through the writer.
            this.writer.CopyObjectId(table, result);
        }
        return result;
    }

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool loaded;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfWriter writer;
}

/// <summary>
/// Describes a two-colour fill. The two-argument constructor leaves the anchor at its default
/// value.
/// </summary>
internal sealed class EndpointPair : Fill2
{
    public EndpointPair(DeviceColor first, DeviceColor second)
    {
        this.First(first);
        this.Second(second);
    }

    public EndpointPair(DeviceColor first, DeviceColor second, Alignment2 anchor)
    {
        this.First(first);
        this.Second(second);
        this.Anchor(anchor);
    }

    public DeviceColor First()
    {
        return this.first;
    }

    public void First(DeviceColor value)
    {
        this.first = value;
    }

    public DeviceColor Second()
    {
        return this.second;
    }

    public void Second(DeviceColor value)
    {
        this.second = value;
    }

    public Alignment2 Anchor()
    {
        return this.anchor;
    }

    public void Anchor(Alignment2 value)
    {
        this.anchor = value;
    }

    private DeviceColor first;

    private DeviceColor second;

    private Alignment2 anchor;
}

internal sealed class LinkElement : OwnerBoundControl, StructureElement, IHasKind
{
    /// <summary>
    /// Both constructors reject a null target before storing it through SetTarget.
    /// </summary>
    public LinkElement(PdfPage2 page, RectangleF bounds, ActionTarget target) : base(page, bounds)
    {
        if (target == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.SetTarget(target);
        this.Initialize();
    }

    public LinkElement(PdfPage2 page, RectangleF bounds, ActionTarget target, string text) : base(page, bounds, text)
    {
        if (target == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.SetTarget(target);
        this.Initialize();
    }

    [SpecialName]
    public ActionTarget Endpoint()
    {
        // Returns null when the stored item is not a PdfDestination3.
        return base.GetItem(StringResolver.Decode(-75576531)) as PdfDestination3;
    }

    public void SetTarget(ActionTarget target)
    {
        // Sends the target only when it is not the same instance as the stored item. When the
        // stored item is missing or of another type, any non-null target is sent.
        if (!ReferenceEquals(base.GetItem(StringResolver.Decode(-75576531)) as PdfDestination3, target))
        {
            base.SendCommand(target);
        }
    }

    [SpecialName]
    public override AnnotationType Style()
    {
        // Always reports a link annotation, whatever target is set.
        return AnnotationType.Link;
    }

    private void Initialize()
    {
    }
}

/// <summary>
/// Each property reads or writes the inner XML, or a Uri value, of a cached child element. The
/// setters throw when given null.
/// </summary>
internal sealed class NamedItem4 : CachedXmlPart
{
    public string Label()
    {
        return base.GetCachedChild(StringResolver.Decode(-75667581)).GetInnerXml();
    }

    public void Label(string value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        base.GetCachedChild(StringResolver.Decode(-75667581)).SetInnerXml(value);
    }

    public string Description()
    {
        return base.GetCachedChild(StringResolver.Decode(-75951662)).GetInnerXml();
    }

    public void Description(string value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        base.GetCachedChild(StringResolver.Decode(-75951662)).SetInnerXml(value);
    }

    public Uri Location()
    {
        return base.GetCachedChild(StringResolver.Decode(-75634114)).GetUriValue();
    }

    public void Location(Uri value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        base.GetCachedChild(StringResolver.Decode(-75634114)).SetUriValue(value);
    }

    [SpecialName]
    protected override string GetAttributeName()
    {
        // Returns a fixed attribute name, and the next method a fixed attribute value, used by the
        // base class when it identifies this part.
        return StringResolver.Decode(-75940589);
    }

    [SpecialName]
    protected override string GetAttributeValue()
    {
        return StringResolver.Decode(-75940561);
    }

    protected override void OnAfterWrite()
    {
    }
}
