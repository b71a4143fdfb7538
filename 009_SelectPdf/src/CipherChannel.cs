/*
 * Byte transformer whose key changes after every byte, so each output depends on all earlier
 * input. Subclasses implement Process and read from the source reader; Transform must be fed bytes
 * strictly in stream order.
 */
using System;

/// <summary>
/// Transforms bytes with a rolling key.
/// </summary>
internal abstract class CipherChannel
{
    private readonly int index;
    private readonly TokenReader source;
    /// <summary>
    /// Starts at the seed and is rewritten by every Transform call.
    /// </summary>
    private ushort key;

    /// <summary>
    /// Processes the source.
    /// </summary>
    public abstract void Process();

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="reader">The source <see cref="TokenReader"/>.</param>
    /// <param name="initSeed">
    /// Initial seed value.
    /// </param>
    /// <param name="keyIndex">
    /// Index value kept by this object.
    /// </param>
    public CipherChannel(TokenReader reader, ushort initSeed, int keyIndex)
    {
        source = reader;
        key = initSeed;
        index = keyIndex;
    }

    public int GetIndex() => index;

    protected TokenReader GetSource() => source;

    /// <summary>
    /// Transforms the passed byte.
    /// </summary>
    /// <param name="d"> byte </param>
    /// <returns>transformed byte</returns>
    public byte Transform(byte d)
    {
        // Only the high byte of the key is used. For example, with key 0x0100 and input 0x05, the
        // output is 0x05 XOR 0x01, which is 0x04.
        byte encrypted = (byte)(d ^ (key >> 8));
        // The key is advanced from the incoming byte, not the output, and the product wraps to 16
        // bits. Continuing the example: (5 + 256) * 52845 + 22719 = 13815264, which truncates to
        // 52704 (0xCDE0).
        key = (ushort)((d + key) * 52845 + 22719);
        return encrypted;
    }
}
