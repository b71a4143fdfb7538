/*
 * Writes integers most significant byte first and strings as ISO-8859-1 bytes into a fixed-size
 * array, with pos marking where the next write lands.
 */
using System;
using System.Text;

internal sealed class BigEndianWriter
{
    private readonly Encoding enc = Encoding.GetEncoding("ISO-8859-1");
    private byte[] buffer;
    private int pos;

    public BigEndianWriter(int capacity)
    {
        this.buffer = new byte[capacity];
    }

    /// <summary>
    /// Returns the whole array, including unwritten bytes past Position.
    /// </summary>
    public byte[] GetBuffer()
    {
        return this.buffer;
    }

    public int Position()
    {
        return this.pos;
    }

    public void Write(short val)
    {
        byte[] bytes = BitConverter.GetBytes(val);
        // BitConverter gives host byte order; reversing it on a little-endian host puts the high
        // byte first, so 0x1234 is stored as 12 34.
        Array.Reverse(bytes);
        this.Put(bytes);
    }

    public void Write(ushort val)
    {
        byte[] bytes = BitConverter.GetBytes(val);
        Array.Reverse(bytes);
        this.Put(bytes);
    }

    public void Write(int val)
    {
        byte[] bytes = BitConverter.GetBytes(val);
        Array.Reverse(bytes);
        this.Put(bytes);
    }

    public void Write(uint val)
    {
        byte[] bytes = BitConverter.GetBytes(val);
        Array.Reverse(bytes);
        this.Put(bytes);
    }

    public void Write(string val)
    {
        if (val == null)
        {
            throw new ArgumentNullException("val");
        }
        byte[] bytes = this.enc.GetBytes(val);
        this.Put(bytes);
    }

    public void Write(byte[] val)
    {
        this.Put(val);
    }

    private void Put(byte[] val)
    {
        if (val == null)
        {
            throw new ArgumentNullException("val");
        }
        // The buffer never grows: a write past its capacity makes Array.Copy throw, and pos is
        // left unchanged.
        Array.Copy(val, 0, this.buffer, this.pos, val.Length);
        this.pos += val.Length;
    }
}
