/// <summary>
/// Reports whether an integer equals either of two fixed marker values.
/// </summary>
internal abstract class MarkerValidator
{
    public static bool IsMarkerValue(int value)
    {
        return value == 255 || value == 22016;
    }
}
