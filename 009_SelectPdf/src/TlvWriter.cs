/*
 * Writes tag-length-value encodings to a wrapped stream. Each write emits a tag, a DER-style
 * length and the raw bytes. WriteValue dispatches objects to their own encoders, which write back
 * through this writer.
 */
using System.IO;

internal class TlvWriter
{
	internal Stream stream;
	internal TlvWriter(Stream stream)
	{
		this.stream = stream;
	}
    private void WriteLen(int n)
    {
        // Lengths up to 127 take one byte. Larger ones write 0x80 plus the byte count, then the
        // bytes big-endian: 300 gives 0x82, 0x01, 0x2C.
        if (n > 0x7f)
        {
            int size = 1;
            uint val = (uint)n;
            while ((val >>= 8) != 0)
                size++;

            stream.WriteByte((byte)(size | 0x80));
            for (int i = (size - 1) * 8; i >= 0; i -= 8)
                stream.WriteByte((byte)(n >> i));
        }
        else
        {
            stream.WriteByte((byte)n);
        }
    }

    internal void WriteBytes(int tag, byte[] b)
    {
        stream.WriteByte((byte)tag);
        WriteLen(b.Length);
        stream.Write(b, 0, b.Length);
    }

    /// <summary>
    /// Writes only the n bytes starting at index i and uses n as the length.
    /// </summary>
    internal void WriteSegment(int tag, byte[] b, int i, int n)
    {
        stream.WriteByte((byte)tag);
        WriteLen(n);
        stream.Write(b, i, n);
    }

    internal void WriteTag(int tagClass, int tagNo)
    {
        // Tag numbers below 31 fit in the low bits of the first byte; otherwise those bits are all
        // set and the number follows in later bytes.
        if (tagNo < 0x1f)
        {
            stream.WriteByte((byte)(tagClass | tagNo));
        }
        else
        {
            stream.WriteByte((byte)(tagClass | 0x1f));
            if (tagNo < 0x80)
            {
                stream.WriteByte((byte)tagNo);
            }
            else
            {
                // Five bytes hold a 32-bit number in 7-bit groups, filled from the end. Every byte
                // before the last sets the high bit as a continuation marker: 200 becomes 0x81,
                // 0x48.
                byte[] tmp = new byte[5];
                int p = tmp.Length;

                tmp[--p] = (byte)(tagNo & 0x7f);
                while (tagNo > 0x7f)
                {
                    tmp[--p] = (byte)((tagNo >>= 7) & 0x7f | 0x80);
                }

                stream.Write(tmp, p, tmp.Length - p);
            }
        }
    }
    internal void WriteTaggedBytes(int tagClass, int tagNo, byte[] b)
    {
        WriteTag(tagClass, tagNo);
        WriteLen(b.Length);
        stream.Write(b, 0, b.Length);
    }
    internal virtual void WriteValue(object obj)
    {
        if (obj == null)
        {
            // Null is written as tag 5 with a zero length, the NULL encoding.
            stream.WriteByte(5);
            stream.WriteByte(0);
            return;
        }
        if (obj is EncodedValue)
        {
            ((EncodedValue)obj).WriteTo(this);
            return;
        }
        // Other encodables are written through the value their GetMetadata returns.
        if (obj is DerEncodableBase)
        {
            ((DerEncodableBase)obj).GetMetadata().WriteTo(this);
            return;
        }
        throw new IOException(StringResolver.Decode(-75932623));
    }
}
