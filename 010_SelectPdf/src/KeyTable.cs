/// <summary>
/// Copies each byte of Body into an int, masking so every value lies in 0 to 255.
/// </summary>
internal sealed class KeyTable : Packet
{
    public int[] ToIntArray()
    {
        int[] values = new int[Body.Length];
        for (int index = 0; index != values.Length; index++) {
            values[index] = Body[index] & 0xFF;
        }
        return values;
    }
}
