/// <summary>
/// Splits value into four 4-bit groups from low to high, maps each group through nibbleTable, and
/// places the results in reverse group order in a 16-bit result.
/// </summary>
internal sealed class NibblePacker {
    private static readonly byte[] nibbleTable;
    public static int[] IndexCache;
    public static short PackNibbles(int value) {
        int high = nibbleTable[value & 15] << 12;
        int packed = high | nibbleTable[value >> 4 & 15] << 8;
        return (short)(packed | nibbleTable[value >> 8 & 15] << 4 | nibbleTable[value >> 12]);
    }
}
