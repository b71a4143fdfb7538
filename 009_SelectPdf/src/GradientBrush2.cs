/*
 * Describes a two-colour linear gradient as a shading resource. The constructors fix a start and
 * end point from explicit points, from a direction across a rectangle, or from an angle, and
 * SetCoordinates writes them into the colour dictionary. The colours feed a ColorRamp, which is
 * either a plain two-stop ramp or one produced by an attached GradientStops. Every change to
 * colours, stops or ramp rebuilds the colour space through UpdateColorSpace. Anchor flags are kept
 * as two hidden markers in a two-entry array in the same dictionary, and CloneNode gives a copy
 * its own dictionaries before restoring these parts.
 */
using System;
using System.Drawing;

sealed class GradientBrush2 : ColorSpaceResource
{
    public GradientBrush2(PointF start, PointF end, DeviceColor startColor, DeviceColor endColor) : this(startColor, endColor)
    {
        // The chained constructor runs first, so the ramp and colour space already exist when the
        // coordinates are written.
        startPoint = start;
        endPoint = end;
        SetCoordinates(startPoint, endPoint);
    }

    public GradientBrush2(System.Drawing.RectangleF rect, DeviceColor startColor, DeviceColor endColor, GradientDirection direction) : this(startColor, endColor)
    {
        bounds = rect;
        // Horizontal runs left to right along the top edge and Vertical runs top to bottom along
        // the left edge. ForwardDiagonal runs top-left to bottom-right and BackwardDiagonal
        // top-right to bottom-left; any other value throws.
        switch (direction)
        {
            case GradientDirection.BackwardDiagonal:
                startPoint = new PointF(rect.Right, rect.Top);
                endPoint = new PointF(rect.Left, rect.Bottom);
                break;
            case GradientDirection.ForwardDiagonal:
                startPoint = new PointF(rect.Left, rect.Top);
                endPoint = new PointF(rect.Right, rect.Bottom);
                break;
            case GradientDirection.Horizontal:
                startPoint = new PointF(rect.Left, rect.Top);
                endPoint =  new PointF(rect.Right, rect.Top);
                break;
            case GradientDirection.Vertical:
                startPoint = new PointF(rect.Left, rect.Top);
                endPoint = new PointF(rect.Left, rect.Bottom);
                break;
            default:
                throw new System.ArgumentException(StringResolver.Decode(-75624160) + direction.ToString(), StringResolver.Decode(-75624743));
        }
        SetCoordinates(startPoint, endPoint);
    }

    public GradientBrush2(RectangleF rect, DeviceColor startColor, DeviceColor endColor, float angle) : this(startColor, endColor)
    {
        bounds = rect;
        /// Reduce the angle modulo 360
        angle %= 360;

        /// if Gradient is horizontal 
        if (angle == 0)
        {
            // The remainder keeps the sign, so 450 becomes 90 and 360 becomes 0. A negative angle
            // such as -45 stays negative and later reaches the throw in GetCornerForAngle.
            startPoint = new PointF(rect.Left, rect.Top);
            endPoint = new PointF(rect.Right, rect.Top);
        }
            /// if Gradient is vertical
        else if (angle == 90)
        {
            startPoint = new PointF(rect.Left, rect.Top);
            endPoint = new PointF(rect.Left, rect.Bottom);
        }
            /// start point and end point are reversed
        else if (angle == 180)
        {
            // At 180 and 270 the points of the 0 and 90 cases are swapped, which reverses the
            // colour order.
            endPoint = new PointF(rect.Left, rect.Top);
            startPoint = new PointF(rect.Right, rect.Top);
        }
            /// start point and end point are reversed
        else if (angle == 270)
        {
            endPoint = new PointF(rect.Left, rect.Top);
            startPoint = new PointF(rect.Left, rect.Bottom);
        }
        else
        {
            // For example, with a 100x50 rectangle at the origin and 45 degrees, center is (50,25)
            // and offsetX and offsetY are both about 35.36, so axis is (35.36,35.36).
            var radians = (double)angle * (Math.PI / 180);
            var tangent = Math.Tan(radians);
            var x = bounds.Left + (bounds.Right - bounds.Left) / 2f;
            var y = bounds.Top + (bounds.Bottom - bounds.Top) / 2f;
            var center = new PointF(x, y);
            var offsetX = bounds.Width / 2f * (float)Math.Cos(radians);
            var offsetY = (float)(tangent * offsetX);
            x = offsetX + center.X;
            y = offsetY + center.Y;

            // termination point of perpendicular
            var edge = new PointF(x, y);
            var axis = Subtract(edge, center);
            // x is the projection of the chosen corner, measured from the center, onto axis in
            // units of axis. In the example, corner (100,50) gives (50*35.36 + 25*35.36) / 2500,
            // which is about 1.06.
            x = Dot(Subtract(this.GetCornerForAngle(angle), center), axis) / Dot(axis, axis);

            // start and end points, calculated using the perpendicular line intersects gradient boundaries
            endPoint = Add(center, Scale(axis, x));
            // The points sit symmetrically about the center at the corner's projection. In the
            // example endPoint is (87.5,62.5) and startPoint is (12.5,-12.5), so the gradient
            // spans the whole rectangle along the angle.
            startPoint = Add(center, Scale(axis, -x));
        }

        SetCoordinates(startPoint, endPoint);

    }

    private GradientBrush2(DeviceColor startColor, DeviceColor endColor) : base(new PropertyBag3())
    {
        // The ramp starts as two stops at weights 0 and 1. InitializeShading reads it, so it is
        // built first.
        colors = new[] {startColor, endColor};
        colorBlend = new ColorRamp(2);
        colorBlend.SetWeights(new float[] {0, 1});
        colorBlend.SetStops(colors);
        InitializeShading();
    }

    public GradientStops GetGradientSource()
    {
        return gradientSource;
    }

    public void SetGradientSource(GradientStops value)
    {
        if (value == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75624748));
        }
        // colors must be set. After SetColorBlend has cleared them, this throws until SetColors
        // supplies new ones.
        if (colors == null)
        {
            throw new System.NotSupportedException(StringResolver.Decode(-75624736));
        }

        gradientSource = value;
        colorBlend = gradientSource.CreateGradient(colors, GetColorSpace());
        UpdateColorSpace();
    }

    public ColorRamp GetColorBlend()
    {
        return colorBlend;
    }

    public void SetColorBlend(ColorRamp value)
    {
        if (value == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75624791));
        }

        // An explicit ramp replaces both the stops source and the colours, so later
        // SetGradientSource calls fail until SetColors runs.
        gradientSource = null;
        colors = null;

        colorBlend = value;
        UpdateColorSpace();
    }

    public DeviceColor[] GetColors()
    {
        return colors;
    }

    public void SetColors(DeviceColor[] value)
    {
        if (value == null)
        {
            throw new System.ArgumentNullException(StringResolver.Decode(-75624777));
        }
        // Only the first two entries are used; a longer array is accepted, but the remaining
        // entries are ignored.
        if (value.Length < 2)
        {
            throw new System.ArgumentException(StringResolver.Decode(-75624870), StringResolver.Decode(-75624777));
        }
        if (colors == null)
        {
            // An existing array is updated in place, so an array returned earlier by GetColors
            // sees the new colours.
            colors = new[] { value[0], value[1] };
        }
        else
        {
            colors[0] = value[0];
            colors[1] = value[1];
        }
        // Without a stops source the plain two-stop ramp is rebuilt; with one, the source
        // regenerates the ramp from the new colours.
        if (gradientSource == null)
        {
            colorBlend = new ColorRamp(2);
            colorBlend.SetStops(colors);
            colorBlend.SetWeights(new float[] { 0, 1 });
        }
        else
        {
            colorBlend = gradientSource.CreateGradient(colors, GetColorSpace());
        }
        UpdateColorSpace();
    }

    public RectangleF GetBounds()
    {
        return bounds;
    }

    public AnchorFlags GetAnchorFlags()
    {
        AnchorFlags flags = AnchorFlags.None;
        var extend = GetColorDictionary().GetValue(StringResolver.Decode(-75624857)) as ObjectArray2;
        // A missing array means neither flag is set. Each hidden entry sets one flag: the first
        // sets Start and the second sets End.
        if (extend != null)
        {
            var startExtend = extend[0] as AnnotationItem;
            var endExtend = extend[1] as AnnotationItem;

            if (startExtend.IsHidden())
            {
                flags |= AnchorFlags.Start;
            }

            if (endExtend.IsHidden())
            {
                flags |= AnchorFlags.End;
            }
        }
        return flags;
    }

    public void SetAnchorFlags(AnchorFlags value)
    {
        var extend = GetColorDictionary().GetValue(StringResolver.Decode(-75624857)) as ObjectArray2;
        AnnotationItem startExtend;
        AnnotationItem endExtend;
        // The two-entry array is created on first use. Bit 1 then drives the first entry and bit 2
        // the second.
        if (extend == null)
        {
            startExtend = new AnnotationItem(false);
            endExtend = new AnnotationItem(false);

            extend = new ObjectArray2();
            extend.Add(startExtend);
            extend.Add(endExtend);
            GetColorDictionary()[StringResolver.Decode(-75624857)] = extend;
        }
        else
        {
            startExtend = extend[0] as AnnotationItem;
            endExtend = extend[1] as AnnotationItem;
        }
        startExtend.SetHidden(((int) value & 1) > 0);
        endExtend.SetHidden(((int) value & 2) > 0);
    }

    static PointF Add(PointF left, PointF right)
    {
        var x = left.X + right.X;
        var y = left.Y + right.Y;
        return new PointF(x, y);
    }

    static PointF Subtract(PointF left, PointF right)
    {
        var x = left.X - right.X;
        var y = left.Y - right.Y;
        return new PointF(x, y);
    }

    static float Dot(PointF left, PointF right)
    {
        return left.X * right.X + left.Y * right.Y;
    }

    static PointF Scale(PointF point, float factor)
    {
        // PointF is a struct, so the caller's point is unchanged and a scaled copy is returned.
        point.X *= factor;
        point.Y *= factor;
        return point;
    }

    PointF GetCornerForAngle(float angle)
    {
        var corner = PointF.Empty;

        // Setting Point by rotating angle to determine the direction of gradient
        if (angle > 0 && angle < 90)
        {
            // The corner is picked by quadrant, with Y growing downward. Angles 0 to 90 pick
            // bottom-right, 90 to 180 bottom-left, 180 to 270 top-left and above 270 top-right.
            // Exact multiples of 90 and negative angles reach the throw.
            corner = new PointF(bounds.Right, bounds.Bottom);
        }
        else if (angle > 90 && angle < 180)
        {
            corner = new PointF(bounds.Left, bounds.Bottom);
        }
        else if (angle > 180 && angle < 270)
        {
            corner = new PointF(bounds.Left, bounds.Top);
        }
        else if (angle > 270)
        {
            corner = new PointF(bounds.Right, bounds.Top);
        }
        else
        {
            throw new FontException(StringResolver.Decode(-75598509));
        }

        return corner;
    }

    void SetCoordinates(PointF start, PointF end)
    {
        var coords = new ObjectArray2();
        // The array holds start X, start Y, end X and end Y in that order, with each Y first
        // passed through PageCanvas.NegateY.
        coords.Add(new NumericValue(start.X));
        coords.Add(new NumericValue(PageCanvas.NegateY(start.Y)));
        coords.Add(new NumericValue(end.X));
        coords.Add(new NumericValue(PageCanvas.NegateY(end.Y)));
        GetColorDictionary()[StringResolver.Decode(-75624848)] = coords;
    }

    void InitializeShading()
    {
        // Sets the colour space from the ramp and stores the number 2 under a dictionary key.
        // CloneNode calls this on a fresh, empty dictionary.
        SetColorSpace(GetColorSpace());
        SetColorSpace(colorBlend.CreateColorSpace(GetColorSpace()));
        GetColorDictionary()[StringResolver.Decode(-75624947)] = new NumericValue(2);
    }

    public override CloneableNode CloneNode()
    {
        // MemberwiseClone shares every field with the original. The clone therefore gets new
        // dictionaries, a rebuilt shading and its coordinates before its colours and ramp are
        // replaced.
        GradientBrush2 clone = this.MemberwiseClone() as GradientBrush2;

        clone.SetResourceDictionary(new PropertyBag3(EnsureResourceDictionary()));
        clone.SetColorDictionary(new PropertyBag3());
        clone.InitializeShading();
        clone.SetCoordinates(clone.startPoint, clone.endPoint);

        if (this.GetPageTree() != null)
        {
            clone.SetPageTree(this.GetPageTree().hdd());
        }

        if (colors != null)
        {
            // colors is copied to a new array, so in-place edits by SetColors on either object do
            // not reach the other.
            clone.colors = colors.Clone() as DeviceColor[];
        }
        // A stops source takes priority, and SetGradientSource rebuilds the ramp from the cloned
        // colours. Otherwise the ramp itself is copied, which also clears colors on the clone.
        if (GetGradientSource() != null)
        {
            clone.SetGradientSource(GetGradientSource().Copy());
        }
        else if (GetColorBlend() != null)
        {
            clone.SetColorBlend(GetColorBlend().Clone3());
        }
        // The flags are read from the original's dictionary because the clone's new dictionary has
        // no extend array yet.
        clone.SetAnchorFlags(this.GetAnchorFlags());

        ApplyRenderingIntentTo(clone);
        CopyBooleanFlagTo(clone);

        return clone;
    }
    internal override void UpdateColorSpace()
    {
        SetColorSpace(this.colorBlend.CreateColorSpace(this.GetColorSpace()));
    }

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PointF startPoint;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PointF endPoint;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private DeviceColor[] colors;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ColorRamp colorBlend;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private GradientStops gradientSource;

    /// <summary>
    /// Set only by the rectangle constructors; the point constructor leaves it as an empty
    /// rectangle.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.RectangleF bounds;
}
