/*
 * Turns a named paint resource into a GDI+ brush. Parse(operands, resources) looks the name up,
 * CreatePaintSource picks a BrushPaint or a TextureFillRenderer from an integer dictionary entry,
 * and RenderTexture replays a texture's content stream onto an off-screen bitmap. During the
 * replay, MoveTo, LineTo and AddRectangle collect subpaths in shapes. FillPath, StrokePath or the
 * clip case turn those subpaths into a GraphicsPath through BuildGraphicsPath and then discard
 * them. Colour, width and matrix state lives in a DrawingStyle that RenderTexture recreates on
 * each run, and the bitmap goes to the renderer through SetPicture before CreateBrush is called.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;


/// <summary>
/// Inherits ColorParser, so callers can ask it for colours and brushes; many of its fields are
/// scratch state used only while one RenderTexture run is in progress.
/// </summary>
internal class PathPaintSource : ColorParser
{
    /// <summary>
    /// Stored by the J operator and compared with 1 in StrokePath, where 1 turns on round dash
    /// caps; unlike the dash array it keeps its value across strokes.
    /// </summary>
    private float lineCap;
    /// <summary>
    /// Raw operands of the last accepted d operator; StrokePath reads element 0 and then clears the
    /// field, so a dash pattern applies to the next stroke only.
    /// </summary>
    private string[] dashArray;

    private ObjectArray2 valueList;
    /// <summary>
    /// Result of the last successful lookup in ResolvePaintObject; it is never cleared, so a failed
    /// lookup leaves the previous object in place.
    /// </summary>
    private PdfObject2 resolvedObject;
    /// <summary>
    /// Replaced by a fresh DrawingStyle at the start of every RenderTexture, so colours, widths and
    /// matrices do not carry from one pattern to the next.
    /// </summary>
    private DrawingStyle style;
    private Bitmap bitmap;
    /// <summary>
    /// Last colour space built by ResolveColorSpace, returned unchanged when a later lookup finds
    /// nothing.
    /// </summary>
    private ColorParser colorSpace;
    /// <summary>
    /// Subpaths collected since the last fill or stroke; FillPath and StrokePath swap in an empty
    /// collection after drawing, while the clip operator leaves it as it is.
    /// </summary>
    private ShapeCollection3 shapes = new ShapeCollection3();
    private PointF currentPoint = PointF.Empty;
    private bool hasCurrentPoint;
    /// <summary>
    /// Subpath that LineTo appends to; it is null until the first move and again after each fill or
    /// stroke.
    /// </summary>
    private RenderState currentSubpath;
    /// <summary>
    /// Drawing surface over bitmap; the image operator may swap it for one over a decoded image,
    /// and RenderTexture disposes it at the end.
    /// </summary>
    private Graphics graphics;
    /// <summary>
    /// These three options are set by Configure and passed to every BrushPaint that
    /// CreatePaintSource constructs.
    /// </summary>
    private bool firstOption;
    private bool secondOption;
    private string optionText;
    /// <summary>
    /// Set by RenderTexture so that ResolveColorSpace can search the same pattern's Source
    /// dictionary.
    /// </summary>
    private TextureFillRenderer textureRenderer;

    /// <summary>
    /// Set by CreatePaintSource to the paint object it has just created.
    /// </summary>
    private PathPaintSource parent;
    private ColorParser paintSource;
    public PathPaintSource()
    {
        
    }

    internal ColorParser GetPaintSource()
    {
        ColorParser source = this.paintSource;
        return source;
    }

    internal void SetPaintSource(ColorParser value)
    {
        this.paintSource = value;
    }

    internal ObjectArray2 GetValueList()
    {
        ObjectArray2 values = this.valueList;
        return values;
    }

    internal void SetValueList(ObjectArray2 value)
    {
        this.valueList = value;
    }

    internal PathPaintSource GetParent()
    {
        PathPaintSource owner = this.parent;
        return owner;
    }

    internal void SetParent(PathPaintSource value)
    {
        this.parent = value;
    }

    internal void ApplyValue(PdfObject2 value)
    {
    }

    /// <summary>
    /// Chooses a paint implementation from a dictionary. If the first fixed key is present, its
    /// integer value 1 gives a TextureFillRenderer, 2 gives a BrushPaint, and any other value gives
    /// null. Without that key, the presence of a second fixed key gives a BrushPaint. A null or
    /// non-dictionary value also gives null, and the chosen object is recorded through SetParent
    /// before it is returned.
    /// </summary>
    private PathPaintSource CreatePaintSource(PdfObject2 value)
    {
        PropertyBag3 dictionary = value as PropertyBag3;
        if (dictionary != null)
        {
            if (dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75622443))))
            {
                
                // The entry must be a NumericValue: with any other type the cast yields null and
                // IntValue throws.
                switch (((dictionary.GetEntries()[new PdfName(StringResolver.Decode(-75622443))] as NumericValue).IntValue()))
                {
                    case 1:
                        TextureFillRenderer renderer = new TextureFillRenderer(dictionary);
                        this.SetParent(renderer);
                        return renderer;
                    case 2:
                        BrushPaint brushPaint = new BrushPaint(dictionary, firstOption, secondOption, optionText);
                        this.SetParent(brushPaint);
                        return brushPaint;
                }
            }
            else if (dictionary.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75624947))))
            {
                BrushPaint brushPaint = new BrushPaint(dictionary, firstOption, secondOption, optionText);
                this.SetParent(brushPaint);
                return brushPaint;
            }
        }
        return null;
    }

    /// <summary>
    /// Removes every occurrence of a fixed decoded string from the resource name. Only when the
    /// resources map the result to an ObjectWrapper2 is its Context stored in resolvedObject.
    /// </summary>
    private void ResolvePaintObject(string[] operands, PropertyBag resources)
    {
        if (resources.Contains(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)) && resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is ObjectWrapper2)
        {
            resolvedObject = (resources[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as ObjectWrapper2).Context();
        }
    }

    /// <summary>
    /// Ignores its operands and always returns gray.
    /// </summary>
    internal override Color Parse(string[] values)
    {
        return Color.Gray;
    }

    /// <summary>
    /// Resolves the resource, builds the paint source and returns its brush. A BrushPaint gives
    /// CreateDrawBrush directly, and a TextureFillRenderer first has its content drawn by
    /// RenderTexture when it has a Source dictionary. Anything else, including a failed lookup on
    /// the very first call, gives the shared gray brush.
    /// </summary>
    internal override System.Drawing.Brush Parse(string[] operands, PropertyBag resources)
    {
        ResolvePaintObject(operands, resources);
        var source = this.CreatePaintSource(this.resolvedObject);
        BrushPaint brushPaint = source as BrushPaint ;
        if (brushPaint != null)
        {
            return brushPaint.CreateDrawBrush();
        }

        var texture = source as TextureFillRenderer ;
        if (texture != null)
        {
            var renderer = texture;
            if (renderer.Source() != null)
            { 
                // RenderTexture ends by handing its bitmap to the renderer through SetPicture, and
                // this happens before CreateBrush below.
                this.RenderTexture(renderer);
            }

            return renderer.CreateBrush();
        }

        return Brushes.Gray;
    }

    /// <summary>
    /// Only stores the values; they affect BrushPaint objects created after this call.
    /// </summary>
    internal override void Configure(bool first, bool second, string text)
    {
        firstOption = first;
        secondOption = second;
        optionText = text;
    }

    private PointF GetCurrentPoint()
    {
        PointF point = currentPoint;
        return point;
    }

    private void SetCurrentPoint(PointF value)
    {
        this.currentPoint = value;
        // hasCurrentPoint becomes true even for PointF.Empty, as happens after the f operator.
        this.hasCurrentPoint = true;
    }

    /// <summary>
    /// GetCurrentMatrix and GetTransformMatrix both read style.Transform, so the matrix set by the
    /// six-operand operator is the one used by fills, strokes and clips alike.
    /// </summary>
    private Matrix GetCurrentMatrix()
    {
        Matrix matrix = this.style.Transform;
        return matrix;
    }

    private void SetCurrentMatrix(Matrix value)
    {
        this.style.Transform = value;
    }

    /// <summary>
    /// Line width is kept in style.Opacity; StrokePath reads it back both as the pen width and as
    /// the dash divisor.
    /// </summary>
    private float GetLineWidth()
    {
        float width = this.style.Opacity;
        return width;
    }

    private void SetLineWidth(float value)
    {
        this.style.Opacity = value;
    }

    /// <summary>
    /// The base transform lives in style.Handle and is applied after the current matrix for fills,
    /// strokes and clips.
    /// </summary>
    private AffineTransform GetBaseTransform()
    {
        AffineTransform transform = this.style.Handle;
        return transform;
    }

    private void SetBaseTransform(AffineTransform value)
    {
        this.style.Handle = value;
    }

    private Matrix GetTransformMatrix()
    {
        Matrix matrix = this.style.Transform;
        return matrix;
    }

    private void SetTransformMatrix(Matrix value)
    {
        this.style.Transform = value;
    }

    private RenderState GetCurrentSubpath()
    {
        RenderState subpath = this.currentSubpath;
        return subpath;
    }

    private void SetCurrentSubpath(RenderState value)
    {
        this.currentSubpath = value;
    }

    /// <summary>
    /// The stroke brush comes from style.ShadowBrush(); when it is null, StrokePath falls back to
    /// black.
    /// </summary>
    private Brush GetStrokeBrush()
    {
        if (this.style.ShadowBrush() != null)
        {
            System.Drawing.Brush brush = this.style.ShadowBrush();
            return brush;
        }

        return null;
    }

    /// <summary>
    /// The fill brush comes from style.HighlightBrush(); when it is null, FillPath fills with
    /// black.
    /// </summary>
    private Brush GetFillBrush()
    {
        if (this.style.HighlightBrush() != null)
        {
            System.Drawing.Brush brush = this.style.HighlightBrush();
            return brush;
        }

        return null;
    }

    /// <summary>
    /// Replays the renderer's content stream onto a new bitmap the size of renderer.Bounds(),
    /// tracking path, colour and matrix state, and then hands the bitmap to the renderer. It
    /// replaces style, bitmap and graphics, and stores the renderer for ResolveColorSpace.
    /// </summary>
    private void RenderTexture(TextureFillRenderer renderer)
    {
        textureRenderer = renderer;
        // A width or height below 1 would make the Bitmap constructor throw, so a 2 by 2 bitmap is
        // used instead.
        if (renderer.Bounds().Width < 1 || renderer.Bounds().Height < 1)
        {
            this.bitmap = new Bitmap(2, 2);
        }
        else
        {
            this.bitmap = new Bitmap(renderer.Bounds().Width, renderer.Bounds().Height);
        }

        this.style = new DrawingStyle();
        this.graphics = Graphics.FromImage(this.bitmap);
        // The pattern's six-number matrix goes to the renderer; the replay below starts from an
        // identity matrix of its own.
        renderer.SetTransform(GetPatternMatrix(renderer));
        this.style.Anchor = AffineTransform.Identity();
        // These characters are stripped from operator tokens, so a token such as "[f" is matched
        // as "f".
        char[] delimiters = new char[] {'(', ')', '[', ']', '<', '>'};
        PdfStream2 stream = renderer.Context();
        stream.arpl = true;
        stream.ApplyFilterChain();
        byte[] content = stream.GetStream().ToArray();
        ContentParser parser = new ContentParser(content);
        ChildList2 operations = parser.Parse();
        PageMetadataReader metadataReader = new PageMetadataReader();
        Matrix deviceMatrix = graphics.Transform;
        // Scales x by 1.3333 times DpiX/96 and y by the negative of that, then shifts y by the
        // bitmap height so the y axis points up from the bottom edge. With DpiX 96, an identity
        // device matrix and a 50-pixel-high bitmap, (0, 0) maps to (0, 50) and (0, 30) maps to (0,
        // 10).
        this.SetBaseTransform(new AffineTransform(1.33333333333333 * (graphics.DpiX / 96f) * deviceMatrix.Elements[0], 0, 0,
            -1.33333333333333 * (graphics.DpiX / 96f) * deviceMatrix.Elements[3], 0, bitmap.Height * deviceMatrix.Elements[3]));
        // Both setters write style.Transform, so this single identity matrix is the starting
        // current matrix.
        Matrix initMatrix = new Matrix(1, 0, 0, 1, 0, 0);
        this.SetTransformMatrix(initMatrix);
        this.SetCurrentMatrix(initMatrix);
        string[] operands;
        // With a null parse result nothing is drawn, but the stream and graphics are still
        // disposed and the blank bitmap is still handed over.
        if (operations != null)
        {
            for (int index = 0; index < operations.GetChildren().Count; index++)
            {
                var operatorText = operations.GetChildren()[index].zlc();
                operands = operations.GetChildren()[index].zld();
                for (int j = 0; j < delimiters.Length; j++)
                {
                    if (operatorText.Contains(delimiters[j].ToString()))
                    {
                        operatorText = operatorText.Replace(delimiters[j].ToString(), string.Empty);
                    }
                }

                var operatorName = operatorText.Trim();
                if (operatorName != null)
                {
                    switch (operatorName)
                    {
                        case "d":
                        {
                            // Keeps the operands unless the first one equals or contains fixed
                            // decoded strings; in that case any earlier dash array stays in place.
                            if (operands[0] != StringResolver.Decode(-75654288) && !operands[0].Contains(StringResolver.Decode(-75673153)))
                            {
                                this.dashArray = operands;
                            }

                            break;
                        }
                        case "w":
                        {
                            // Numbers are parsed with the invariant culture, so "0.5" means one
                            // half whatever the machine's locale is.
                            this.SetLineWidth(float.Parse(operands[0], CultureInfo.InvariantCulture));
                            break;
                        }
                        // Turns the collected subpaths into a clip. Every subpath is marked closed
                        // and locked and the nonzero rule is set, and the path is built under the
                        // current matrix times the base transform. The path is then intersected
                        // with any earlier clip. An empty path leaves the clip unchanged, and the
                        // subpaths remain for the next paint operator.
                        case "W":
                        {
                            AffineTransform baseTransform = this.GetBaseTransform();
                            AffineTransform clipTransform = new AffineTransform(GetTransformMatrix().Elements[0], GetTransformMatrix().Elements[1], GetTransformMatrix().Elements[2],
                                GetTransformMatrix().Elements[3], GetTransformMatrix().OffsetX, GetTransformMatrix().OffsetY) * baseTransform;
                            // The transform is applied to the points themselves, so the Graphics
                            // transform is reset to identity to avoid applying it a second time.
                            graphics.PageUnit = GraphicsUnit.Pixel;
                            graphics.Transform = new Matrix(1, 0, 0, 1, 0, 0);
                            foreach (RenderState subpath in this.shapes.Shapes())
                            {
                                subpath.SetIsEnabled(true);
                                subpath.SetIsLocked(true);
                            }

                            this.shapes.Style(FillRule.Nonzero);
                            GraphicsPath clipPath = BuildGraphicsPath(this.shapes, clipTransform);
                            if (clipPath.PointCount > 0)
                            {
                                this.graphics.SetClip(clipPath, CombineMode.Intersect);
                            }
                            break;
                        }
                        case "J":
                        {
                            this.lineCap = float.Parse(operands[0], CultureInfo.InvariantCulture);
                            break;
                        }
                        case "m":
                        {
                            this.MoveToFromArgs(operands);
                            break;
                        }
                        case "l":
                        {
                            this.LineToFromArgs(operands);
                            break;
                        }
                        case "f":
                        {
                            this.FillPath(StringResolver.Decode(-75566736));
                            this.SetCurrentPoint(PointF.Empty);
                            break;
                        }
                        case "k":
                        {
                            // Passes the component-model value that selects the four-component
                            // branch of ParseColor, and the resulting colour becomes the outline
                            // colour; K below sets the fill in the same way.
                            this.SetOutlineGradientColor(ParseColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501238)));
                            break;
                        }
                        case "K":
                        {
                            this.SetFillGradientColor(ParseColor(operands, StringResolver.Decode(-75566750), StringResolver.Decode(-75501238)));
                            break;
                        }
                        case "s":
                        {
                            // Closing flags the subpath, so BuildGraphicsPath ends it with
                            // CloseFigure before it is stroked.
                            this.ClosePath();
                            StrokePath();
                            break;
                        }
                        case "S":
                        {
                            StrokePath();
                            break;
                        }
                        default:
                        {
                            // Operators not matched by the literal cases are compared with decoded
                            // names, which select colour-space paints, three-component colours,
                            // rectangles, a replacement matrix or an image draw.
                            if (operatorName == StringResolver.Decode(-75525986))
                            {
                                SetOutlinePaint(ResolveColorSpace(operands));
                            }
                            else if (operatorName == StringResolver.Decode(-75526015))
                            {
                                SetFillPaint(ResolveColorSpace(operands));
                            }
                            else if (operatorName == StringResolver.Decode(-75526122))
                            {
                                // Uses the three-component branch of ParseColor, so exactly three
                                // operands are needed; any other count gives opaque black.
                                SetOutlineColor(ParseColor(operands, StringResolver.Decode(-75566765), StringResolver.Decode(-75501184)));
                            }
                            else if (operatorName == StringResolver.Decode(-75526119))
                            {
                                SetFillColor(ParseColor(operands, StringResolver.Decode(-75566750), StringResolver.Decode(-75501184)));
                            }
                            else if (operatorName == StringResolver.Decode(-75526144))
                            {
                                this.AddRectangle(operands);
                            }
                            else if (operatorName == StringResolver.Decode(-75668017))
                            {
                                // The six operands replace the current matrix outright rather than
                                // being multiplied onto it.
                                var m11 = float.Parse(operands[0], CultureInfo.InvariantCulture);
                                var m12 = float.Parse(operands[1], CultureInfo.InvariantCulture);
                                var m21 = float.Parse(operands[2], CultureInfo.InvariantCulture);
                                var m22 = float.Parse(operands[3], CultureInfo.InvariantCulture);
                                var offsetX = float.Parse(operands[4], CultureInfo.InvariantCulture);
                                var offsetY = float.Parse(operands[5], CultureInfo.InvariantCulture);
                                this.SetCurrentMatrix(new Matrix(m11, m12, m21, m22, offsetX, offsetY));
                            }
                            else if (operatorName == StringResolver.Decode(-75525979))
                            {
                                // Finds a resource dictionary in the pattern's Source, either
                                // directly or behind a ValueReference. It then merges the font
                                // resources collected from Source into a fresh bag, and a
                                // FaxImageDecoder for the operand name is looked for in that bag.
                                PropertyBag3 source = renderer.Source();
                                if (source.ContainsKey2(StringResolver.Decode(-75517593)))
                                {
                                    PropertyBag resources = new PropertyBag();
                                    PropertyBag3 objects = new PropertyBag3();
                                    if (source.GetValue(StringResolver.Decode(-75517593)) is PropertyBag3)
                                    {
                                        objects = source.GetValue(StringResolver.Decode(-75517593)) as PropertyBag3;
                                    }
                                    else if (source.GetValue(StringResolver.Decode(-75517593)) is ValueReference reference && reference.GetValue() is PropertyBag3)
                                    {
                                        objects = reference.GetValue() as PropertyBag3;
                                    }

                                    Dictionary<string, FontMetricsReader> fonts = new Dictionary<string, FontMetricsReader>();
                                    resources = metadataReader.MergeEntries(resources, metadataReader.CollectFontResources(source, null, ref fonts));
                                    // Keys are matched by substring, so any key that contains the
                                    // operand name (with the fixed string removed) qualifies.
                                    foreach (KeyValuePair<PdfName, PdfObject2> entry in objects.GetEntries())
                                    {
                                        FaxImageDecoder decoder = null;
                                        if (entry.Key.GetName().Contains(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)))
                                        {
                                            if (resources.Contains(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)) &&
                                                resources.GetEntries()[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] is FaxImageDecoder)
                                            {
                                                decoder = resources.GetEntries()[operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)] as FaxImageDecoder;
                                                bool isPlaceholder = false;
                                                Bitmap imageBitmap;
                                                // Uses the same 2 by 2 fallback as the main bitmap,
                                                // and in that case no flip is applied.
                                                if (renderer.Bounds().Width < 1 || renderer.Bounds().Height < 1)
                                                {
                                                    imageBitmap = new Bitmap(2, 2);
                                                    isPlaceholder = true;
                                                }
                                                else
                                                {
                                                    imageBitmap = new Bitmap(renderer.Bounds().Width, renderer.Bounds().Height);
                                                }

                                                Graphics imageGraphics = Graphics.FromImage(imageBitmap);
                                                try
                                                {
                                                    Image image = decoder.LoadDecodedImage();
                                                    imageGraphics.PageUnit = GraphicsUnit.Pixel;
                                                    imageGraphics.Transform = new Matrix(1, 0, 0, 1, 0, 0);
                                                    if (!isPlaceholder)
                                                    {
                                                        // Flips the unit square and then applies the current
                                                        // matrix, so image row 0 lands at the top of the
                                                        // target box in the bottom-up coordinate system.
                                                        imageGraphics.Transform = this.CreateScaledMatrix(1f, -1f, 0f, 1f);
                                                    }

                                                    if (image == null)
                                                    {
                                                        // A null image ends the loop over entries; finally
                                                        // still disposes imageGraphics, and the earlier
                                                        // bitmap stays in use.
                                                        break;
                                                    }

                                                    // The whole image is drawn into the unit rectangle,
                                                    // which the transform above stretches to its final
                                                    // size and position.
                                                    imageGraphics.DrawImage(image, new Rectangle(0, 0, 1, 1));
                                                    // The image bitmap replaces the pattern bitmap, so
                                                    // anything drawn or clipped earlier is discarded and
                                                    // later operators draw on top of the image.
                                                    this.graphics.Dispose();
                                                    this.bitmap.Dispose();
                                                    bitmap = imageBitmap;
                                                    this.graphics = Graphics.FromImage(this.bitmap);
                                                }
                                                finally
                                                {
                                                    if (imageGraphics != null)
                                                    {
                                                        ((IDisposable) imageGraphics).Dispose();
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }

                            break;
                        }
                    }
                }
            }
        }

        // The graphics are disposed before the bitmap goes to the renderer, and the bitmap itself
        // is not disposed here because SetPicture passes it on.
        stream.GetStream().Dispose();
        this.graphics.Dispose();
        renderer.SetPicture(bitmap);
    }

    /// <summary>
    /// Installs a GradientFill as the outline style, then passes a solid brush of the colour
    /// through the brush overload.
    /// </summary>
    private void SetOutlineGradientColor(Color color)
    {
        this.style.OutlineStyle(new GradientFill());
        this.ApplyOutlineBrush(color);
    }

    private void SetFillGradientColor(Color color)
    {
        this.style.FillStyle(new GradientFill());
        this.ApplyFillBrush(color);
    }


    /// <summary>
    /// Fills every collected subpath with the fill brush and then clears them. A TextureBrush is
    /// used directly; any other brush, or black when none is set, is wrapped in a Pen whose Brush
    /// does the filling. The current matrix times the base transform becomes the Graphics transform
    /// instead of being applied to the points, and the previous transform and page unit are
    /// restored afterwards.
    /// </summary>
    private void FillPath(string fillOperator)
    {
        Pen pen = null;
        if (!(this.GetFillBrush() is System.Drawing.TextureBrush) )
        {
            if (this.GetFillBrush() != null)
            {
                pen = new Pen(this.GetFillBrush());
            }
            else
            {
                pen = new Pen(Color.Black);
            }
        }

        AffineTransform baseTransform = this.GetBaseTransform();
        AffineTransform combined = new AffineTransform(GetTransformMatrix().Elements[0], GetTransformMatrix().Elements[1], GetTransformMatrix().Elements[2],
            GetTransformMatrix().Elements[3], GetTransformMatrix().OffsetX, GetTransformMatrix().OffsetY) * baseTransform;
        Matrix combinedMatrix = new Matrix((float) combined.M11(), (float) combined.M12(), (float) combined.M21(),
            (float) combined.M22(), (float) combined.M31(), (float) combined.M32());
        Matrix fillMatrix = new Matrix();
        fillMatrix.Multiply(combinedMatrix);
        Matrix savedTransform = graphics.Transform;
        GraphicsUnit savedUnit = graphics.PageUnit;
        graphics.PageUnit = GraphicsUnit.Pixel;
        graphics.Transform = new Matrix(1, 0, 0, 1, 0, 0);
        graphics.Transform = fillMatrix;
        // Every subpath is treated as closed before filling, whether or not a close operator was
        // seen.
        foreach (RenderState subpath in this.shapes.Shapes())
        {
            subpath.SetIsEnabled(true);
            subpath.SetIsLocked(true);
        }

        // An operator equal to the fixed decoded value gives nonzero winding and anything else
        // gives even-odd; the choice maps below to FillMode.Winding or FillMode.Alternate.
        this.shapes.Style(fillOperator == StringResolver.Decode(-75566736) ? FillRule.Nonzero : FillRule.EvenOdd);
        GraphicsPath path = this.BuildGraphicsPath(this.shapes, new AffineTransform(1, 0, 0, 1, 0, 0));
        path.FillMode = this.shapes.Style() == FillRule.Nonzero ? FillMode.Winding : FillMode.Alternate;
        this.graphics.FillPath(pen != null ? pen.Brush : this.GetFillBrush(), path);
        if (pen != null)
        {
            pen.Dispose();
        }

        path.Dispose();

        // Painting consumes the path: currentSubpath is now null, so a move must come before the
        // next LineTo.
        this.shapes = new ShapeCollection3();
        this.currentSubpath = null;
        this.graphics.Transform = savedTransform;
        this.graphics.PageUnit = savedUnit;
        savedTransform.Dispose();
        fillMatrix.Dispose();
        combinedMatrix.Dispose();
    }

    /// <summary>
    /// Adds a closed four-corner subpath. For x 10, y 20, width 30 and height 40 the corners are
    /// (10, 20), (40, 20), (40, 60) and (10, 60); a negative width or height runs the corners the
    /// other way.
    /// </summary>
    private void AddRectangle(string[] operands)
    {
        var x = float.Parse(operands[0], CultureInfo.InvariantCulture);
        var y = float.Parse(operands[1], CultureInfo.InvariantCulture);
        var width = float.Parse(operands[2], CultureInfo.InvariantCulture);
        var height = float.Parse(operands[3], CultureInfo.InvariantCulture);
        this.MoveTo(x, y);
        this.LineTo(x + width, y);
        this.LineTo(x + width, y + height);
        this.LineTo(x, y + height);
        this.ClosePath();
    }

    /// <summary>
    /// Appends a straight segment to the current subpath and moves the current point there; a move
    /// must come first, because otherwise currentSubpath is null.
    /// </summary>
    private void LineTo(float x, float y)
    {
        this.SetCurrentPoint(new PointF(x, y));
        List<ExpressionNode> items = this.currentSubpath.GetItems();
        LineSegment segment = new LineSegment();
        segment.SetState((PointD) this.GetCurrentPoint());
        items.Add(segment);
    }

    /// <summary>
    /// Only flags the subpath, and the closing line itself comes from CloseFigure in
    /// BuildGraphicsPath. With no subpath it does nothing.
    /// </summary>
    private void ClosePath()
    {
        if (this.currentSubpath != null)
        {
            this.currentSubpath.SetIsEnabled(true);
        }
    }

    /// <summary>
    /// Strokes the collected subpaths with a pen made from the stroke brush (black if none), using
    /// the current matrix times the base transform as the Graphics transform. It then clears the
    /// subpaths and restores the Graphics state. The width is applied only when it is nonzero, so a
    /// width of zero keeps the pen's default of 1.
    /// </summary>
    private void StrokePath()
    {
        System.Drawing.Brush strokeBrush ;
        if (this.GetStrokeBrush() == null)
        {
            strokeBrush = new SolidBrush(Color.Black);
        }
        else
        {
            strokeBrush = this.GetStrokeBrush();
        }

        Pen pen = new Pen(strokeBrush );
        Matrix savedTransform = graphics.Transform;
        GraphicsUnit savedUnit = graphics.PageUnit;
        graphics.PageUnit = GraphicsUnit.Pixel;
        graphics.Transform = new Matrix(1, 0, 0, 1, 0, 0);
        AffineTransform strokeTransform = new AffineTransform(GetCurrentMatrix().Elements[0], GetCurrentMatrix().Elements[1], GetCurrentMatrix().Elements[2],
            GetCurrentMatrix().Elements[3], GetCurrentMatrix().OffsetX, GetCurrentMatrix().OffsetY) * this.GetBaseTransform();
        Matrix strokeMatrix = PathCache.ToMatrix(strokeTransform);
        graphics.Transform = strokeMatrix;
        GraphicsPath path = BuildGraphicsPath(this.shapes, new AffineTransform(1, 0, 0, 1, 0, 0));
        if (GetLineWidth() != 0)
        {
            pen.Width = GetLineWidth();
        }

        if (this.dashArray != null)
        {
            // Element 0 holds the bracketed array text; dropping its first and last characters and
            // splitting on spaces turns "[3 2]" into 3 and 2.
            string dashText = this.dashArray[0];
            dashText = dashText.Substring(1, dashText.Length - 2);
            dashText = dashText.Trim();

            List<string> dashValues = new List<string>();
            foreach (string dashValue in dashText.Split(new char[] {' '}))
            {
                // A token equal to a fixed decoded string is replaced by another fixed value, and
                // empty tokens from repeated spaces are dropped.
                if (dashValue == StringResolver.Decode(-75684773))
                {
                    dashValues.Add(StringResolver.Decode(-75566846));
                }
                else if (dashValue != string.Empty)
                {
                    dashValues.Add(dashValue);
                }
            }

            float[] pattern = new float[dashValues.Count];
            for (int i = 0; i < dashValues.Count; i++)
            {
                if (dashValues[i] != string.Empty)
                {
                    pattern[i] = float.Parse(dashValues[i], CultureInfo.InvariantCulture);
                }
            }

            if (pattern.Length > 0)
            {
                if (this.GetLineWidth() > 0)
                {
                    for (int i = 0; i < pattern.Length; i++)
                    {
                        // GDI+ dash lengths are multiples of the pen width, so dividing by the
                        // width keeps them in drawing units: 3 and 2 at width 2 become 1.5 and 1.
                        pattern[i] = pattern[i] / this.GetLineWidth();
                    }
                }
            }

            if (pattern.Length > 0)
            {
                pen.DashPattern = pattern;
            }

            // Only a stored cap value of exactly 1 changes the dash cap; any other value keeps the
            // pen's default.
            if (this.lineCap == 1)
            {
                pen.DashCap = DashCap.Round;
            }

            this.dashArray = null;
        }

        this.shapes.Style(FillRule.Nonzero);
        path.FillMode = FillMode.Alternate;
        this.graphics.DrawPath(pen, path);
        pen.Dispose();
        path.Dispose();

        this.shapes = new ShapeCollection3();
        this.currentSubpath = null;
        this.graphics.Transform = savedTransform;
        this.graphics.PageUnit = savedUnit;
        savedTransform.Dispose();
        strokeMatrix.Dispose();
    }

    /// <summary>
    /// Works like LineTo, but reads x and y from the first two operands using the invariant
    /// culture.
    /// </summary>
    private void LineToFromArgs(string[] operands)
    {
        this.SetCurrentPoint(new PointF(float.Parse(operands[0], CultureInfo.InvariantCulture), float.Parse(operands[1], CultureInfo.InvariantCulture)));
        List<ExpressionNode> items = this.currentSubpath.GetItems();
        LineSegment segment = new LineSegment();
        segment.SetState((PointD) this.GetCurrentPoint());
        items.Add(segment);
    }

    /// <summary>
    /// Starts a new subpath at the operand point. If the previous subpath has no segments it is
    /// removed first, so "0 0 m 5 5 m 10 10 l" leaves a single subpath from (5, 5) to (10, 10).
    /// </summary>
    private void MoveToFromArgs(string[] operands)
    {
        this.SetCurrentPoint(new PointF(float.Parse(operands[0], CultureInfo.InvariantCulture), float.Parse(operands[1], CultureInfo.InvariantCulture)));
        if (this.currentSubpath != null)
        {
            if (this.currentSubpath.GetItems().Count == 0)
            {
                this.shapes.Shapes().Remove(this.GetCurrentSubpath());
            }
        }

        this.currentSubpath = new RenderState();
        this.currentSubpath.SetStyle((PointD) this.GetCurrentPoint());
        this.shapes.Shapes().Add(this.currentSubpath);
    }

    /// <summary>
    /// Numeric counterpart of MoveToFromArgs, used by AddRectangle, with the same removal of an
    /// empty previous subpath.
    /// </summary>
    private void MoveTo(float x, float y)
    {
        this.SetCurrentPoint(new PointF(x, y));
        if (this.currentSubpath != null)
        {
            if (this.currentSubpath.GetItems().Count == 0)
            {
                this.shapes.Shapes().Remove(this.GetCurrentSubpath());
            }
        }

        this.currentSubpath = new RenderState();
        this.currentSubpath.SetStyle((PointD) this.GetCurrentPoint());
        this.shapes.Shapes().Add(this.currentSubpath);
    }

    /// <summary>
    /// Builds a GraphicsPath with one figure per subpath, each starting at that subpath's stored
    /// start point. Each line or Bézier segment is transformed before it is added. The variable
    /// last keeps the untransformed end point, so the next segment starts from it and is
    /// transformed again. Subpaths flagged through GetIsEnabled are closed, and a clone of the path
    /// is returned.
    /// </summary>
    internal GraphicsPath BuildGraphicsPath(ShapeCollection3 shapeCollection, AffineTransform transform)
    {
        Matrix matrix = PathCache.asct(transform);
        GraphicsPath path;
        path = new GraphicsPath(); 
        foreach (RenderState subpath in shapeCollection.Shapes())
        {
            { path.StartFigure(); }
            var start = subpath.GetStyle();
            PointF last = new PointF((float) start.GetX(), (float) start.GetY());
            foreach (ExpressionNode item in subpath.GetItems())
            {
                if (item is LineSegment line)
                {
                    PointF[] pts = new PointF[2];
                    pts[0] = last;
                    pts[1] = new PointF((float) line.GetState().GetX(), (float) line.GetState().GetY());
                    matrix.TransformPoints(pts);
                    path.AddLine(pts[0], pts[1]);
                    last = new PointF((float) line.GetState().GetX(), (float) line.GetState().GetY());
                }
                else if (item is BorderStyles curve)
                {
                    PointF[] pts = new PointF[4];
                    pts[0] = last;
                    pts[1] = new PointF((float) curve.Primary().GetX(), (float) curve.Primary().GetY());
                    pts[2] = new PointF((float) curve.Secondary().GetX(), (float) curve.Secondary().GetY());
                    pts[3] = new PointF((float) curve.Tertiary().GetX(), (float) curve.Tertiary().GetY());
                    matrix.TransformPoints(pts);
                    path.AddBezier(pts[0], pts[1], pts[2], pts[3]);
                    last = new PointF((float) curve.Tertiary().GetX(), (float) curve.Tertiary().GetY());
                }
            }

            if (subpath.GetIsEnabled())
            {
                path.CloseFigure();
            }
        }

        return (GraphicsPath) path.Clone();
    }

    /// <summary>
    /// Returns a colour for three or four components, depending on the component-model argument. In
    /// the three-component branch each value from 0 to 1 is scaled to a byte, so 0.5 gives 127. In
    /// the four-component branch an unparseable value counts as 0 and CmykToRgb does the
    /// conversion. Any other model or component count gives opaque black.
    /// </summary>
    private Color ParseColor(string[] components, string colorSpaceName, string componentModel)
    {
        float red = 0;
        float green = 0;
        float blue = 0;
        float alpha = 1;
        if (componentModel == StringResolver.Decode(-75501184) && components.Length == 3)
        {
            red = float.Parse(components[0], CultureInfo.InvariantCulture);
            green = float.Parse(components[1], CultureInfo.InvariantCulture);
            blue = float.Parse(components[2], CultureInfo.InvariantCulture);
        }
        else if (componentModel == StringResolver.Decode(-75501238) && components.Length == 4)
        {
            float.TryParse(components[0], NumberStyles.Float, CultureInfo.InvariantCulture, out float cyan);
            float.TryParse(components[1], NumberStyles.Float, CultureInfo.InvariantCulture, out float magenta);
            float.TryParse(components[2], NumberStyles.Float, CultureInfo.InvariantCulture, out float yellow);
            float.TryParse(components[3], NumberStyles.Float, CultureInfo.InvariantCulture, out float black);
            return CmykToRgb(cyan, magenta, yellow, black);
        }

        return Color.FromArgb((byte) (alpha * 255), (byte) (red * 255), (byte) (green * 255), (byte) (blue * 255));
    }

    /// <summary>
    /// Each channel is 255 times (1 minus its ink) times (1 minus black), clamped to 0 to 255 and
    /// truncated. For example, cyan 0, magenta 1, yellow 1 and black 0.5 give an opaque colour with
    /// red 127, green 0 and blue 0.
    /// </summary>
    private Color CmykToRgb(float cyan, float magenta, float yellow, float black)
    {
        float red = (255f * (1f - cyan)) * (1f - black);
        float green = (255f * (1f - magenta)) * (1f - black);
        float blue = (255f * (1f - yellow)) * (1f - black);
        return Color.FromArgb(255, red > 255 ? 255 : red < 0 ? 0 : (int) red, green > 255 ? 255 : green < 0 ? 0 : (int) green,
            blue > 255 ? 255 : blue < 0 ? 0 : (int) blue);
    }

    /// <summary>
    /// Installs a ColorBrushProvider as the outline paint, then passes a solid brush of the colour
    /// through the brush overload of OutlineStyle.
    /// </summary>
    private void SetOutlineColor(Color color)
    {
        this.style.OutlineStyle(new ColorBrushProvider());
        this.ApplyOutlineBrush(color);
    }

    /// <summary>
    /// The brush is taken from a new Pen of the given colour.
    /// </summary>
    private void ApplyOutlineBrush(Color color)
    {
        this.style.OutlineStyle(new Pen(color).Brush);
    }

    private void SetFillColor(Color color)
    {
        this.style.FillStyle(new ColorBrushProvider());
        this.ApplyFillBrush(color);
    }

    private void ApplyFillBrush(Color color)
    {
        this.style.FillStyle(new Pen(color).Brush);
    }

    /// <summary>
    /// Receives whatever ResolveColorSpace returned, which can be null when no colour space has
    /// been built yet.
    /// </summary>
    private void SetFillPaint(ColorParser paint)
    {
        this.style.FillStyle(paint);
    }

    private void SetOutlinePaint(ColorParser paint)
    {
        this.style.OutlineStyle(paint);
    }

    /// <summary>
    /// Builds a colour space for the operand name with the fixed string removed. A supported name
    /// is created directly. Otherwise the name is looked up in the pattern's Source: a wrapped
    /// array uses its first element as the space name, a wrapped name is created by name, and a
    /// wrapped dictionary is bound under a fixed name. Failing that, a nested dictionary under
    /// another fixed key is searched for a reference to an array, and if nothing matches the
    /// previous colorSpace is returned.
    /// </summary>
    private ColorParser ResolveColorSpace(string[] operands)
    {
        if (ColorParser.IsSupported(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)))
        {
            this.colorSpace = ColorParser.CreateByName(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty));
        }
        else
        {
            // textureRenderer must already have been set by RenderTexture whenever the name is not
            // supported directly.
            if (this.textureRenderer.Source().ContainsKey2(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)))
            {
                if (this.textureRenderer.Source().GetValue(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)) is ObjectWrapper2 wrapper)
                {
                    ObjectArray2 array = wrapper.Context() as ObjectArray2;
                    if (array != null)
                    {
                        this.colorSpace = ColorParser.CreateBound((array[0] as PdfName).GetName(), array);
                    }

                    PdfName name = wrapper.Context() as PdfName;
                    if (name != null)
                    {
                        this.colorSpace = ColorParser.CreateByName(name.GetName());
                    }

                    PropertyBag3 dictionary = wrapper.Context() as PropertyBag3;
                    if (dictionary != null)
                    {
                        colorSpace = ColorParser.CreateBound(StringResolver.Decode(-75622490), dictionary);
                    }
                }
            }
            else if (this.textureRenderer.Source().ContainsKey2(StringResolver.Decode(-75522340)))
            {
                // The as cast gives null when the unwrapped value is not a dictionary, and then
                // the lookup below is skipped.
                PropertyBag3 objects = DocumentWriter2.UnwrapIndirect(this.textureRenderer.Source().GetValue(StringResolver.Decode(-75522340))) as PropertyBag3;

                if (objects != null && objects.ContainsKey2(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)))
                {
                    if (objects.GetValue(operands[0].Replace(StringResolver.Decode(-75671065), string.Empty)) is ValueReference reference)
                    {
                        ObjectArray2 array = reference.GetValue() as ObjectArray2;
                        if (array != null)
                        {
                            this.colorSpace = ColorParser.CreateBound((array[0] as PdfName).GetName(), array);
                        }
                    }
                }
            }
        }

        return colorSpace;
    }

    /// <summary>
    /// Prepends a scale and offset to the current matrix: CreateScaledMatrix(1, -1, 0, 1) with a
    /// current matrix of (w, 0, 0, h, x, y) gives (w, 0, 0, -h, x, y + h).
    /// </summary>
    private Matrix CreateScaledMatrix(float scaleX, float scaleY, float offsetX, float offsetY)
    {
        Matrix matrix = this.MultiplyMatrices(new Matrix(scaleX, 0, 0, scaleY, offsetX, offsetY), this.GetCurrentMatrix() );
        return matrix;
    }

    /// <summary>
    /// Multiplies two affine matrices in GDI+ row-vector order, so a point is transformed by left
    /// first and then by right. Elements 0 to 3 form the linear part, and OffsetX and OffsetY hold
    /// the translation.
    /// </summary>
    private Matrix MultiplyMatrices(Matrix left, Matrix right)
    {
        Matrix product = new Matrix(left.Elements[0] * right.Elements[0] + left.Elements[1] * right.Elements[2],
            left.Elements[0] * right.Elements[1] + left.Elements[1] * right.Elements[3],
            left.Elements[2] * right.Elements[0] + left.Elements[3] * right.Elements[2],
            left.Elements[2] * right.Elements[1] + left.Elements[3] * right.Elements[3],
            left.OffsetX * right.Elements[0] + left.OffsetY * right.Elements[2] + right.OffsetX,
            left.OffsetX * right.Elements[1] + left.OffsetY * right.Elements[3] + right.OffsetY);
        return product;
    }

    /// <summary>
    /// Reads six NumericValue entries from renderer.Values() as m11, m12, m21, m22, dx and dy; a
    /// missing or non-numeric entry throws.
    /// </summary>
    private Matrix GetPatternMatrix(TextureFillRenderer renderer)
    {
        var m11 = ((renderer.Values()[0]) as NumericValue).FloatValue();
        var m12 = ((renderer.Values()[1]) as NumericValue).FloatValue();
        var m21 = ((renderer.Values()[2]) as NumericValue).FloatValue();
        var m22 = ((renderer.Values()[3]) as NumericValue).FloatValue();
        var offsetX = ((renderer.Values()[4]) as NumericValue).FloatValue();
        var offsetY = ((renderer.Values()[5]) as NumericValue).FloatValue();
        Matrix matrix = new Matrix(m11, m12, m21, m22, offsetX, offsetY);
        return matrix;
    }

    /// <summary>
    /// Hands the byte decoding to the shared ColorParser.FromBytes.
    /// </summary>
    internal override Color Parse(byte[] data, int offset)
    {
        Color color = ColorParser.FromBytes(data, offset);
        return color;
    }

    /// <summary>
    /// Always reports a count of one.
    /// </summary>
    internal override int GetCount()
    {
        const int cmyk = 1;
        return cmyk;
    }
}
