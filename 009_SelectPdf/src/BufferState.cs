/*
 * Mutable state made of a position, a capacity, a uint checksum and a list of PixelRect entries,
 * read and written through getter/setter method pairs that do no validation.
 */
using System.Collections.Generic;

internal sealed class BufferState
{
    private int position;

    private int capacity;

    private uint checksum;

    private List<PixelRect> entries;

    internal BufferState(int initialCapacity)
    {
        SetCapacity(initialCapacity);
        SetPosition(0);
        // The checksum is seeded with 1, not 0.
        SetChecksum(1u);
        SetEntries(new List<PixelRect>());
    }

    internal int Position()
    {
        return position;
    }

    internal void SetPosition(int value)
    {
        position = value;
    }

    internal int Capacity()
    {
        return capacity;
    }

    internal void SetCapacity(int value)
    {
        capacity = value;
    }

    internal uint Checksum()
    {
        return checksum;
    }

    internal void SetChecksum(uint value)
    {
        checksum = value;
    }

    internal List<PixelRect> Entries()
    {
        return entries;
    }

    /// <summary>
    /// Swaps in the given list reference without copying it or clearing the previous list.
    /// </summary>
    internal void SetEntries(List<PixelRect> value)
    {
        entries = value;
    }
}
