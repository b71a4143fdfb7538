/*
 * Write-only stream that passes data through an inner stream into a private MemoryStream, keeping
 * a running CRC-32 and byte count of the data written in. The inner stream is either a
 * best-compression TransformStream or whatever a ZipArchive.StreamFilter wraps around the
 * MemoryStream. Read, Seek, SetLength and setting Position all throw. CloseAndGetBuffer must come
 * last: it closes the inner stream and hands back the MemoryStream.
 */
using System;
using System.Diagnostics;
using System.IO;

internal sealed class ChecksumStream : Stream
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Stream innerStream;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private uint checksum;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private long byteCount;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private MemoryStream output = new MemoryStream();

    private ChecksumStream()
    {
        // The private constructor uses the built-in compressor; the public one lets the caller
        // choose the wrapping stream.
        innerStream = CreateCompressor(output);
    }

    public ChecksumStream(ZipArchive.StreamFilter filter)
    {
        innerStream = filter(output);
    }

    public override bool CanRead
    {
        get
        {
            return innerStream.CanRead;
        }
    }

    public override bool CanSeek
    {
        get
        {
            return innerStream.CanSeek;
        }
    }

    public override bool CanWrite
    {
        get
        {
            return innerStream.CanWrite;
        }
    }

    public override long Length
    {
        get
        {
            return innerStream.Length;
        }
    }

    public override long Position
    {
        get
        {
            return innerStream.Position;
        }
        set
        {
            throw new Exception("Operation not supported");
        }
    }

    public Stream CloseAndGetBuffer()
    {
        // Closing first lets the inner stream write any data it still holds into output before the
        // MemoryStream is returned.
        innerStream.Close();
        return output;
    }

    public uint GetChecksum()
    {
        return checksum;
    }

    public long GetByteCount()
    {
        return byteCount;
    }

    private Stream CreateCompressor(Stream target)
    {
        return new TransformStream(CompressionLevel3.BestCompression, target);
    }

    public override void Flush()
    {
        innerStream.Flush();
    }

    public override int Read(byte[] buffer, int offset, int count)
    {
        throw new Exception("Operation not supported");
    }

    public override long Seek(long offset, SeekOrigin origin)
    {
        throw new Exception("Operation not supported");
    }

    public override void SetLength(long value)
    {
        throw new Exception("Operation not supported");
    }

    public override void Write(byte[] buffer, int offset, int count)
    {
        innerStream.Write(buffer, offset, count);
        // The checksum and count cover the bytes passed in, not what the inner stream writes. The
        // previous checksum is passed in so that each call continues the same CRC.
        checksum = Crc32.ComputeCrc(buffer, offset, count, checksum);
        byteCount += count;
    }
}
