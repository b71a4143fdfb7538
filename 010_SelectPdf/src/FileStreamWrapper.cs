/*
 * Serves reads at absolute positions from an open FileStream, seeking only when the stream is not
 * already there, so consecutive reads continue without extra seeks.
 */
using System.IO;

sealed class FileStreamWrapper
    : IPositionSource
{
    private readonly FileStream stream;

    private readonly long length;


    public FileStreamWrapper(FileStream stream)
    {
        this.stream = stream;
        // Length is captured once here, so later growth of the file is not seen by the checks
        // below.
        this.length = stream.Length;
    }

    public int ReadByteAt(long position)
    {
        // Only positions past the length return -1 here; a position equal to the length still
        // reaches the stream read.
        if (position > this.length)
        {
            return -1;
        }
        if (this.stream.Position != position)
        {
            StreamHelper.Seek(this.stream, position);
        }
        return this.stream.ReadByte();
    }

    public int ReadAt(long position, byte[] buffer, int offset, int count)
    {
        if (position > this.length)
        {
            return -1;
        }
        if (this.stream.Position != position)
        {
            StreamHelper.Seek(this.stream, position);
        }
        return StreamHelper.Read(this.stream, buffer, offset, count);
    }

    public long GetLength()
    {
        return this.length;
    }

    public void Close()
    {
        this.stream.Dispose();
    }
}
