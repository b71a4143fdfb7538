/*
 * Walks a byte array with one position cursor that callers can move, save and restore.
 * PushPosition and PopPosition keep a stack of saved positions, so a caller can read ahead and
 * then return. The bulk reads stop at the end of the array instead of failing.
 */
using System.Collections.Generic;
using System.IO;

internal abstract class BufferReaderBase
{
    private readonly byte[] _bytes;

    private readonly Stack<long> _marker;

    private long _pos;

    public BufferReaderBase(byte[] stream)
    {
        _pos = 0;
        _bytes = stream;
        _marker = new Stack<long>();
    }

    public bool IsAtEnd()
    {
        if (_bytes != null)
        {
            return GetPosition() >= GetLength();
        }
        return true;
    }

    public int GetLength()
    {
        return _bytes.Length;
    }

    public virtual long GetPosition()
    {
        return _pos;
    }

    public virtual void SetPosition(long position)
    {
        _pos = position;
    }

    public virtual void PushPosition()
    {
        _marker.Push(this._pos);
    }

    public virtual void PopPosition()
    {           
        // Popping with nothing saved leaves the position unchanged.
        if (_marker.Count > 0)
        {
            _pos = _marker.Pop();
        }
    }

    public virtual byte ReadByte()
    {
        // No range check is made here, so reading past the end throws from the array index.
        byte b = _bytes[_pos++];
        return b;
    }

    public virtual byte PeekByteAt(int position)
    {
        // The offset is counted from the current position, and the position does not move.
        return _bytes[_pos + position];
    }

    /// <summary>
    /// Read a num of bytes from the current reader. It returns the number of bytes read from the reader.
    /// e.g. your stream contains 77 bytes and you pass a byte[] of 80 the number of bytes read will be 77.
    /// </summary>
    public int ReadBytes(byte[] buffer, int num)
    {
        int bytesRead = 0;
        for (int i = 0; i < num; i++)
        {
            // Stops early at the end of the array: with 3 bytes left and num 5, buffer[0..2] are
            // filled and 3 is returned.
            if (GetPosition() >= GetLength())
            {
                return bytesRead;
            }
            buffer[i] = ReadByte();
            bytesRead++;
        }
        return bytesRead;
    }

    public int ReadBytesReversed(byte[] buffer, int num)
    {
        int bytesRead = 0;
        for (int i = num - 1; i >= 0; i--)
        {
            // Fills from the highest index down: with 2 bytes left and num 4, only buffer[3] and
            // buffer[2] are set and 2 is returned.
            if (GetPosition() >= GetLength())
            {
                return bytesRead;
            }
            buffer[i] = ReadByte();
            bytesRead++;
        }
        return bytesRead;
    }

    public virtual void Seek(long offset, System.IO.SeekOrigin origin)
    {
        switch (origin)
        {
            case SeekOrigin.Begin:
                _pos = offset;
                break;
            case SeekOrigin.Current:
                _pos += offset;
                break;
            case SeekOrigin.End:
                // The offset counts back from the end, so length 10 and offset 2 give position 8.
                // No origin clamps the result.
                _pos = GetLength() - offset;
                break;
        }
    }
}
