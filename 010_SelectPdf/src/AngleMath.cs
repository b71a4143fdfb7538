/// <summary>
/// Converts degrees to radians, so 90 gives about 1.5708.
/// </summary>
internal static class AngleMath
{
    public static double ToRadians(double degrees)
    {
        return degrees / 180d * 3.141592653589793;
    }
}
