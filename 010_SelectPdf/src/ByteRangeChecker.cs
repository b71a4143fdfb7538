/// <summary>
/// Returns true only for byte values 1 and 2; every other value gives false.
/// </summary>
abstract class ByteRangeChecker
{
    public static bool IsSmallValue(byte value)
    {
        if (value < 1)
        {
            return false;
        }

        return value <= 2;
    }
}
