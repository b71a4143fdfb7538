/*
 * Wraps another IStreamWriter, and every call locks on this instance. WriteBytes and WriteOffset
 * forward straight to the wrapped writer and empty the internal buffer. AppendBytes and WriteRange
 * fill the caller's array from the internal buffer, handing that buffer to the wrapped writer's
 * WriteRange whenever it runs out.
 */
using System;

internal sealed class BufferedWriter : IStreamWriter
{
    private IStreamWriter _pdfStreamReader;

    private byte[] _byteBuffer;

    private int _bufferPos;

    internal BufferedWriter(IStreamWriter streamReader, int bufferSize)
    {
        if (streamReader == null)
        {
            throw new ArgumentNullException("streamReader");
        }

        if (bufferSize < 2)
        {
            throw new ArgumentException("bufferSize");
        }

        _pdfStreamReader = streamReader;
        _byteBuffer = new byte[bufferSize];
    }

    public void WriteBytes(byte[] buffer)
    {
        lock (this)
        {
            // Setting the position to 0 makes the next copy refill before it takes any byte.
            _bufferPos = 0;
            _pdfStreamReader.WriteBytes(buffer);
        }
    }

    public void WriteOffset(long offset)
    {
        lock (this)
        {
            _bufferPos = 0;
            _pdfStreamReader.WriteOffset(offset);
        }
    }

    public void AppendBytes(byte[] buffer)
    {
        CopyFromBuffer(buffer, 0, buffer.Length);
    }

    public void WriteRange(byte[] buffer, int offset, int length)
    {
        CopyFromBuffer(buffer, offset, length);
    }

    private void CopyFromBuffer(byte[] buffer, int offset, int length)
    {
        lock (this)
        {
            for (int i = 0; i < length; i++)
            {
                if (_bufferPos < 1)
                {
                    _pdfStreamReader.WriteRange(_byteBuffer, 0, _byteBuffer.Length);
                    _bufferPos = _byteBuffer.Length;
                }
                // Bytes are taken from the end of the internal buffer: with size 4 and an empty
                // buffer, a 2-byte request refills, takes _byteBuffer[3] and then [2], and leaves
                // _bufferPos at 2.
                buffer[offset + i] = _byteBuffer[--_bufferPos];
            }
        }
    }
}
