/*
 * Reads three bytes, discards the first, and combines the other two, high byte first, into a
 * signed 16-bit value that is returned boxed.
 */
using Microsoft.Extensions.Logging;

/// <summary>
/// Reads a big-endian 16-bit value
/// </summary>
internal sealed class ShortValueReader : ConverterBase2
{
    // Methods

    /// <summary>
    /// Skips one byte and reads a 16-bit value from the stream
    /// </summary>
    /// <param name="b">Stream to read</param>
    /// <returns>value read</returns>
    public override object Read(ValueReader2 b)
    {
        ValueReader2 stream = b;

        stream.ReadByte();

        byte byte0 = stream.ReadByte();

        byte byte1 = stream.ReadByte();

        // Example: bytes 0x12 and 0x34 give 4660, and 0xFF and 0xFE give -2 after the cast to
        // short.
        object result = (short)(byte0 << 8 | byte1);

        return result;
    }
}
