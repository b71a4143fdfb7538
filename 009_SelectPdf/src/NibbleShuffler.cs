/// <summary>
/// Substitutes each 4-bit group through table and reverses the order of the groups.
/// </summary>
internal sealed class NibbleShuffler
{
    private static readonly byte[] table;
    public static readonly int[] Permutation;

    /// <summary>
    /// For 0x1234 the result is table[4]&lt;&lt;12 | table[3]&lt;&lt;8 | table[2]&lt;&lt;4 |
    /// table[1].
    /// </summary>
    public static short Shuffle(int a)
    {
        return (short)(
            (
                ((table[a & 0xF] << 12) | (table[(a >> 4) & 0xF] << 8))
                | (table[(a >> 8) & 0xF] << 4)
            )
            | table[a >> 12]
        );
    }
}
