/*
 * Writes big-endian integers, encoded strings and raw bytes into a byte array supplied by the
 * caller, advancing one shared position after each write. The array is never grown or
 * bounds-checked, so a write past its end throws from the array access or from Array.Copy.
 * ReadBytesFrom fills bytes straight from a reader and then advances to the next four-byte
 * boundary.
 */
using System;
using System.IO;
using System.Text;

internal sealed class BinaryBufferWriter
{
    // -------------------------------------------
    // CLASS VARIABLES
    // -------------------------------------------

    private int position;
    private byte[] buffer;
    /// <summary>
    /// Shared by all instances and set once in the static constructor from a decoded encoding name.
    /// </summary>
    private static Encoding encoding;

    // -------------------------------------------
    // CLASS CONSTRUCTORS
    // -------------------------------------------

    static BinaryBufferWriter()
    {
        encoding = Encoding.GetEncoding(StringResolver.Decode(-75627760));
    }

    public BinaryBufferWriter(byte[] buffer)
    {
        if (buffer == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.buffer = buffer;
    }

    // -------------------------------------------
    // GETTERS/SETTERS
    // -------------------------------------------

    public byte[] GetBuffer()
    {
        return buffer;
    }

    private int GetPosition()
    {
        return position;
    }
    private void SetPosition(int value)
    {
        if (position != value)
        {
            position = value;
        }
    }

    // -------------------------------------------
    // CLASS METHODS
    // -------------------------------------------

    // writes a 32-bit integer in big-endian fashion.
    public void WriteInt32(int value)
    {
        byte[] c = GetBuffer();
        int e = GetPosition();
        SetPosition(e + 1);
        // Example: 0x01020304 is stored as 01 02 03 04, most significant byte first.
        c[e] = (byte)((value >> 24) & 0xFF);
        byte[] i = GetBuffer();
        e = GetPosition();
        SetPosition(e + 1);
        i[e] = (byte)((value >> 16) & 0xFF);
        byte[] s = GetBuffer();
        e = GetPosition();
        SetPosition(e + 1);
        s[e] = (byte)((value >> 8) & 0xFF);
        byte[] x = GetBuffer();
        e = GetPosition();
        SetPosition(e + 1);
        x[e] = (byte)(value & 0xFF);
    }

    // writes a 16-bit integer in big-endian fashion.
    public void WriteInt16(int value)
    {
        byte[] c = GetBuffer();
        int e = GetPosition();
        SetPosition(e + 1);
        // Only the low 16 bits are kept, so 0x12345 is stored as 23 45.
        c[e] = (byte)((value >> 8) & 0xFF);
        byte[] i = GetBuffer();
        e = GetPosition();
        SetPosition(e + 1);
        i[e] = (byte)(value & 0xFF);
    }

    // writes a string.
    public void WriteString(string value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // The encoding decides the byte count, and position moves by exactly that count.
        byte[] bytes = encoding.GetBytes(value);
        Array.Copy(bytes, 0, GetBuffer(), GetPosition(), bytes.Length);
        SetPosition(GetPosition() + bytes.Length);
    }

    // write an array of bytes.
    public void WriteBytes(byte[] value)
    {
        if (value == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        Array.Copy(value, 0, GetBuffer(), GetPosition(), value.Length);
        SetPosition(GetPosition() + value.Length);
    }

    public void ReadBytesFrom(BinaryReader reader, int count)
    {
        int total = 0;
        do
        {
            // Reads into the buffer at position plus the bytes already read, so partial reads are
            // joined together.
            int read = reader.Read(GetBuffer(), GetPosition() + total, count - total);
            // A stream that ends before count bytes arrive throws. A count of zero passes after
            // one empty read.
            if (read <= 0 && total < count)
            {
                throw new Exception(StringResolver.Decode(-75894215));
            }
            total += read;
        }
        while (total < count);
        // Position moves by count rounded up to a multiple of four, e.g. 5 becomes 8, and the
        // padding bytes are left unwritten.
        SetPosition(GetPosition() + ((count + 0x3) & (~0x3)));
    }
}
