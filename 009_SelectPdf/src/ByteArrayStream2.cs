/// <summary>
/// Reads bytes sequentially from an in-memory array, advancing a single position on every read.
/// </summary>
internal sealed class ByteArrayStream2 : BinaryDataReader
{
    private readonly byte[] data;
    private int position;

    internal ByteArrayStream2(byte[] data)
    {
        this.data = data;
        this.position = 0;
    }

    internal override long Position
    {
        get { return (long)this.position; }
    }

    /// <summary>
    /// No bounds check: reading past the end throws from the array index.
    /// </summary>
    internal override byte ReadByte()
    {
        return this.data[this.position++];
    }

    internal override byte[] ReadBytes(int nCount)
    {
        byte[] numArray = new byte[nCount];
        int index1 = 0;
        int num = this.position;
        while (num < this.position + nCount)
        {
            numArray[index1] = this.data[num];
            ++index1;
            ++num;
        }
        this.position += nCount;
        return numArray;
    }

    internal override void ReadInto(byte[] nBuffer, int nOffset, int nCount)
    {
        int index = nOffset;
        int source = this.position;
        while (source < this.position + nCount)
        {
            nBuffer[index] = this.data[source];
            ++index;
            ++source;
        }
        this.position += nCount;
    }

    /// <summary>
    /// Moves relative to the current position without limits, unlike TrySeek.
    /// </summary>
    internal override void Seek(long nOffset)
    {
        this.position += (int)nOffset;
    }

    /// <summary>
    /// Relative seek clamped at the end: with 10 bytes at position 8, TrySeek(5) reaches 13, so
    /// position becomes 10 and false is returned. Moving before the start is not caught.
    /// </summary>
    internal override bool TrySeek(long nOffset)
    {
        this.position += (int)nOffset;
        if (this.position <= this.data.Length)
            return true;
        this.position = this.data.Length;
        return false;
    }
}
