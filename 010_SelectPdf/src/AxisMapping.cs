/// <summary>
/// Holds a linear mapping for each axis, where a value maps to offset plus slope times value, along
/// with a BrushStyle built from a color and weight, and an integer level. For example, offsetX 10
/// and slopeX 2 map 5 to 20. GetOutline and GetScale return the brush and the weight from the
/// BrushStyle.
/// </summary>
internal sealed class AxisMapping
{
    protected internal BrushStyle scaler;

    protected internal float offsetX;

    protected internal float slopeX;

    protected internal float offsetY;

    protected internal float slopeY;

    protected internal int level;

    public AxisMapping(ColorValue2 color, float weight, float aOffsetX, float aSlopeX, float aOffsetY, float aSlopeY, int aLevel)
    {
        scaler = new BrushStyle(color, weight);
        offsetX = aOffsetX;
        slopeX = aSlopeX;
        offsetY = aOffsetY;
        slopeY = aSlopeY;
        level = aLevel;
    }

    public ColorValue2 GetOutline()
    {
        return this.scaler.GetBrush();
    }

    public float GetScale()
    {
        return this.scaler.GetWeight();
    }

    public float MapX(float value)
    {
        return this.offsetX + this.slopeX * value;
    }

    public float MapY(float value)
    {
        return this.offsetY + this.slopeY * value;
    }

    public float GetSlopeY()
    {
        return this.slopeY;
    }

    public int GetLevel()
    {
        return this.level;
    }
}
