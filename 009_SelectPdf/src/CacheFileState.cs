/*
 * Groups private state for one cached file: a FileStream, a position, block size and count, and a
 * byte buffer with its length. Of these, the constructor only creates the IntMatrix; every other
 * field keeps its default value.
 */
using System.Runtime.CompilerServices;
using System.IO;

internal sealed class CacheFileState
{
    private int position;

    private FileStream stream;

    private int blockSize;

    private int blockCount;

    private int bufferLength;

    private byte[] buffer;

    private IntMatrix matrix = new IntMatrix();

    public CacheFileState()
    {
    }
}
