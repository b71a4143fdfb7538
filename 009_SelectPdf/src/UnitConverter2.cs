/// <summary>
/// Forwards a value and a MeasureUnit to DrawingHelpers, ConvertFromPoints to ToPixels and
/// ConvertToPoints to FromPixels, adding no arithmetic of its own.
/// </summary>
internal sealed class UnitConverter2
{
    public static float ConvertFromPoints(float value, MeasureUnit unit)
    {
        return DrawingHelpers.ToPixels(value, unit);
    }

    public static float ConvertToPoints(float value, MeasureUnit unit)
    {
        return DrawingHelpers.FromPixels(value, unit);
    }
}
