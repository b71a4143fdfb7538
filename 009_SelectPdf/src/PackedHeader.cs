/*
 * Holds seventeen numeric header fields, all starting at zero, each behind its own get and set
 * pair with no link between fields. Sizes differ: status, mode, priority, level, channel, group,
 * index, region, sequence and revision are 16-bit signed; count, offset, length and capacity are
 * 32-bit; timestamp and position are 64-bit; and code is the one unsigned 16-bit field. No setter
 * checks a range, so negative counts, offsets or lengths are stored as given.
 */
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Drawing.Text;

internal sealed class PackedHeader
{
    private short status;

    private short mode;

    private short priority;

    private short level;

    private short channel;

    private short group;

    private short index;

    private int count;

    private int offset;

    private int length;

    private int capacity;

    /// <summary>
    /// 64-bit, so a value past int range such as 5,000,000,000 is kept whole, and an int from a
    /// caller widens to it implicitly.
    /// </summary>
    private long timestamp;

    private long position;

    /// <summary>
    /// Range is 0 to 65535; a caller holding the short value -1 must cast, and the unchecked cast
    /// stores 65535.
    /// </summary>
    private ushort code;

    private short region;

    private short sequence;

    private short revision;

    public long GetTimestamp()
    {
        return timestamp;
    }

    /// <summary>
    /// The equality test only skips storing a value that is already there; no event or flag
    /// follows, so the effect equals a plain assignment, and every setter below works the same way.
    /// </summary>
    public void SetTimestamp(long value)
    {
        if (timestamp != value)
        {
            timestamp = value;
        }
    }

    public long GetPosition()
    {
        return position;
    }

    public void SetPosition(long value)
    {
        if (position != value)
        {
            position = value;
        }
    }

    public int GetCount()
    {
        return count;
    }

    /// <summary>
    /// Zero and negative values are accepted, and nothing here ties count to offset, length or
    /// capacity, so callers must keep any relation between them.
    /// </summary>
    public void SetCount(int value)
    {
        if (count != value)
        {
            count = value;
        }
    }

    public int GetOffset()
    {
        return offset;
    }

    public void SetOffset(int value)
    {
        if (offset != value)
        {
            offset = value;
        }
    }

    public int GetLength()
    {
        return length;
    }

    public void SetLength(int value)
    {
        if (length != value)
        {
            length = value;
        }
    }

    public int GetCapacity()
    {
        return capacity;
    }

    public void SetCapacity(int value)
    {
        if (capacity != value)
        {
            capacity = value;
        }
    }

    public short GetStatus()
    {
        return status;
    }

    /// <summary>
    /// The parameter is short, so callers holding an int must cast; an unchecked cast of 40000
    /// wraps to -25536.
    /// </summary>
    public void SetStatus(short value)
    {
        if (status != value)
        {
            status = value;
        }
    }

    public short GetPriority()
    {
        return priority;
    }

    public void SetPriority(short value)
    {
        if (priority != value)
        {
            priority = value;
        }
    }

    public short GetLevel()
    {
        return level;
    }

    public void SetLevel(short value)
    {
        if (level != value)
        {
            level = value;
        }
    }

    public short GetIndex()
    {
        return index;
    }

    public void SetIndex(short value)
    {
        if (index != value)
        {
            index = value;
        }
    }

    public short GetChannel()
    {
        return channel;
    }

    public void SetChannel(short value)
    {
        if (channel != value)
        {
            channel = value;
        }
    }

    public short GetGroup()
    {
        return group;
    }

    public void SetGroup(short value)
    {
        if (group != value)
        {
            group = value;
        }
    }

    public short GetMode()
    {
        return mode;
    }

    public void SetMode(short value)
    {
        if (mode != value)
        {
            mode = value;
        }
    }

    public ushort GetCode()
    {
        return code;
    }

    public void SetCode(ushort value)
    {
        if (code != value)
        {
            code = value;
        }
    }

    public short GetRegion()
    {
        return region;
    }

    public void SetRegion(short value)
    {
        if (region != value)
        {
            region = value;
        }
    }

    public short GetSequence()
    {
        return sequence;
    }

    public void SetSequence(short value)
    {
        if (sequence != value)
        {
            sequence = value;
        }
    }

    public short GetRevision()
    {
        return revision;
    }

    public void SetRevision(short value)
    {
        if (revision != value)
        {
            revision = value;
        }
    }
}
