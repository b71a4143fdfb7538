/*
 * Wraps JBIG2 image data, from a URI or a byte array, as an Entry2 of JBIG2 format with a stored
 * buffer size. Its static helpers parse JBIG2 content and return the page count.
 */
using System;

internal sealed class Jbig2Stream : Entry2
{
    private int bufferSize;

    protected internal Jbig2Stream(Uri uri, int bufferSize)
        : base(uri, ImageFormat.JBIG2)
    {
        this.bufferSize = bufferSize;
    }

    protected internal Jbig2Stream(byte[] data, int bufferSize)
        : base(data, ImageFormat.JBIG2)
    {
        this.bufferSize = bufferSize;
    }

    public int GetBufferSize()
    {
        return bufferSize;
    }

    public static int DecodeBytes(byte[] data)
    {
        ContentEncoder encoder = new ContentEncoder();
        // The bytes pass through ContentEncoder.Process first, so the parser reads that output
        // rather than the raw array.
        return DecodeStream(new ByteStreamReader(encoder.Process(data)));
    }

    public static int DecodeStream(ByteStreamReader reader)
    {
        try
        {
            Jbig2Parser parser = new Jbig2Parser(reader);
            parser.Parse();
            return parser.GetPageCount();
        }
        catch (Exception ex)
        {
            // Any failure while parsing or counting pages is rethrown as a LoadException that
            // keeps the original exception as its cause.
            throw new LoadException(StringTable.GetString(-1702967897), ex);
        }
    }

    public override bool IsSeekable()
    {
        // Always logs a warning, then reports the stream as not seekable.
        LogFactory.GetLogger(typeof(Entry2)).Warn(StringTable.GetString(-1702967998));
        return false;
    }
}
