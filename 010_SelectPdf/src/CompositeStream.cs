/*
 * Joins an array of position-addressed byte sources into one read-only source. Each source becomes
 * a Segment with absolute start and end offsets, and reads map an absolute index into its segment.
 * ReadAt continues into later segments until the request is filled. The last segment found is
 * cached in currentSegment so that nearby reads skip the search.
 */
using System;
using System.IO;

internal sealed class CompositeStream : IPositionSource
{
    private readonly Segment[] segments;
    private Segment currentSegment;
    private readonly long length;

    public CompositeStream(IPositionSource[] streams)
    {
        segments = new Segment[streams.Length];
        long totalLength = 0;
        for (int i = 0; i < streams.Length; i++)
        {
            // Start offsets are running sums of earlier lengths, e.g. lengths 10, 20 and 5 give
            // ranges 0–9, 10–29 and 30–34.
            segments[i] = new Segment(i, streams[i], totalLength);
            totalLength += streams[i].GetLength();
        }

        length = totalLength;
        // An empty array makes this index -1 and throws.
        currentSegment = segments[streams.Length - 1];
        OnSegmentClosed(currentSegment.stream);
    }

    /// <summary>
    /// Offsets below the cached segment rescan from 0; others start at the cached index, since they
    /// cannot lie in an earlier segment. With the cache on 30–34, offset 12 restarts at 0.
    /// </summary>
    protected internal int GetSegmentIndex(long offset)
    {
        if (offset < currentSegment.startOffset)
        {
            return 0;
        }

        return currentSegment.index;
    }

    private Segment FindSegment(long offset)
    {
        // Negative offsets also match no segment, so reads at them return -1.
        if (offset >= length)
        {
            return null;
        }

        if (offset >= currentSegment.startOffset && offset <= currentSegment.endOffset)
        {
            return currentSegment;
        }

        // OnSegmentOpened gets the segment being left and OnSegmentClosed the one being entered;
        // both hooks are empty.
        OnSegmentOpened(currentSegment.stream);
        for (int i = GetSegmentIndex(offset); i < segments.Length; i++)
        {
            if (offset >= segments[i].startOffset && offset <= segments[i].endOffset)
            {
                currentSegment = segments[i];
                OnSegmentClosed(currentSegment.stream);
                return currentSegment;
            }
        }

        return null;
    }

    protected internal void OnSegmentOpened(IPositionSource stream)
    {
    }

    protected internal void OnSegmentClosed(IPositionSource stream)
    {
    }

    public int ReadByteAt(long index)
    {
        Segment segment = FindSegment(index);
        if (segment == null)
        {
            return -1;
        }

        return segment.stream.ReadByteAt(segment.ftg(index));
    }

    /// <summary>
    /// Here length is the parameter, not the field. Returns the number of bytes copied, or -1 when
    /// none were copied, including a zero-length request.
    /// </summary>
    public int ReadAt(long index, byte[] destinationArray, int destinationIndex, int length)
    {
        Segment segment = FindSegment(index);
        if (segment == null)
        {
            return -1;
        }

        long position = segment.ftg(index);
        int remaining = length;
        while (remaining > 0)
        {
            if (segment == null || position > segment.stream.GetLength())
            {
                break;
            }

            int read = segment.stream.ReadAt(position, destinationArray, destinationIndex, remaining);
            if (read == -1)
            {
                break;
            }

            destinationIndex += read;
            index += read;
            remaining -= read;
            // Later segments are read from 0. Reading 8 bytes at 25 takes bytes 15–19 of the
            // second source (if it returns all five), then bytes 0–2 of the third.
            position = 0L;
            segment = FindSegment(index);
        }

        if (remaining != length)
        {
            return length - remaining;
        }

        return -1;
    }

    public long GetLength()
    {
        return length;
    }

    public void Close()
    {
        // Keeps the first IOException to rethrow after every source has had a close attempt; later
        // failures go to the LogFactory logger.
        IOException ex = null;
        Segment[] array = segments;
        foreach (Segment segment in array)
        {
            try
            {
                segment.stream.Close();
            }
            catch (IOException ex2)
            {
                if (ex == null)
                {
                    ex = ex2;
                    continue;
                }

                LogFactory.pee(typeof(CompositeStream)).hgh("Failed to close the stream.", ex2);
            }
            catch (Exception ex3)
            {
                LogFactory.pee(typeof(CompositeStream)).hgh("Failed to close the stream.", ex3);
            }
        }

        if (ex != null)
        {
            throw ex;
        }
    }

    private sealed class Segment
    {
        internal readonly IPositionSource stream;
        internal readonly long startOffset;
        internal readonly long endOffset;
        internal readonly int index;

        public Segment(int index, IPositionSource stream, long start)
        {
            this.index = index;
            this.stream = stream;
            startOffset = start;
            // A zero-length source ends one below its start, so no offset maps to it.
            endOffset = start + stream.GetLength() - 1;
        }
    }
}
