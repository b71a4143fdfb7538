/*
 * Computes the CRC from a lookup table one byte at a time, feeding the register's most significant
 * byte into the index and shifting left by eight. GetState and SetCrc let a caller save and
 * restore the raw register between runs.
 */
using System.Configuration.Provider;

/// <summary>
/// An implementation of a 32 bit CRC.
/// <pre>
/// Initial value     0xFFFFFFFF
/// Final XOR value   0xFFFFFFFF
/// </pre>
/// The final crc value is inverted.
/// </summary>
internal sealed class Crc32Calculator
{
    public static readonly int[] CrcTable;

    internal int crc;

    public Crc32Calculator()
    {
        Reset();
    }

    /// <summary>
    /// Initialise the CRC calculator ready to accept bytes to be processed.
    /// </summary>
    internal void Reset()
    {
        crc = -1;
    }

    /// <summary>
    /// Get the current CRC value as an int.
    /// </summary>
    /// <returns></returns>
    internal int GetCrc()
    {
        // invert the bits in the value
        return ~crc;
    }

    /// <summary>
    /// Get the current cached CRC value (without the inversion).
    /// </summary>
    internal int GetState()
    {
        return crc;
    }

    internal void SetCrc(int value)
    {
        crc = value;
    }

    /// <summary>
    /// Update the CRC Calculator based on the passed in value.
    /// </summary>
    /// <param name="value"></param>
    internal void UpdateCrc(int value)
    {
        int index;
        // The arithmetic shift leaves copies of the sign bit above the top byte, so for a byte
        // value the index is negative whenever the register is. Adding 256 brings it back into
        // 0..255: with the register at -1 and value 0x41, -1 ^ 0x41 = -66, and -66 + 256 = 190,
        // which is 0xBE.
        index = crc >> 24 ^ value;
        if (index < 0) index = 256 + index;

        crc = crc << 8 ^ CrcTable[index];
    }
}
