/*
 * Represents one recorded drawing call whose arguments live in a change notifier and are mirrored
 * into a working array that is handed to a renderer. Every notifier change, and deserialization,
 * replaces the working array with a fresh copy. Move and Resize read the notifier's values, shift
 * them and write the results into the working slots. Resize also updates the bounds and informs an
 * owning group. CreateHandler binds a renderer method chosen by the kind, and Invoke calls it with
 * the working array as arguments.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.Serialization;

internal sealed class AnchoredShape : CollectionItem, IDisposable, IDeserializationCallback
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private BackingItemList owner;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string name;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DrawOperation2 kind;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private RectangleF bounds;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private AnchorSides anchor;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool selected;
    /// <summary>
    /// Working copy of the call arguments; its order and types must match the parameters of the
    /// delegate from CreateHandler, because Invoke passes it as the argument list.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private object[] currentValues;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ChangeNotifier observable;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool disposed;

    /// <summary>
    /// Subscribes to its own notifier so every value change reloads the working copy through
    /// LoadValues.
    /// </summary>
    public AnchoredShape()
    {
        this.observable = new ChangeNotifier();
        this.observable.AddChangedHandler(this.OnValuesChanged);
    }

    public AnchoredShape(BackingItemList oBF)
        : this()
    {
        // A null owner is rejected with an exception.
        this.owner = (oBF != null ? oBF : throw new Exception("objReplaceElement_par"));
    }

    public AnchoredShape(BackingItemList oBF, string str)
        : this(oBF)
    {
        this.name = str;
    }

    public BackingItemList Owner => this.owner;

    public string Name
    {
        get => this.name;
        set
        {
            if (this.name != value)
            {
                this.name = value;
            }
        }
    }

    public DrawOperation2 Kind => this.kind;

    public void ApplyKind(DrawOperation2 dxeOPE)
    {
        if (this.kind != dxeOPE)
        {
            this.kind = dxeOPE;
        }
    }

    public RectangleF Bounds
    {
        get => this.bounds;
        set
        {
            // Only a real change reaches UpdateGroup, so assigning an equal rectangle does not
            // notify an owning group.
            if (this.bounds != value)
            {
                this.bounds = value;
                this.UpdateGroup(value);
            }
        }
    }

    public AnchorSides Anchor
    {
        get => this.anchor;
        set
        {
            if (this.anchor != value)
            {
                this.anchor = value;
            }
        }
    }

    public bool Selected
    {
        get => this.selected;
        set
        {
            if (this.selected != value)
            {
                this.selected = value;
            }
        }
    }

    public object[] GetValues() => this.GetObservable().Items();

    public void SetValues(object[] par)
    {
        this.GetObservable().SetItems(par);
    }

    public ChangeNotifier GetObservable() => this.observable;

    /// <summary>
    /// Moves the subscription from the old notifier to the new one so only the current notifier
    /// triggers reloads; the argument must not be null, since the handler is added to it directly.
    /// </summary>
    public void SetObservable(ChangeNotifier pvpessprArgs)
    {
        if (this.observable != pvpessprArgs)
        {
            if (this.observable != null)
            {
                this.observable.RemoveChangedHandler(this.OnValuesChanged);
            }

            this.observable = pvpessprArgs;
            this.observable.AddChangedHandler(this.OnValuesChanged);
        }
    }

    /// <summary>
    /// A name counts only when it is non-null and non-empty; Move and ComputeValue both depend on
    /// this.
    /// </summary>
    internal bool HasName() => this.Name != null && this.Name.Length > 0;

    private object[] GetCurrentValues() => this.currentValues;

    /// <summary>
    /// Unhooks the change handler so the notifier no longer calls into this instance; the disposed
    /// flag makes later calls do nothing.
    /// </summary>
    public void Dispose()
    {
        if (!this.disposed)
        {
            if (this.owner != null)
            {
                this.owner = null;
            }
            if (this.name != null)
            {
                this.name = null;
            }
            if (this.currentValues != null)
            {
                this.currentValues = null;
            }
            if (this.observable != null)
            {
                this.observable.RemoveChangedHandler(this.OnValuesChanged);
                this.observable = null;
            }
            this.disposed = true;
            GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Rebuilds the working copy from the notifier's items once the object graph is deserialized.
    /// </summary>
    void IDeserializationCallback.OnDeserialization(object sender) => this.LoadValues(this.GetObservable().Items());

    private void OnValuesChanged(object A_0, EventArgs A_1)
    {
        this.LoadValues(this.GetObservable().Items());
    }

    internal void Accept(Document2 A_0)
    {
    }

    /// <summary>
    /// Applies a container size change whose delta per axis is sief minus sfG. Left plus right
    /// anchors keep the left edge and stretch the width, never below zero; a right anchor alone
    /// shifts the shape. Top and bottom behave the same vertically. Example: bounds (10, 20, 100,
    /// 50), anchors Left|Right|Top, widths 300 and 200: left stays 10, width becomes 200, top stays
    /// 20, height stays 50.
    /// </summary>
    protected internal void Resize(SizeF sief, SizeF sfG)
    {
        RectangleF rfH = this.Bounds;
        float single = rfH.Width;
        rfH = this.Bounds;
        float height = rfH.Height;
        bool flag = (this.Anchor & AnchorSides.Left) != AnchorSides.Default;
        float left = 0f;
        float top = 0f;
        bool anchoredTop = (this.Anchor & AnchorSides.Top) != AnchorSides.Default;
        bool right = (this.Anchor & AnchorSides.Right) != AnchorSides.Default;
        bool bottom = (this.Anchor & AnchorSides.Bottom) != AnchorSides.Default;
        if (flag)
        {
            rfH = this.Bounds;
            left = rfH.Left;
            if (right)
            {
                rfH = this.Bounds;
                single = rfH.Width + (sief.Width - sfG.Width);
                single = (single < 0f ? 0f : single);
            }
        }
        else if (right)
        {
            rfH = this.Bounds;
            left = rfH.Left + (sief.Width - sfG.Width);
        }
        if (anchoredTop)
        {
            rfH = this.Bounds;
            top = rfH.Top;
            if (bottom)
            {
                rfH = this.Bounds;
                height = rfH.Height + (sief.Height - sfG.Height);
                height = (height < 0f ? 0f : height);
            }
        }
        else if (bottom)
        {
            rfH = this.Bounds;
            top = rfH.Top + (sief.Height - sfG.Height);
        }
        // Assigning Bounds informs an owning group when the rectangle changed; the new bounds then
        // go into slot 0 of both arrays.
        this.Bounds = new RectangleF(left, top, single, height);
        this.SetRectangleValue(this.Bounds);
    }

    /// <summary>
    /// Without a name this yields null; otherwise the owner must be a NamedValueSource, because the
    /// as-cast result is dereferenced directly.
    /// </summary>
    protected internal object ComputeValue() => this.HasName() ? (this.Owner as NamedValueSource).Resolve(this.Name) : null;

    /// <summary>
    /// Shifts the stored arguments by pinP according to the kind. Polygons shift a point array in
    /// slot 0, and rectangle-like kinds shift a rectangle in slot 0. Single-position kinds and
    /// templates shift one point. Paths shift a point plus the segments in slot 1, lines two points
    /// and Bezier curves four. Watermarks are left alone, and unlisted kinds throw.
    /// </summary>
    protected internal void Move(PointF pinP)
    {
        int num = -1;
        switch (this.Kind)
        {
            case DrawOperation2.DrawPolygon:
                this.OffsetPoints(0, pinP);
                break;
            case DrawOperation2.DrawMultiText:
            case DrawOperation2.DrawRectangle:
            case DrawOperation2.DrawArc:
            case DrawOperation2.DrawPie:
                this.OffsetRectangle(0, pinP);
                num = 1;
                break;
            case DrawOperation2.DrawRTFText:
            case DrawOperation2.DrawText:
            case DrawOperation2.DrawCircle:
            case DrawOperation2.DrawEllipse:
            case DrawOperation2.DrawImage:
            case DrawOperation2.DrawImageWithImageSoftMask:
                this.OffsetPoint(0, pinP);
                num = 1;
                break;
            case DrawOperation2.DrawPath:
                this.OffsetPoint(0, pinP);
                this.OffsetSegments(1, pinP);
                break;
            case DrawOperation2.DrawLine:
                this.OffsetPoint(0, pinP);
                this.OffsetPoint(1, pinP);
                break;
            case DrawOperation2.DrawCurveBezier:
                this.OffsetPoint(0, pinP);
                this.OffsetPoint(1, pinP);
                this.OffsetPoint(2, pinP);
                this.OffsetPoint(3, pinP);
                break;
            case DrawOperation2.DrawPDFTemplate:
                this.OffsetPoint(0, pinP);
                break;
            case DrawOperation2.DrawTextWatermark:
            case DrawOperation2.DrawImageWatermark:
                break;
            default:
                throw new Exception("Not yet implemented.");
        }
        // For rectangle and single-point kinds, a named shape then has slot 1 of the working copy
        // replaced by the value its owner resolves for the name.
        if (this.HasName() && num >= 0)
        {
            this.GetCurrentValues()[num] = this.ComputeValue();
        }
    }

    /// <summary>
    /// Invokes the bound renderer method with the working copy as arguments; a count or type
    /// mismatch makes DynamicInvoke throw.
    /// </summary>
    protected internal object Invoke(IGraphicsContext new_value)
    {
        if (new_value == null)
        {
            throw new Exception("fct");
        }
        return this.CreateHandler(new_value).DynamicInvoke(this.GetCurrentValues());
    }

    protected internal Delegate CreateHandler(IGraphicsContext fct)
    {
        if (fct == null)
        {
            throw new Exception("fct");
        }
        // Except for Pie, which binds FillRectSpan on the context itself, each kind casts the
        // context to ITextRenderer2, so a context lacking that interface fails with an
        // InvalidCastException.
        switch (this.Kind)
        {
            case DrawOperation2.DrawArc:
                return new ArcDelegate(((ITextRenderer2)fct).DrawRectSpan);
            case DrawOperation2.DrawPie:
                return new PieDelegate(fct.FillRectSpan);
            case DrawOperation2.DrawCircle:
                return new CircleDelegate(((ITextRenderer2)fct).DrawArcAt);
            case DrawOperation2.DrawCurveBezier:
                return new BezierDelegate(((ITextRenderer2)fct).DrawCurve);
            case DrawOperation2.DrawEllipse:
                return new EllipseDelegate(((ITextRenderer2)fct).DrawBezierAt);
            case DrawOperation2.DrawImage:
                return new ImageDelegate(((ITextRenderer2)fct).DrawImageAt);
            case DrawOperation2.DrawImageWithImageSoftMask:
                return new SoftMaskImageDelegate(((ITextRenderer2)fct).DrawImagePair);
            case DrawOperation2.DrawLine:
                return new LineDelegate(((ITextRenderer2)fct).DrawSegment);
            case DrawOperation2.DrawMultiText:
                return new MultiTextDelegate(((ITextRenderer2)fct).MeasureTextInRect);
            case DrawOperation2.DrawPath:
                return new PathDelegate(((ITextRenderer2)fct).DrawGlyphs);
            case DrawOperation2.DrawPolygon:
                return new PolygonDelegate(((ITextRenderer2)fct).DrawPolyline);
            case DrawOperation2.DrawRectangle:
                return new RectangleDelegate(((ITextRenderer2)fct).DrawRect);
            case DrawOperation2.DrawText:
                return new TextDelegate(((ITextRenderer2)fct).DrawTextAtPoint);
            case DrawOperation2.DrawTextWatermark:
                return new TextMeasureHandler(((ITextRenderer2)fct).MeasureString);
            case DrawOperation2.DrawImageWatermark:
                return new ImageMeasureHandler(((ITextRenderer2)fct).MeasureImage);
            case DrawOperation2.DrawPDFTemplate:
                return new TemplateDelegate(((ITextRenderer2)fct).DrawLayoutAt);
            default:
                throw new Exception("Not yet implemented.");
        }
    }

    /// <summary>
    /// Copies into a new array, so later writes into working slots leave the passed array
    /// untouched; the elements themselves are shared, not cloned.
    /// </summary>
    internal void LoadValues(object[] A_0)
    {
        if (A_0 == null)
        {
            throw new Exception("values_par");
        }
        this.currentValues = new object[A_0.Length];
        A_0.CopyTo(this.currentValues, 0);
    }

    /// <summary>
    /// Writes the rectangle into slot 0 of the array GetValues returns and into the working copy.
    /// </summary>
    private void SetRectangleValue(RectangleF rfI)
    {
        object[] objArray = this.GetValues();
        objArray[0] = rfI;
        this.GetCurrentValues()[0] = rfI;
    }

    private void OffsetSegments(int A_0, PointF A_1)
    {
        PointF pointF;
        // Each segment's three points are shifted, and the segment is replaced inside the array
        // read from the notifier, which is then stored in the working slot. For example, offset
        // (5, -2) moves point (1, 1) to (6, -1).
        PathSegment2[] objArray = this.GetValues()[A_0] as PathSegment2[];
        if (objArray == null)
        {
            throw new Exception("Missing bezier curve information.");
        }
        int num = 0;
        int length = objArray.Length;
        while (num < length)
        {
            PathSegment2 segment = objArray[num];
            pointF = segment.FirstPoint();
            float x = pointF.X + A_1.X;
            pointF = segment.FirstPoint();
            PointF pointF1 = new PointF(x, pointF.Y + A_1.Y);
            pointF = segment.SecondPoint();
            float x1 = pointF.X + A_1.X;
            pointF = segment.SecondPoint();
            PointF pointF2 = new PointF(x1, pointF.Y + A_1.Y);
            pointF = segment.ThirdPoint();
            float x2 = pointF.X + A_1.X;
            pointF = segment.ThirdPoint();
            PointF pointF3 = new PointF(x2, pointF.Y + A_1.Y);
            objArray[num] = new PathSegment2(pointF1, pointF2, pointF3);
            num++;
        }
        this.GetCurrentValues()[A_0] = objArray;
    }

    private void OffsetPoints(int A_0, PointF A_1)
    {
        // Shifts each point in place inside the array read from the notifier and stores that array
        // in the working slot; a slot that is not a PointF array throws.
        PointF[] objArray = this.GetValues()[A_0] as PointF[];
        if (objArray == null)
        {
            throw new Exception("Missing path curve information.");
        }
        int num = 0;
        int length = objArray.Length;
        while (num < length)
        {
            PointF pointF = objArray[num];
            objArray[num] = new PointF(pointF.X + A_1.X, pointF.Y + A_1.Y);
            num++;
        }
        this.GetCurrentValues()[A_0] = objArray;
    }

    private void OffsetPoint(int A_0, PointF A_1)
    {
        // Unboxing yields a copy, so the notifier's stored point stays unchanged; the moved point
        // is computed from the notifier's value, not from the previous working value.
        PointF item = (PointF)this.GetValues()[A_0];
        item.X += A_1.X;
        item.Y += A_1.Y;
        this.GetCurrentValues()[A_0] = item;
    }

    private void OffsetRectangle(int A_0, PointF A_1)
    {
        // Works like OffsetPoint for a rectangle: only its location moves, its size is kept, and
        // it again starts from the notifier's value.
        RectangleF item = (RectangleF)this.GetValues()[A_0];
        item.X += A_1.X;
        item.Y += A_1.Y;
        this.GetCurrentValues()[A_0] = item;
    }

    private void UpdateGroup(RectangleF A_0)
    {
        // Only owners that are ItemGroup instances hear about bounds changes; other owners are
        // ignored.
        ItemGroup group = this.owner as ItemGroup;
        if (group != null)
        {
            group.OnChildBoundsChanged(A_0);
        }
    }
}
