/*
 * Holds stroke settings for drawing outlines and writes them into page content: color, thickness,
 * dash style and pattern, dash scale, cap, join, miter limit and an optional brush. Public setters
 * run CheckNotReadOnly first, so a pen built as read-only keeps the values it received during
 * construction. EmitChanges compares this pen with the previously used one and sends dash, scale,
 * join, cap, miter and color or brush state to a PdfContentWriter, returning whether anything was
 * written. Non-solid brushes are cloned and flagged through LockBrush. SetCompoundPattern turns
 * stripe pairs into a texture brush, which then becomes the pen's brush.
 */
using System;
using System.Diagnostics;

/// <summary>
/// Used to draw rectangles, paths, and so forth.
/// </summary>
public sealed class Pen2 : ICloneable
{
    #region Private fields

    /// <summary>
    /// Color used in drawing
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DeviceColor frColor = DeviceColor.GetEmpty();

    /// <summary>
    /// Width value of the pen
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float fThickness;

    /// <summary>
    /// Pattern for line drawing
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float[] frDashPattern = new float[0];

    /// <summary>
    /// Style for line dashes
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private DashKind fDashStyle;

    /// <summary>
    /// Cap style for lines
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private LineCapKind fStartCap;

    /// <summary>
    /// Join style for the ends of two consecutive lines drawn
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private LineJoinKind fLineJoin;

    /// <summary>
    /// Brush used to color the pen
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private CloneableNode fBrush;

    /// <summary>
    /// Pen miter limit
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float fMiterLimit;

    /// <summary>
    /// Set when the dash pattern is already scaled
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    internal bool dashPatternScaled;

    /// <summary>
    /// Factor applied to the dash pattern and to the width written with it; it starts at 1, and the
    /// thickness constructors set it.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float fDashScale = 1.0f;

    /// <summary>
    /// Compared with the iUnitConv argument in EmitChanges; a difference makes the color or brush
    /// be written.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ColorSpace3 fColorSpace;

    #region dictionaries
    /// <summary>
    /// Optional options object, set by the OptionsBase constructor or by SetSurface; when present,
    /// EmitChanges uses the flag-taking color write calls instead of DrawImage.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private OptionsBase dictionaryTransparency;
    #endregion dictionaries

    /// <summary>
    /// When set, the pen properties cannot be changed
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool fReadOnly;

    /// <summary>
    /// Pairs of values that BuildCompoundBrush reads as the start and end of each stripe, as
    /// fractions of the texture side.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float[] fCompoundPattern;

    /// <summary>
    /// Stored and returned as given; nothing in this class reads the markers.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private LineDecoration fStartMarker;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private LineDecoration fEndMarker;
    /// <summary>
    /// Both cap-brush setters also forward their value to StartCap, so the last one set decides the
    /// cap that EmitChanges writes.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private LineCapKind fStartCapBrush;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private LineCapKind fEndCapBrush;

    #endregion Private fields

    #region Ctors
    /// <summary>
    /// Initializes a new instance of the <see cref="T:Pen2">Pen2</see> Class.
    /// </summary>
    private Pen2()
        : base()
    {
    }

    /// <summary>
    /// Creates a new Pen with the specified color.
    /// </summary>
    /// <param name="colour">The color of the new Pen.</param>
    public Pen2(DeviceColor colour)
    {

        // Goes through the Color setter, which passes here because fReadOnly is still false.
        Color(colour);

    }

    /// <summary>
    /// Creates a new Pen with the specified color.
    /// </summary>
    /// <param name="colour">The color of the new Pen.</param>
    public Pen2(System.Drawing.Color colour)
    {
        Color(new DeviceColor(colour));
    }

    /// <summary>
    /// Creates a new Pen with the specified color and scale.
    /// </summary>
    /// <param name="colour">The color of the new Pen.</param>
    /// <param name="thickness">The scale of the new Pen.</param>
    public Pen2(DeviceColor colour, float thickness)
        : this(colour)
    {
        // The thickness argument sets the dash scale, not fThickness; Width stays 0 until it is
        // set.
        DashScale(thickness);
    }

    /// <summary>
    /// Creates a new Pen with the specified color and scale.
    /// </summary>
    /// <param name="colour">The color of the new Pen.</param>
    /// <param name="thickness">The scale of the new Pen.</param>
    public Pen2(System.Drawing.Color colour, float thickness)
        : this(colour)
    {
        DashScale(thickness);
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="T:Pen2">Pen2</see> Class
    /// with the given brush
    /// </summary>
    /// <param name="brush">brush to use to color the pen</param>
    public Pen2(CloneableNode brush)
    {
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624607));
        }

        // AssignBrush keeps a solid brush and takes its color, or stores a flagged clone of any
        // other brush.
        AssignBrush(brush);
    }

    /// <summary>
    /// Initializes a new instance with the given brush and scale.
    /// </summary>
    /// <param name="brush">brush to use to color the pen</param>
    /// <param name="thickness">The scale of the new Pen.</param>
    public Pen2(CloneableNode brush, float thickness)
        : this(brush)
    {
        DashScale(thickness);
    }

    /// <summary>
    /// Ctor for a pen that may be read-only
    /// </summary>
    /// <param name="colour"></param>
    /// <param name="unspecified"></param>
    internal Pen2(DeviceColor colour, bool unspecified)
        : this(colour)
    {
        // Set only after this(colour) has run, so the initial color assignment is not blocked
        // while every later setter throws.
        this.fReadOnly = unspecified;
    }

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="iTransparencyObject"></param>
    public Pen2(OptionsBase iTransparencyObject)
        : this()
    {
        iTransparencyObject.iwl();
        this.dictionaryTransparency = iTransparencyObject;
        iTransparencyObject.iwl();
        this.dictionaryTransparency = iTransparencyObject;

        // The color is derived from the concrete options type. The (byte) casts drop any fraction,
        // so a value of 127.9 becomes 127.
        if (iTransparencyObject is RatioSettings)
        {
            RatioSettings iCalObject = iTransparencyObject as RatioSettings;

            frColor = new DeviceColor((byte)iCalObject.Brightness(),
                (byte)iCalObject.Contrast(),
                (byte)iCalObject.Opacity());

        }
        else if (iTransparencyObject is Ratio)
        {
            Ratio iGrayObject = iTransparencyObject as Ratio;

            // Single-value types build a gray color from the truncated value, then set the gray
            // value again from the exact value.
            frColor = new DeviceColor((float)(byte)iGrayObject.GetRatio());
            frColor.SetGrayValue(System.Convert.ToSingle(iGrayObject.GetRatio()));
        }
        else if (iTransparencyObject is Dimensions3)
        {
            Dimensions3 iRGBObject = iTransparencyObject as Dimensions3;

            frColor = new DeviceColor((byte)iRGBObject.Percentage(),
                                   (byte)iRGBObject.Width(),
                                   (byte)iRGBObject.Height());

        }
        else if (iTransparencyObject is DoubleArrayParameter)
        {
            DoubleArrayParameter iObject = iTransparencyObject as DoubleArrayParameter;

            // The kind returned by GetSource().amod() decides how many entries of Values() are
            // read: one for gray, three for byte components, four for float components. Values()
            // must hold at least that many, or indexing throws.
            if (iObject.GetSource().amod() is Transform)
            {
                frColor = new DeviceColor((float)(byte)iObject.Values()[ 0]);
                frColor.SetGrayValue(System.Convert.ToSingle(iObject.Values()[ 0]));
            }
            else if (iObject.GetSource().amod() is Transform3)
            {
                frColor = new DeviceColor((byte)iObject.Values()[ 0],
                                       (byte)iObject.Values()[ 1],
                                       (byte)iObject.Values()[ 2]);
            }
            else if (iObject.GetSource().amod() is ShapeGeometry)
            {

                frColor = new DeviceColor((byte)iObject.Values()[ 0],
                                        (byte)iObject.Values()[ 1],
                                        (byte)iObject.Values()[ 2]);
            }
            else if (iObject.GetSource().amod() is ContextBinding2)
            {
                string iTarget = (iObject.GetSource().amod() as ContextBinding2).GetTarget().ToString();

                // Target strings are matched against resolved constants; when none matches,
                // frColor keeps the empty default from its field initializer.
                if (iTarget == StringResolver.Decode(-75501184))
                {
                    frColor = new DeviceColor((byte)iObject.Values()[ 0],
                                            (byte)iObject.Values()[ 1],
                                            (byte)iObject.Values()[ 2]);
                }
                else if (iTarget == StringResolver.Decode(-75501154))
                {
                    frColor = new DeviceColor((float)(byte)iObject.Values()[ 0]);
                    frColor.SetGrayValue(System.Convert.ToSingle(iObject.Values()[ 0]));
                }
                else if (iTarget == StringResolver.Decode(-75501121))
                {

                    frColor = new DeviceColor(
                        (float)iObject.Values()[ 0],
                        (float)iObject.Values()[ 1],
                        (float)iObject.Values()[ 2],
                        (float)iObject.Values()[ 3]);
                }
            }
            else
            {
                frColor = new DeviceColor((byte)iObject.Values()[ 0],
                                        (byte)iObject.Values()[ 1],
                                        (byte)iObject.Values()[ 2]);
            }
        }
        else if (iTransparencyObject is ElementScaleOptions)
        {
            ElementScaleOptions iObject = iTransparencyObject as ElementScaleOptions;

            // This branch and the ValueHolder branch change the empty default color instead of
            // creating a new one.
            frColor.SetGrayValue((float)iObject.GetElementScale());

        }
        else if (iTransparencyObject is ValueHolder)
        {
            ValueHolder iObject = iTransparencyObject as ValueHolder;

            frColor.SetGreenByte((byte)iObject.GetValue());
        }
        
    }

    #endregion Ctors

    #region Properties
    internal OptionsBase Surface()
    {

        return dictionaryTransparency;
    }

    /// <param name="iDictonaryTransparency"></param>
    internal void SetSurface(OptionsBase iDictonaryTransparency)
    {
        dictionaryTransparency = iDictonaryTransparency;
    }

    /// <summary>
    /// brush used to color the pen
    /// </summary>
    public CloneableNode Brush()
    {
        // Returns a clone of the stored brush, not the brush itself. When a brush is set,
        // ReleaseBrush clears the mark on the clone, so the stored brush keeps the mark that
        // LockBrush put on it; the comparisons in EmitChanges read the brush this way too.
        CloneableNode iBrushToReturn = (fBrush != null) ? fBrush.CloneNode() :
            null;

        if (fBrush != null)
        {
            this.ReleaseBrush(iBrushToReturn);
        }

        return iBrushToReturn;
    }

    /// <summary>
    /// Sets the brush used for drawing and fill any subsequent
    /// filled geometric shape with Pen
    /// </summary>
    /// <param name="brush">The brush for fill Pen.</param>
    public void Brush(CloneableNode brush)
    {
        if (brush == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75624580));
        }

        // The null test comes first, so a null brush throws ArgumentNullException even on a
        // read-only pen.
        CheckNotReadOnly(StringResolver.Decode(-75624580));

        this.AssignBrush(brush);
    }


    /// <summary>
    /// Gets the Pen  color.
    /// </summary>
    /// <value>Color </value>
    public DeviceColor Color()
    {
        return frColor;
    }

    /// <summary>
    /// Sets the Pen color.
    /// </summary>
    /// <param name="colour"></param>
    public void Color(DeviceColor colour)
    {
        CheckNotReadOnly(StringResolver.Decode(-75624696));

        frColor = colour;
    }

    /// <summary>
    /// Gets the width value of the pen.
    /// </summary>
    public float Width()
    {
        return this.fThickness;
    }


    /// <summary>
    /// Sets the width value of the pen.
    /// </summary>
    /// <param name="thickness">The new value.</param>
    public void Width(float thickness)
    {
        CheckNotReadOnly(StringResolver.Decode(-75624700));

        fThickness = thickness;
    }

    /// <summary>
    /// Gets an array of custom line-dash values for this Pen.
    /// </summary>
    /// <value>An array of floats (float)</value>
    public float[] DashPattern()
    {
        return frDashPattern;
    }

    /// <summary>
    /// Sets an array of custom line-dash values for this Pen.
    /// </summary>
    /// <param name="pattern">An array of floats that specifies the pattern of dashes and spaces.</param>
    /// <exception cref="System.ArgumentException">The dash style is solid.</exception>
    public void DashPattern(float[] pattern)
    {
        // A pattern is refused while the style is Solid. Set DashStyle to Custom first, since the
        // other styles replace the pattern with a preset.
        if (DashStyle() == DashKind.Solid)
        {
            throw new ArgumentException(StringResolver.Decode(-75624683));
        }

        CheckNotReadOnly(StringResolver.Decode(-75625221));

        // The array is kept by reference, so later changes the caller makes to it show up in the
        // pen.
        frDashPattern = pattern;
    }

    /// <summary>
    /// Gets the pen dash style
    /// </summary>
    public DashKind DashStyle()
    {
        return fDashStyle;
    }

    /// <summary>
    /// Set the pen dash style
    /// </summary>
    /// <param name="style"></param>
    public void DashStyle(DashKind style)
    {
        CheckNotReadOnly(StringResolver.Decode(-75625335));

        // Setting the same style again does nothing, so reassigning Custom does not reset a custom
        // pattern.
        if (fDashStyle != style)
        {
            fDashStyle = style;

            switch (fDashStyle)
            {
                // Custom keeps whatever pattern is already stored.
                case (DashKind.Custom):
                    {
                        break;
                    }
                // Preset values are later multiplied by DashScale; Dash with scale 2 gives 6 on
                // and 2 off.
                case (DashKind.Dash):
                    {
                        this.frDashPattern =
                            new float[ 2]
                        {
                            3.0f,1.0f
                        };

                        break;
                    }
                case (DashKind.Dot):
                    {
                        this.frDashPattern =
                            new float[ 2]
                        {
                            1.0f, 1.0f
                        };

                        break;
                    }
                case (DashKind.DashDot):
                    {
                        this.frDashPattern =
                            new float[ 4]
                        {
                            3.0f, 1.0f, 1.0f, 1.0f
                        };

                        break;
                    }
                case (DashKind.DashDotDot):
                    {
                        this.frDashPattern =
                            new float[ 6]
                        {
                            3.0f, 1.0f,
                            1.0f, 1.0f,
                            1.0f, 1.0f
                        };

                        break;
                    }
                case (DashKind.Solid):
                // Solid and any undefined value clear the pattern and store Solid, so an
                // out-of-range style reads back as Solid.
                default:
                    {
                        this.frDashPattern =
                            new float[ 0];

                        fDashStyle = DashKind.Solid;

                        break;
                    }
            }
        }
    }

    /// <summary>
    /// Gets the cap style used for lines.
    /// </summary>
    /// <value>One of LineCap values.</value>
    public LineCapKind StartCap()
    {
        return fStartCap;
    }

    /// <summary>
    /// Sets the cap style to use for lines.
    /// </summary>
    /// <param name="cap">One of LineCap values.</param>
    public void StartCap(LineCapKind cap)
    {
        CheckNotReadOnly(StringResolver.Decode(-75625319));

        fStartCap = cap;
    }

    /// <summary>
    /// Gets the style used to join consecutive line segments.
    /// </summary>
    /// <value>One of LineJoin values.</value>
    public LineJoinKind EndCap()
    {
        // The EndCap accessors work on fLineJoin, and EmitChanges writes that value through
        // WriteLineJoin.
        return fLineJoin;
    }

    /// <summary>
    /// Sets the style used in joining the ends
    /// of two consecutive line segments.
    /// </summary>
    /// <value>One of LineJoin values.</value>
    public void EndCap(LineJoinKind join)
    {
        CheckNotReadOnly(StringResolver.Decode(-75625301));

        fLineJoin = join;
    }

    /// <summary>
    /// Returns the pen scale. The default is 1
    /// </summary>
    public float DashScale()
    {
        return fDashScale;
    }

    /// <summary>
    /// Sets the pen scale.
    /// </summary>
    public void DashScale(float opacity)
    {
        CheckNotReadOnly(StringResolver.Decode(-75600934));

        // Multiplies each dash entry and the width sent with the pattern; see
        // WriteDashPatternIfChanged.
        fDashScale = opacity;
    }

    /// <summary>
    /// Gets the miter limit of the pen.
    /// </summary>
    public float MiterLimit()
    {
        return this.fMiterLimit;
    }

    /// <summary>
    /// Sets the miter limit of the pen.
    /// </summary>
    /// <param name="miterLimit"></param>
    public void MiterLimit(float miterLimit)
    {
        CheckNotReadOnly(StringResolver.Decode(-75625286));

        fMiterLimit = miterLimit;
    }

    internal bool IsReadOnly()
    {
        return this.fReadOnly;
    }


    internal float[] CompoundPattern()
    {
        return this.fCompoundPattern;
    }

    internal void SetCompoundPattern(float[] iDashPattern)
    {
        this.fCompoundPattern = iDashPattern;

        BuildCompoundBrush();
    }

    internal LineDecoration StartMarker()
    {
        return fStartMarker;
    }
    internal void StartMarker(LineDecoration pdfPattern)
    {
        fStartMarker = pdfPattern;
    }

    internal LineDecoration EndMarker()
    {
        return fEndMarker;
    }
    internal void EndMarker(LineDecoration pdfPattern)
    {
        fEndMarker = pdfPattern;
    }

    internal LineCapKind StartCapBrush()
    {
        return fStartCapBrush;
    }

    internal void StartCapBrush(LineCapKind DashCapByte)
    {
        fStartCapBrush = DashCapByte;

        // Goes through StartCap, so it also throws on a read-only pen.
        StartCap(fStartCapBrush);
    }

    internal LineCapKind EndCapBrush()
    {
        return fEndCapBrush;
    }

    internal void EndCapBrush(LineCapKind DashPhase)
    {
        fEndCapBrush = DashPhase;
        StartCap(fEndCapBrush);
    }
    #endregion Properties

    #region Methods
    /// <summary>
    /// Creates an exact copy of this Pen object
    /// </summary>
    /// <returns>The Pen this method creates, cast as an object.</returns>
    object ICloneable.Clone()
    {
        return this.Duplicate();
    }

    /// <summary>
    /// Creates an exact copy of this Pen object.
    /// </summary>
    /// <returns>The Pen this method creates.</returns> 
    public Pen2 Duplicate()
    {
        // MemberwiseClone is shallow: the copy shares the dash and compound arrays, the brush, the
        // markers and the options object, and it keeps the read-only flag.
        return this.MemberwiseClone() as Pen2;
    }

    /// <summary>
    /// Assigns the brush to the pen; a solid brush also sets the pen color.
    /// </summary>
    /// <param name="iGraphicsBrush">The brush to use.</param>
    private void AssignBrush(CloneableNode iGraphicsBrush)
    {
        // A ColorStyle brush is stored without cloning and sets the pen color through the Color
        // setter, which also checks read-only.
        ColorStyle iSolidBrush = iGraphicsBrush as ColorStyle;

        if (iSolidBrush != null)
        {
            Color(iSolidBrush.GetColor());

            this.fBrush = iSolidBrush;

            return;
        }

        // Any other brush is stored as the result of CloneNode, and that stored object is the one
        // flagged.
        fBrush = iGraphicsBrush.CloneNode();

        LockBrush(fBrush);
    }
    /// <summary>
    /// Marks the brush as used by a pen
    /// </summary>
    /// <param name="iBrush"></param>
    private void LockBrush(CloneableNode iBrush)
    {
        LayoutItem3 iTextureBrush = iBrush as LayoutItem3;
        ColorSpaceResource iGradientBrush = iBrush as ColorSpaceResource;

        // Texture and gradient brushes get their mark set; a solid brush passes unchanged; any
        // other type throws ArgumentException.
        if (iTextureBrush != null)
        {
            iTextureBrush.SetFlagged(true);
        }
        else if (iGradientBrush != null)
        {
            iGradientBrush.SetPendingState(true);
        }
        else
        {
            if (!(iBrush is ColorStyle))
            {
                throw new ArgumentException(
                    StringResolver.Decode(-75625397),
                    StringResolver.Decode(-75625392));
            }
        }
    }


    /// <summary>
    /// Clears the pen mark of the current brush
    /// </summary>
    /// <param name="iBrush"></param>
    private void ReleaseBrush(CloneableNode iBrush)
    {
        // The mark is cleared on iBrush; iBrush is tested for being a ColorStyle only
        // when it is neither texture nor gradient.
        LayoutItem3 iTextureBrush = iBrush as LayoutItem3;
        ColorSpaceResource iGradientBrush = iBrush as ColorSpaceResource;

        if (iTextureBrush != null)
        {
            iTextureBrush.SetFlagged(false);

        }
        else if (iGradientBrush != null)
        {
            iGradientBrush.SetPendingState(false);
        }
        else
        {
            if (!(iBrush is ColorStyle))
            {
                throw new ArgumentException(
                    StringResolver.Decode(-75625397),
                    StringResolver.Decode(-75625361));
            }
        }
    }

    /// <summary>
    /// Writes the pen state that differs from the old pen
    /// </summary>
    /// <param name="iOldPen"></param>
    /// <param name="iContentWriter"></param>
    /// <param name="iGraphicsState"></param>
    /// <param name="iIsFirst"></param>
    /// <param name="iUnitConv"></param>
    /// <param name="iTestXObject"></param>
    internal bool EmitChanges(
        Pen2 iOldPen,
        PdfContentWriter iContentWriter,
        PageCanvas.ContextFactory iGraphicsState,
        bool iIsFirst,
        ColorSpace3 iUnitConv,
        MatrixTransform3 iTestXObject)
    {
        bool iUpdateScreen = false;
        // With iIsFirst set to true here, every condition below holds and every setting is written
        // on each call. The comparisons with iOldPen are then short-circuited, so a null iOldPen
        // does not reach them.
        iIsFirst = true;
        if (iOldPen == null) iUpdateScreen = true;

        // The dash pattern and its width are written first, and that call's result becomes the
        // running return value.
        iUpdateScreen = WriteDashPatternIfChanged(iOldPen, iIsFirst, iContentWriter);

        if (iIsFirst || DashScale() != iOldPen.DashScale())
        {
            iContentWriter.WriteScalar(DashScale());
            iUpdateScreen = true;
        }

        if (iIsFirst || EndCap() != iOldPen.EndCap())
        {
            iContentWriter.WriteLineJoin(EndCap());
            iUpdateScreen = true;
        }

        if (iIsFirst || StartCap() != iOldPen.StartCap())
        {
            iContentWriter.WriteLineCap(StartCap());
            iUpdateScreen = true;
        }

        if (iIsFirst || MiterLimit() != iOldPen.MiterLimit())
        {
            float iMiterLimit = MiterLimit();

            // A limit of zero or below is left out of the output.
            if (iMiterLimit > 0)
            {
                iContentWriter.WriteLineWidth(iMiterLimit);
                iUpdateScreen = true;
            }
        }

        if (iIsFirst || Color() != iOldPen.Color() || Brush() != iOldPen.Brush()
            || fColorSpace != iUnitConv)
        {

            // Solid brushes fall through to the color writes below. Other brushes are emitted as a
            // freshly cloned, flagged object, so the page matrix is applied to the clone rather
            // than to fBrush.
            CloneableNode iNewBrush = fBrush;
            if (iNewBrush != null && !(iNewBrush is ColorStyle))
            {
                iNewBrush =
                    iNewBrush.CloneNode();

                this.LockBrush(iNewBrush);

                if (iNewBrush is ColorSpaceResource)
                {
                    ColorSpaceResource iNewGradientBrush = (iNewBrush as ColorSpaceResource);
                    // Any matrix already on the gradient is combined with iTestXObject through
                    // Multiply before iTestXObject is set on it; iTestXObject must not be null
                    // when the brush is a gradient.
                    if (iNewGradientBrush.GetPageTree() != null)
                    {
                        iTestXObject.Multiply(
                            iNewGradientBrush.GetPageTree());
                    }
                    iNewGradientBrush.SetPageTree(
                        iTestXObject);
                }

                // The brush writes its own state and receives the old pen's brush for comparison;
                // the result is OR-ed in, so an earlier true is kept.
                iUpdateScreen |= iNewBrush.__n5d017103182270c1cdec8fb0(
                        (iOldPen != null) ? iOldPen.Brush() : null,
                        iContentWriter,
                        iGraphicsState,
                        iIsFirst,
                        iUnitConv);
            }
            else if (Surface() == null)
            {
                // Without an options object the color is written with DrawImage; with one, the
                // flag-taking variant is used.
                iContentWriter.DrawImage(Color(),
                    iUnitConv,
                    true);
                iUpdateScreen = true;
            }
            else
            {
                iContentWriter.DrawImageFlags(Color(),
                    iUnitConv,
                    true, true);
                iUpdateScreen = true;
            }
        }

        return iUpdateScreen;
    }

    /// <summary>
    /// Writes the pen state that differs from the old pen
    /// </summary>
    /// <returns></returns>
    internal bool EmitChanges(
        Pen2 iOldPen,
        PdfContentWriter iContentWriter,
        PageCanvas.ContextFactory iGraphicsState,
        bool iIsFirst,
        ColorSpace3 iUnitConv,
        MatrixTransform3 iTestXObject,
        bool iClone)
    {
        bool iUpdateScreen = false;
        iIsFirst = true;
        if (iOldPen == null) iUpdateScreen = true;

        iUpdateScreen = WriteDashPatternIfChanged(iOldPen, iIsFirst, iContentWriter);

        if (iIsFirst || DashScale() != iOldPen.DashScale())
        {
            iContentWriter.WriteScalar(DashScale());
            iUpdateScreen = true;
        }

        if (iIsFirst || EndCap() != iOldPen.EndCap())
        {
            iContentWriter.WriteLineJoin(EndCap());
            iUpdateScreen = true;
        }

        if (iIsFirst || StartCap() != iOldPen.StartCap())
        {
            iContentWriter.WriteLineCap(StartCap());
            iUpdateScreen = true;
        }

        if (iIsFirst || MiterLimit() != iOldPen.MiterLimit())
        {
            float iMiterLimit = MiterLimit();

            if (iMiterLimit > 0)
            {
                iContentWriter.WriteLineWidth(iMiterLimit);
                iUpdateScreen = true;
            }
        }

        if (iIsFirst || Color() != iOldPen.Color() || Brush() != iOldPen.Brush()
            || fColorSpace != iUnitConv)
        {

            CloneableNode iNewBrush = fBrush;
            // Unlike the overload above, a solid ColorStyle brush is also cloned and emitted by
            // the brush itself; LockBrush lets it pass without setting a mark.
            if (iNewBrush != null)
            {
                iNewBrush =
                    iNewBrush.CloneNode();

                this.LockBrush(iNewBrush);

                if (iNewBrush is ColorSpaceResource)
                {
                    ColorSpaceResource iNewGradientBrush = (iNewBrush as ColorSpaceResource);
                    if (iNewGradientBrush.GetPageTree() != null)
                    {
                        iTestXObject.Multiply(
                            iNewGradientBrush.GetPageTree());
                    }
                    iNewGradientBrush.SetPageTree(
                        iTestXObject);
                }

                iUpdateScreen |= iNewBrush.__n5d017103182270c1cdec8fb0(
                        (iOldPen != null) ? iOldPen.Brush() : null,
                        iContentWriter,
                        iGraphicsState,
                        iIsFirst,
                        iUnitConv);
            }
            else if (Surface() == null)
            {
                iContentWriter.DrawImage(Color(),
                    iUnitConv,
                    true);
                iUpdateScreen = true;
            }
            else if ((Surface()) is ValueHolder)
            {
                iContentWriter.DrawImageFull(Color(),
                    iUnitConv,
                    true, true, true, true);
                iUpdateScreen = true;
            }
            else
            {
                iContentWriter.DrawImageMask(Color(),
                    iUnitConv,
                    true, true, true);
                iUpdateScreen = true;
            }
        }

        return iUpdateScreen;
    }


    /// <summary>
    /// Returns the dash pattern multiplied by the pen scale
    /// </summary>
    /// <returns></returns>
    internal float[] GetScaledDashPattern()
    {
        // Works on a copy, so the stored pattern keeps its unscaled values; {3, 1} with scale 2
        // returns {6, 2}.
        float[] iArray = (float[])this.DashPattern().Clone();

        // When dashPatternScaled is set, the copy is returned without being multiplied.
        if (!dashPatternScaled)
        {
            for (int i = 0; i < iArray.Length; i++)
            {
                iArray[i] *= DashScale();
            }

            dashPatternScaled = false;
        }

        return (float[])iArray;
    }

    /// <summary>
    /// Writes the dash pattern when it differs from the old pen
    /// </summary>
    /// <param name="iOldPen"></param>
    /// <param name="iIsFirst"></param>
    /// <param name="iContentWriter"></param>
    /// <returns></returns>
    private bool WriteDashPatternIfChanged(Pen2 iOldPen, bool iIsFirst,
        PdfContentWriter iContentWriter)
    {
        if (iOldPen != null)
        {
            // Patterns are compared as array references, so two pens holding equal values in
            // different arrays still count as changed.
            iIsFirst = iIsFirst || this.Width() != iOldPen.Width() ||
               this.DashPattern() != iOldPen.DashPattern() ||
               this.DashStyle() != iOldPen.DashStyle() ||
               this.DashScale() != iOldPen.DashScale();
        }
        else
        {
            iIsFirst = true;
        }

        if (iIsFirst == true)
        {
            float iThickness = this.DashScale();
            float[] iArray = this.GetScaledDashPattern();
            // The width passed along is Width times DashScale, so width 2 with scale 1.5 gives 3.
            iContentWriter.WriteDashPattern(iArray, (this.Width() * iThickness));
        }

        return iIsFirst;
    }

    /// <summary>
    /// Throws when the pen is read-only
    /// </summary>
    /// <param name="iPropertyName"></param>
    private void CheckNotReadOnly(string iPropertyName)
    {
        if (fReadOnly == true)
        {
            // iPropertyName becomes the exception's parameter name, which identifies the setter
            // that was refused.
            throw new ArgumentException(
                StringResolver.Decode(-75625350),
                iPropertyName);
        }
    }

    /// <summary>
    /// Builds a texture brush from the compound pattern
    /// </summary>
    private void BuildCompoundBrush()
    {
        // Square texture whose side equals DashScale; stripe positions are fractions of that side.
        LayoutItem3 iTextureBrush = new LayoutItem3(
                                    new System.Drawing.SizeF(
                                    DashScale(),
                                            DashScale()));

        float iAccumulatedValue = 0;
        float iDelta = 0.0f;

        // Entries are taken in (start, end) pairs. An odd-length array throws
        // IndexOutOfRangeException on the last pair, and a null array throws
        // NullReferenceException here.
        for (int i = 0; i < this.CompoundPattern().Length; i += 2)
        {
            Pen2 iPath = new Pen2(this.Color());

            // The stripe's thickness is carried in the sub-pen's DashScale, as (end - start) times
            // the side.
            iPath.DashScale(
                ((this.CompoundPattern()[ i + 1] -
                this.CompoundPattern()[ i]) *
                iTextureBrush.GetSize().Width));

            if (i != 0)
            {
                // Each later stripe moves down by the gap since the previous end, scaled by the
                // side, plus the previous stripe's thickness. Pattern {0, 0.25, 0.5, 1} with side
                // 4 puts stripes at 0 (thickness 1) and at 2 (thickness 2).
                iAccumulatedValue += (((this.CompoundPattern()[ i] -
                    this.CompoundPattern()[ i - 1]) *
                    iTextureBrush.GetSize().Width) + iDelta);
            }

            // Each stripe is a horizontal segment across the full texture width at the accumulated
            // offset.
            iTextureBrush.GetBuilder().DrawLineSegment(
                                    iPath,
                                    0,
                                    iAccumulatedValue,
                                    iTextureBrush.GetSize().Width,
                                    iAccumulatedValue);

            iDelta = iPath.DashScale();
        }

        // Assigned through the public setter, so a read-only pen throws here after the compound
        // pattern has already been stored.
        Brush(iTextureBrush);
    }


    #endregion Methods
}
