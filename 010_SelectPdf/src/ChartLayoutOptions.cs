/*
 * Stores drawing metrics, most of them converted on entry by ScaleFactor, which SetReferenceHeight
 * sets to 1000 divided by the given height. Conversion happens only when a value is set, so
 * SetReferenceHeight must come before the scaled setters; changing it later leaves stored values
 * untouched. The field initializer defaults are unscaled. The array getters return the arrays
 * themselves, so changes made through them alter this instance.
 */
#pragma warning disable

public sealed class ChartLayoutOptions
{
    private int referenceHeight = 1000;

    private int baseOffset;

    private int[] levels;

    /// <summary>
    /// Writing this field directly skips updating referenceHeight.
    /// </summary>
    protected internal float ScaleFactor = 1f;

    private int upperLimit = 800;

    private int lowerLimit = -200;

    private int midLimit = 700;

    private int delta;

    private float opacity;

    /// <summary>
    /// Holds the corners x1, y1, x2 and y2. SetPoints stores them as given, and SetScaledPoints
    /// passes each through ScaleFactor.
    /// </summary>
    private int[] points = new int[4] { -50, -200, 1000, 900 };

    private int radius;

    private int width;

    private int height;

    private int depth;

    private int margin;

    private int inset;

    private int baseline = -100;

    private int spacing = 50;

    private int stride;

    private int bias;

    private int step;

    private int shift;

    private int rate;

    private int range;

    private int tolerance = 80;

    private int mode;

    private bool enabled;

    /// <summary>
    /// For a value of 2048, ScaleFactor is 1000/2048 = 0.48828125. A value of 0 gives float
    /// infinity rather than an exception.
    /// </summary>
    protected internal void SetReferenceHeight(int value)
    {
        referenceHeight = value;
        ScaleFactor = 1000f / (float)value;
    }

    public int GetReferenceHeight()
    {
        return referenceHeight;
    }

    protected internal void SetBaseOffset(int value)
    {
        baseOffset = value;
    }

    public int GetBaseOffset()
    {
        return baseOffset;
    }

    /// <summary>
    /// Stores the caller's array without copying it, so later edits to that array show through
    /// GetLevels.
    /// </summary>
    protected internal void SetLevels(int[] value)
    {
        levels = value;
    }

    public int[] GetLevels()
    {
        return levels;
    }

    /// <summary>
    /// The cast truncates toward zero. With ScaleFactor 0.48828125, 1638 becomes 799.8 and is
    /// stored as 799, and −410 becomes −200.19 and is stored as −200.
    /// </summary>
    protected internal void SetUpperLimit(int value)
    {
        upperLimit = (int)((float)value * ScaleFactor);
    }

    public int GetUpperLimit()
    {
        return upperLimit;
    }

    protected internal void SetLowerLimit(int value)
    {
        lowerLimit = (int)((float)value * ScaleFactor);
    }

    public int GetLowerLimit()
    {
        return lowerLimit;
    }

    protected internal void SetMidLimit(int value)
    {
        midLimit = (int)((float)value * ScaleFactor);
    }

    public int GetMidLimit()
    {
        return midLimit;
    }

    protected internal void SetDelta(int value)
    {
        delta = (int)((float)value * ScaleFactor);
    }

    public int GetDelta()
    {
        return delta;
    }

    /// <summary>
    /// Opacity is kept as given, as are the base offset, spacing, rate, tolerance, mode and enabled
    /// flag.
    /// </summary>
    protected internal void SetOpacity(float value)
    {
        opacity = value;
    }

    public float GetOpacity()
    {
        return opacity;
    }

    protected internal void SetScaledPoints(float x1, float y1, float x2, float y2)
    {
        points[0] = (int)(x1 * ScaleFactor);
        points[1] = (int)(y1 * ScaleFactor);
        points[2] = (int)(x2 * ScaleFactor);
        points[3] = (int)(y2 * ScaleFactor);
    }

    public void SetPoints(int x1, int y1, int x2, int y2)
    {
        points[0] = x1;
        points[1] = y1;
        points[2] = x2;
        points[3] = y2;
    }

    public int[] GetPoints()
    {
        return points;
    }

    protected internal void SetRadius(int value)
    {
        radius = (int)((float)value * ScaleFactor);
    }

    public int GetRadius()
    {
        return radius;
    }

    protected internal void SetWidth(int value)
    {
        width = (int)((float)value * ScaleFactor);
    }

    public int GetWidth()
    {
        return width;
    }

    protected internal void SetHeight(int value)
    {
        height = (int)((float)value * ScaleFactor);
    }

    public int GetHeight()
    {
        return height;
    }

    protected internal void SetDepth(int value)
    {
        depth = (int)((float)value * ScaleFactor);
    }

    public int GetDepth()
    {
        return depth;
    }

    protected internal void SetMargin(int value)
    {
        margin = (int)((float)value * ScaleFactor);
    }

    public int GetMargin()
    {
        return margin;
    }

    protected internal void SetInset(int value)
    {
        inset = (int)((float)value * ScaleFactor);
    }

    public int GetInset()
    {
        return inset;
    }

    protected internal void SetBaseline(int value)
    {
        baseline = (int)((float)value * ScaleFactor);
    }

    /// <summary>
    /// Baseline is scaled on entry but spacing is not. spacing/2 is integer division, so the
    /// defaults give −100 − 25 = −125, and a spacing of 51 also subtracts 25.
    /// </summary>
    public int GetAdjustedBaseline()
    {
        return baseline - spacing / 2;
    }

    protected internal void SetSpacing(int value)
    {
        spacing = value;
    }

    public int GetSpacing()
    {
        return spacing;
    }

    protected internal void SetStride(int value)
    {
        stride = (int)((float)value * ScaleFactor);
    }

    public int GetStride()
    {
        return stride;
    }

    protected internal void SetBias(int value)
    {
        bias = (int)((float)value * ScaleFactor);
    }

    public int GetBias()
    {
        return bias;
    }

    protected internal void SetStep(int value)
    {
        step = (int)((float)value * ScaleFactor);
    }

    public int GetStep()
    {
        return step;
    }

    protected internal void SetShift(int value)
    {
        shift = (int)((float)value * ScaleFactor);
    }

    public int GetShift()
    {
        return shift;
    }

    protected internal void SetRate(int value)
    {
        rate = value;
    }

    public int GetRate()
    {
        return rate;
    }

    protected internal void SetRange(int value)
    {
        range = (int)((float)value * ScaleFactor);
    }

    public int GetRange()
    {
        return range;
    }

    public void SetTolerance(int value)
    {
        tolerance = value;
    }

    public int GetTolerance()
    {
        return tolerance;
    }

    protected internal void SetMode(int value)
    {
        mode = value;
    }

    public int GetMode()
    {
        return mode;
    }

    protected internal void SetEnabled(bool value)
    {
        enabled = value;
    }

    public bool GetEnabled()
    {
        return enabled;
    }
}
