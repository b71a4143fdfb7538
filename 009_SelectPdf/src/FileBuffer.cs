/*
 * Groups Width, Height, Depth and IsCompressed with private stream, offset, row and buffer state;
 * the constructor sets nothing, so only matrix starts non-default.
 */
using System.IO;

internal sealed class FileBuffer
{
    internal int Width;
    internal int Height;
    internal int Depth;
    internal bool IsCompressed;
    private int headerSize;
    private FileStream stream;
    private int dataOffset;
    private int rowSize;
    private int bufferStart;
    private int bufferLength;
    private byte[] buffer;
    private IntMatrix matrix = new IntMatrix();

    public FileBuffer()
    {
    }
}
