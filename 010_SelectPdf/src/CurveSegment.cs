/*
 * Builds CurveSegment values that pair two endpoint values, held in the Dimension2 base, with the
 * angles and y values at the segment's two ends. AngleTerms stores the absolute sine and cosine of
 * x, snapped by Snap, together with y. CreateSegment evaluates AngleTerms over the wzp..wzo range
 * of a Dimension2. ClipSegment first narrows that range to the Interval from fth, returns null
 * when fth does, and collapses to a single point when the narrowed range is empty.
 */
using System;

internal sealed partial class CurveSegment : Dimension2
{
    double startAngle;
    double endAngle;
    double startRadius;
    double endRadius;

    /// <summary>
    /// The base receives the two endpoint values cast to float, with 0 as its third argument. The
    /// angles and radii keep double precision.
    /// </summary>
    public CurveSegment(double startValue, double endValue, double startAngle, double endAngle, double startRadius, double endRadius) : base((float)startValue, (float)endValue, 0)
    {
        this.startAngle = startAngle;
        this.endAngle = endAngle;
        this.startRadius = startRadius;
        this.endRadius = endRadius;
    }

    public double StartAngle()
    {
        return startAngle;
    }

    public double EndAngle()
    {
        return endAngle;
    }

    public double StartRadius()
    {
        return startRadius;
    }

    public double EndRadius()
    {
        return endRadius;
    }

    public static CurveSegment CreateSegment(double x, double y, Dimension2 range)
    {
        CurveSegment.AngleTerms converter = new AngleTerms(x, y);

        return BuildSegment(converter, range.wzp(), range.wzo());
    }

    public static CurveSegment ClipSegment(double x, double y, Dimension2 range, double middleAngleRadians)
    {
        CurveSegment.AngleTerms converter = new AngleTerms(x, y);
        CurveSegment.AngleTerms.Interval inverse = converter.fth(middleAngleRadians);

        if (inverse == null)
        {
            return null;
        }

        // Intersects the requested range with the interval. For example, a range of 0..1 and an
        // interval of 0.5..2 give 0.5..1.
        double actualInAngle = Math.Max(range.wzp(), inverse.ftg());
        double actualOutAngle = Math.Min(range.wzo(), inverse.fti());

        // When the intersection is empty, a degenerate segment is built at actualInAngle, with
        // equal start and end values.
        if (actualOutAngle < actualInAngle)
        {
            double x0 = converter.ftg(actualInAngle);
            double y0 = converter.fti(actualInAngle);
            return new CurveSegment(x0, x0, actualInAngle, actualInAngle, y0, y0);
        }

        return BuildSegment(converter, actualInAngle, actualOutAngle);
    }

    /// <summary>
    /// Calculates the half-width on a specific angle.
    /// </summary>
    /// <param name="bounds">The bounds of the ellipse.</param>
    /// <param name="angleRadians">The angle.</param>
    public static double ComputeOffset(ElementContext bounds, double angleRadians)
    {
        // Weights xxi by |cos| and xxj by |sin| of the angle. At angle 0 this gives xxi*1 + xxj*0
        // = xxi.
        double result = bounds.xxi() * CosineTerm(angleRadians) +
                        bounds.xxj() * SineTerm(angleRadians);

        return result;
    }

    private static CurveSegment BuildSegment(CurveSegment.AngleTerms parameterizableEllipse, double startAngleRadians, double endAngleRadians)
    {
        double actualStartAngle, actualEndAngle;

        // Orders the endpoints by where ftg() falls. Below the range the segment runs start to
        // end, and above it the order is reversed. For a range of 0.2..0.8, a value of 0.1 gives
        // 0.2→0.8 and a value of 0.9 gives 0.8→0.2.
        double middleAngle = parameterizableEllipse.ftg();
        if (middleAngle < startAngleRadians)
        {
            actualStartAngle = startAngleRadians;
            actualEndAngle = endAngleRadians;
        }
        else if (middleAngle > endAngleRadians)
        {
            actualStartAngle = endAngleRadians;
            actualEndAngle = startAngleRadians;
        }
        else
        {
            // When ftg() lies inside the range, the segment starts there and ends at whichever
            // range end gives the larger ftg value.
            actualStartAngle = middleAngle;
            actualEndAngle = parameterizableEllipse.ftg(endAngleRadians) > parameterizableEllipse.ftg(startAngleRadians) ? endAngleRadians : startAngleRadians;
        }

        double startX = parameterizableEllipse.ftg(actualStartAngle);
        double startY = parameterizableEllipse.fti(actualStartAngle);
        double endX = parameterizableEllipse.ftg(actualEndAngle);
        double endY = parameterizableEllipse.fti(actualEndAngle);

        CurveSegment result = new CurveSegment(startX, endX, actualStartAngle, actualEndAngle, startY, endY);

        return result;
    }

    private static double SineTerm(double angle)
    {
        double commonRes = Snap(Math.Abs(Math.Sin(angle)));
        double result = commonRes;
        return result;
    }

    private static double CosineTerm(double angle)
    {
        double commonRes = Snap(Math.Abs(Math.Cos(angle)));
        double result = commonRes;
        return result;
    }

    /// <summary>
    /// Values AlmostEqual to 0 or 1 become exactly 0 or 1, which removes rounding noise from sine
    /// and cosine. Other values pass through unchanged.
    /// </summary>
    private static double Snap(double value)
    {
        if (FloatTolerance.AlmostEqual(value, 0d))
        {
            return 0;
        }

        if (FloatTolerance.AlmostEqual(value, 1d))
        {
            return 1;
        }

        return value;
    }

    private sealed partial class AngleTerms
    {
        double inSin;
        double inCos;
        double inY;

        public AngleTerms(double x, double y)
        {
            // Both trigonometric terms are taken from x only, while y is kept as given.
            inSin = CurveSegment.SineTerm(x);
            inCos = CurveSegment.CosineTerm(x);
            inY = y;
        }
        public sealed partial class Interval
        {
            double outX;
            double outY;

            public Interval(double x, double y)
            {
                outX = x;
                outY = y;
            }
        }
    }
}
