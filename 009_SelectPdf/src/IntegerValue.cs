/*
 * Integer element built either from a long or from ready raw bytes. Encode prefers the raw bytes
 * and otherwise derives them from the long.
 */
using System;

internal sealed class IntegerValue : EncodedValue
{
    private long value;
    private byte[] rawBytes;
    public IntegerValue(long value) : base(DataKind.Integer)
    {
        this.value = value;
    }

    public IntegerValue(byte[] rawBytes) : base(DataKind.Integer)
    {
        this.rawBytes = rawBytes;
    }
    /// <summary>
    /// Values below 255 take one byte, e.g. 42 gives {42}, and negatives are truncated to their low
    /// byte. Larger values take all eight BitConverter bytes in machine byte order.
    /// </summary>
    private byte[] GetValueBytes()
    {
        if (value < 255L)
        {
            byte[] array = new byte[1];
            array[0] = (byte)value;
            return array;
        }
        return BitConverter.GetBytes(value);
    }

    public byte[] Encode()
    {
        byte[] bytes;
        if (rawBytes == null)
        {
            bytes = GetValueBytes();
        }
        else
        {
            bytes = rawBytes;
        }
        return Encode(bytes);
    }

    internal override void WriteTo(TlvWriter writer)
    {
        writer.WriteBytes(2, rawBytes ?? GetValueBytes());
    }
}
