/*
 * Builds a GDI+ LinearGradientBrush for an axial shading. CreateBrush picks the two end points
 * from GetCoords and either scales them by the transform's M11/M22 or leaves them as given,
 * depending on the cyclic and transparent flags and on what GetBrush returns. It maps the two
 * GetDomain values to colours with GetTint, then replaces the brush's two-colour ramp with either
 * a sampled ColorBlend or a fixed three-stop blend. ConfigureBrush stores the flags and trAlpha
 * that CreateBrush reads, so it has to be called first for them to matter. Any exception inside
 * CreateBrush yields Brushes.Transparent.
 */
#region Usings

using System;
using System.Drawing;
using System.Drawing.Drawing2D;

#endregion

/// <summary>
/// Paints an axial gradient shading with a GDI+ linear gradient brush.
/// </summary>
internal sealed class GradientFillPainter : ColorizedNode
{
    #region Constructors

    public GradientFillPainter(PropertyBag3 properties) :
        base(properties)
    {
    }

    public GradientFillPainter() :
        base()
    {
    }

    #endregion

    /// <summary>
    /// Set only by ConfigureBrush; chooses which coordinate branch CreateBrush takes, with cyclic
    /// checked before transparent.
    /// </summary>
    private bool cyclic;
    private bool transparent;

    /// <summary>
    /// Parsed from ConfigureBrush's alpha text; in the cyclic branch it is compared with the scaled
    /// start x and can replace an end point.
    /// </summary>
    private float trAlpha = 0f;

    /// <summary>
    /// Set to the rectangle of a brush built in the PenColorSource paths, only when the scaled x2
    /// is positive; otherwise it keeps its earlier value, Empty at first.
    /// </summary>
    internal RectangleF bounds = RectangleF.Empty;

    internal override void ConfigureBrush(bool cyclic, bool transparent, string alpha)
    {
        this.cyclic = cyclic;
        this.transparent = transparent;
        // A null alpha leaves trAlpha as it was; other text goes through float.Parse with the
        // current culture and throws FormatException if it cannot be parsed.
        if (alpha != null)
            this.trAlpha = float.Parse(alpha);
    }

    internal override Brush CreateBrush(AffineTransform transform)
    {
        double x1 = 0d;
        double y1 = 0d;
        double x2 = 0d;
        double y2 = 0d;
        LinearGradientBrush br = null;

        try
        {
            #region Points to Gradient Definition

            if (this.cyclic)
            {
                x1 = (GetCoords()[0] as NumericValue).FloatValue();
                y1 = (GetCoords()[1] as NumericValue).FloatValue();
                x2 = (GetCoords()[2] as NumericValue).FloatValue();
                y2 = (GetCoords()[3] as NumericValue).FloatValue();
                // Special case for a horizontal axis crossing zero at y = 0. Example: coords (-10,
                // 0, 20, 0), M11 = 2 and trAlpha = 5 give x1 = -20 and x2 = 40; since 5 > -20, x2
                // becomes 5 and the axis runs from -20 to 5.
                if (x1 < 0d && x2 > 0d && y1 == 0d && y2 == 0d)
                {
                    double xc = trAlpha;
                    x1 = (GetCoords()[0] as NumericValue).FloatValue() * transform.M11();
                    double x1d = x1;
                    y1 = (GetCoords()[1] as NumericValue).FloatValue() * transform.M22();
                    x2 = (GetCoords()[2] as NumericValue).FloatValue() * transform.M11();
                    y2 = (GetCoords()[3] as NumericValue).FloatValue() * transform.M22();
                    if (x1 < 0d && x2 > 0d && xc > x1d)
                    {
                        x2 = xc;
                    }
                    else if (xc > x1d)
                    {
                        x1 = xc;
                    }
                    else
                    {
                        // trAlpha is at or below the scaled start x, so the unscaled coordinates
                        // are used.
                        x1 = (GetCoords()[0] as NumericValue).FloatValue();
                        y1 = (GetCoords()[1] as NumericValue).FloatValue();
                        x2 = (GetCoords()[2] as NumericValue).FloatValue();
                        y2 = (GetCoords()[3] as NumericValue).FloatValue();
                    }
                }
                else
                {
                    x1 = (GetCoords()[0] as NumericValue).FloatValue();
                    y1 = (GetCoords()[1] as NumericValue).FloatValue();
                    x2 = (GetCoords()[2] as NumericValue).FloatValue();
                    y2 = (GetCoords()[3] as NumericValue).FloatValue();
                }
            }
            else if (this.transparent && transform.M21() > 0d && transform.M12() < 0d &&
                transform.M11() < 0d && transform.M22() < 0d)
            {
                // Taken only when both diagonal terms are negative, M21 is positive and M12 is
                // negative. Each coordinate is scaled by its diagonal term and then by (1 + shear
                // term); for example, c0 = 10, M11 = -1 and M21 = 0.5 give x1 = -10, then -15. For
                // x2 and y2 the scaled product is added twice.
                x1 = (GetCoords()[0] as NumericValue).FloatValue() * transform.M11();
                x1 += x1 * transform.M21();

                y1 = (GetCoords()[1] as NumericValue).FloatValue() * transform.M22();
                y1 += y1 * transform.M12();

                x2 = (GetCoords()[2] as NumericValue).FloatValue() * transform.M11() + (GetCoords()[2] as NumericValue).FloatValue() * transform.M11();
                x2 += x2 * transform.M21();

                y2 = (GetCoords()[3] as NumericValue).FloatValue() * transform.M22() + (GetCoords()[3] as NumericValue).FloatValue() * transform.M22();
                y2 += y2 * transform.M12();
            }
            // no scale
            else
            {
                x1 = (GetCoords()[0] as NumericValue).FloatValue();
                y1 = (GetCoords()[1] as NumericValue).FloatValue();
                x2 = (GetCoords()[2] as NumericValue).FloatValue();
                y2 = (GetCoords()[3] as NumericValue).FloatValue();
            }

            #endregion

            // The domain ends become the colours of the axis ends through GetTint below, and they
            // also bound the sampling loop.
            double startValue = (GetDomain()[0] as NumericValue).FloatValue();
            double stopValue = (GetDomain()[1] as NumericValue).FloatValue();

            if (GetExtend() != null)
            {
                (GetExtend()[0] as AnnotationItem).IsHidden();
                (GetExtend()[1] as AnnotationItem).IsHidden();
            }

            #region GDI Dependence

            Color startGdi = GetTint(startValue);
            Color stopGdi = GetTint(stopValue);

            #endregion

            // For a PenColorSource whose paint is a GradientFill, directly or through a
            // ColorReference, with nonzero M11 and M22, the points chosen above are replaced.
            // Coordinates are scaled to measure bounds with a temporary brush, then divided back,
            // so x1 to y2 end up as the unscaled coordinates.
            if (GetBrush() is PenColorSource)
            {
                PenColorSource source = GetBrush() as PenColorSource;
                ColorReference reference = source.GetPaint() as ColorReference;
                if (reference != null)
                {
                    if ((transform.M11() != 0d && transform.M22() != 0d) &&
                        reference.Source().Resolve() is GradientFill)
                    {
                        x1 = (GetCoords()[0] as NumericValue).FloatValue() * transform.M11();
                        y1 = (GetCoords()[1] as NumericValue).FloatValue() * transform.M22();
                        x2 = (GetCoords()[2] as NumericValue).FloatValue() * transform.M11();
                        y2 = (GetCoords()[3] as NumericValue).FloatValue() * transform.M22();
                        if (x2 > 0d)
                        {
                            br = new LinearGradientBrush(
                                new PointF((float)x1, (float)y1),
                                new PointF((float)x2, (float)y2),
                                startGdi, stopGdi);
                            bounds = br.Rectangle;
                            br.Dispose();
                        }
                        x1 /= transform.M11();
                        y1 /= transform.M22();
                        x2 /= transform.M11();
                        y2 /= transform.M22();
                    }
                }
                else if (transform.M11() != 0d && transform.M22() != 0d)
                {
                    if (source.GetPaint() is GradientFill)
                    {
                        x1 = (GetCoords()[0] as NumericValue).FloatValue() * transform.M11();
                        y1 = (GetCoords()[1] as NumericValue).FloatValue() * transform.M22();
                        x2 = (GetCoords()[2] as NumericValue).FloatValue() * transform.M11();
                        y2 = (GetCoords()[3] as NumericValue).FloatValue() * transform.M22();
                        if (x2 > 0d)
                        {
                            br = new LinearGradientBrush(
                                new PointF((float)x1, (float)y1),
                                new PointF((float)x2, (float)y2),
                                startGdi, stopGdi);
                            bounds = br.Rectangle;
                            br.Dispose();
                        }
                        x1 /= transform.M11();
                        y1 /= transform.M22();
                        x2 /= transform.M11();
                        y2 /= transform.M22();
                    }
                }
            }

            // For a ColorBrushProvider with a nonzero scale and a start point at x = 0, y > 0, the
            // points are scaled by M11/M22 and kept scaled, overriding every choice above.
            if (GetBrush() is ColorBrushProvider)
            {
                if (transform.M11() != 0d || transform.M22() != 0d)
                {
                    if ((GetCoords()[1] as NumericValue).FloatValue() > 0f &&
                        (GetCoords()[0] as NumericValue).FloatValue() == 0f)
                    {
                        x1 = (GetCoords()[0] as NumericValue).FloatValue() * transform.M11();
                        y1 = (GetCoords()[1] as NumericValue).FloatValue() * transform.M22();
                        x2 = (GetCoords()[2] as NumericValue).FloatValue() * transform.M11();
                        y2 = (GetCoords()[3] as NumericValue).FloatValue() * transform.M22();
                    }
                }
            }

            br = new LinearGradientBrush(
                new PointF((float)x1, (float)y1),
                new PointF((float)x2, (float)y2),
                startGdi, stopGdi);
            // isDivine holds when the function is a ModelTable whose first input range value is at
            // most 2; it selects the fixed three-stop blend instead of sampling.
            ModelTable cgd = GetFunction() as ModelTable;
            bool isDivine = false;
            if (cgd != null)
                isDivine = (cgd.GetInputRanges()[0] as NumericValue).IntValue() <= 2;

            Color[] arColors;
            float[] arPostion;

            if (!isDivine)
            {
                // Samples GetTint across the domain at a step of 1 / (3 × ComputeMaxScale(len))
                // domain units, so a larger scale gives more stops. Example: a result of 100 over
                // domain 0..1 gives step 1/300 and about 300 stops at positions (dbl - start) /
                // (stop - start).
                double len = System.Math.Sqrt((x1 - x2) * (x1 - x2) +
                    (y1 - y2) * (y1 - y2));
                double func = stopValue - startValue;
                double step = 1d / (transform.ComputeMaxScale(len) * 3d);

                System.Collections.Generic.List
                    <Color> ls = new System.Collections.Generic.List<Color>();
                System.Collections.Generic.List
                    <float> ls1 = new System.Collections.Generic.List<float>();

                for (double dbl = startValue; dbl < stopValue; dbl += step)
                {
                    ls.Add(GetTint(dbl));
                    ls1.Add(Convert.ToSingle((dbl - startValue) / func));
                }

                arColors = ls.ToArray();
                arPostion = ls1.ToArray();
                // The loop ends before reaching stopValue, so the last position is forced to 1, as
                // ColorBlend positions must run from 0 to 1; the first position is already 0. With
                // stopValue <= startValue no sample is taken, index -1 throws and the catch
                // returns a transparent brush.
                arPostion[ls1.Count - 1] = 1f;

                ls.Clear();
                ls1.Clear();
            }
            else
            {
                // Per-channel midpoint; for example, pure red and pure blue give (127, 0, 127),
                // with alpha forced to 255.
                Color middleColor = colorInterpolate(
                    startGdi, stopGdi, 0.5f
                    );

                arColors =
                    new Color[3];
                arColors[0] = startGdi;
                arColors[1] = middleColor;
                arColors[2] = stopGdi;
                arPostion =
                    new
                        float[3];
                arPostion[0] = 0f;
                arPostion[1] = 0.5f;
                arPostion[2] = 1f;
            }
            ColorBlend cols = new ColorBlend();
            cols.Colors = arColors;
            cols.Positions = arPostion;

            // Replaces the brush's two-colour ramp; the colour and position arrays have equal
            // length by construction.
            br.InterpolationColors = cols;
            return br;
        }
        catch
        {
            // Reached on any exception, including a null from an 'as NumericValue' cast when a
            // coordinate or domain entry has another type.
            if (br != null)
                br.Dispose();
            return Brushes.Transparent;
        }
    }


    /// <summary>
    /// Linear mix of the RGB channels with weight coef on dst, truncated to int; the source alphas
    /// are ignored and the result is always opaque.
    /// </summary>
    private Color colorInterpolate(Color src, Color dst, float coef)
    {
        int R = (int)((1f - coef) * src.R + coef * dst.R);
        int G = (int)((1f - coef) * src.G + coef * dst.G);
        int B = (int)((1f - coef) * src.B + coef * dst.B);
        return Color.FromArgb(255, R, G, B);
    }

}
