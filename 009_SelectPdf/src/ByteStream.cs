/*
 * Removes marked byte ranges from a buffer. RemoveMarkedBytes stores the buffer and calls
 * BuildBlocks, which finds three back-to-back ranges by reading from the buffer itself and adds a
 * fixed range over the last two bytes. Every byte outside all four ranges is then copied to the
 * result. The read helpers share one position field, so BuildBlocks must set it before each range
 * reads.
 */
using System;
using System.Collections.Generic;

internal sealed class ByteStream
{
    private byte[] _streamData;

    private SegmentRange[] _ranges;

    private long _position;

    public void BuildBlocks()
    {
        long sum = 0;

        // Four slots: three ranges located by reading, plus the trailing two-byte range.
        _ranges = new SegmentRange[4];
        for (int i = 0; i < 3; i++)
        {
            // The range reads through this stream, so the position is moved to the range's start
            // first. The next start adds the range's length and CRC value: a range at 0 reporting
            // 100 and 4 puts the next range at 104.
            _position = sum;

            SegmentRange range = new SegmentRange(sum, 6);
            range.Read(this);

            _ranges[i] = range;

            sum += range.GetLength() + range.GetCrc();
        }

        // Always covers the final two bytes of the buffer, whatever the three read ranges contain.
        _ranges[3] = new SegmentRange(_streamData.Length - 2, 2);
    }

    public uint ReadUInt32()
    {
        byte[] byteArray = new byte[4];
        // BitConverter uses the machine's byte order, so the four bytes are not reordered.
        Read(byteArray, byteArray.Length);
        return BitConverter.ToUInt32(byteArray, 0);
    }

    public byte ReadByte()
    {
        // There is no bounds check here. Reading past the end throws IndexOutOfRangeException,
        // which Read turns into false.
        byte value = _streamData[_position];
        _position = _position + 1;
        return value;
    }

    public byte[] RemoveMarkedBytes(byte[] stream)
    {
        _streamData = stream;
        BuildBlocks();

        List<byte> byteList = new List<byte>(stream.Length);
        for (int i = 0; i < _streamData.Length; i++)
        {
            // Each index is tested against all four ranges, in order.
            if (!IsPointExist(i))
            {
                byteList.Add(_streamData[i]);
            }
        }
        return byteList.ToArray();
    }

    private bool Read(byte[] buffer, int length)
    {
        for (int i = 0; i < length; i++)
        {
            try
            {
                buffer[i] = ReadByte();
            }
            catch (IndexOutOfRangeException)
            {
                return false;
            }
        }
        return true;
    }

    private bool IsPointExist(long point)
    {
        foreach (SegmentRange range in _ranges)
        {
            if (range.Contains(point))
                return true;
        }
        return false;
    }
}
