/*
 * Holds a byte sequence, read either to the end of a stream or from a single value, and writes it
 * out through ByteWriter2.hdv.
 */
using System.IO;

internal sealed class RawTagValue : ExtensionBase
{
    private readonly byte[] buffer;

    public RawTagValue(ByteSource stream)
    {
        int ch;
        var output = new MemoryStream();
        // Copies bytes until ReadByte returns a negative value, so an already exhausted source
        // gives an empty buffer.
        for (; (ch = stream.ReadByte()) >= 0; )
        {
            output.WriteByte(((byte)ch));
        }
        this.buffer = output.ToArray();
    }

    public RawTagValue(int b)
    {
        // Only the low 8 bits are kept, so 300 stores 44.
        this.buffer = new byte[] { ((byte)b) };
    }

    /// <summary>
    /// Returns a copy, so callers cannot change the stored bytes; WriteTo passes the buffer itself.
    /// </summary>
    public byte[] GetBytes() 
    {
        var by = (byte[])this.buffer.Clone();
        
        return by;
    }

    public override void WriteTo(ByteWriter2 writer)
    {
        writer.hdv((KeyMaterial)12, this.buffer, true);
    }
}
