/*
 * Reads a compact glyph outline from the stream. It reads the contour end indices, skips a
 * length-prefixed byte block, expands run-length-coded flag bytes and then rebuilds x and y
 * coordinates from per-point deltas. The width and sign of each delta come from the point's flag
 * bits. The points are then cut into one LayoutSlot array per contour, which Chunks exposes.
 */
using System.Collections.Generic;
using System.IO;

sealed class CoordinateSetDecoder : LayoutItem
{
    /// <summary>
    /// One array per contour, in stream order; it stays null until ReadFrom has run.
    /// </summary>
    private List<LayoutSlot[]> dom;

    internal override IEnumerable<LayoutSlot[]> Chunks
    {
        get { return dom; }
    }

    /// <summary>
    /// Each helper below tests one bit of a point's flag byte; the coordinate loops show what each
    /// bit controls.
    /// </summary>
    private static bool IsLeft(byte[] buffer, int position)
    {
        return BitUtility.TestBit(buffer[position], 1);
    }

    private static bool IsTop(byte[] buffer, int position)
    {
        return BitUtility.TestBit(buffer[position], 2);
    }

    private static bool IsNonOnTag(byte[] buffer, int position)
    {
        return BitUtility.TestBit(buffer[position], 3);
    }

    private static bool IsPositive(byte[] buffer, int position)
    {
        return BitUtility.TestBit(buffer[position], 4);
    }

    private static bool IsEndOfTag(byte[] buffer, int position)
    {
        return BitUtility.TestBit(buffer[position], 5);
    }

    public override void ReadFrom(BinaryPacketReader stream)
    {
        // Each entry is the index of a contour's last point. They must rise strictly, so the last
        // entry fixes the point count.
        ushort[] tag_ends = new ushort[(int)GetDepth()];
        for (int i = 0; i < GetDepth(); i++)
        {
            tag_ends[i] = stream.ReadUInt16();
            if (i > 0 && tag_ends[i] <= tag_ends[i - 1])
            {
                throw new InvalidDataException("Contour end points are not in ascending order.");
            }
        }

        // For example, end indices [2, 5] give 6 points.
        int num_flags = tag_ends[tag_ends.Length - 1] + 1;

        int c;

        // This length-prefixed block sits between the end indices and the flags, so it is read
        // here to bring the stream to the first flag byte.
        ushort l = stream.ReadUInt16();

        byte[] metas = new byte[l];
        for (c = 0; c < l; c++)
        {
            metas[c] = stream.ReadByte();
        }

        byte[] flags = new byte[num_flags];
        for (int i = 0; i < num_flags; i++)
        {
            flags[i] = stream.ReadByte();
            // A repeat flag is followed by a count of how many later points copy it, and ++i skips
            // past those copies. With 6 points and the flag at i=3, a count of 2 fills 4 and 5,
            // while a count of 3 throws because 3+3 >= 6.
            if (IsNonOnTag(flags, i))
            {
                byte flag = flags[i];
                byte repeats = stream.ReadByte();
                if (i + repeats >= num_flags)
                {
                    throw new InvalidDataException("Flag repeat count exceeds the number of points.");
                }
                for (int j = 0; j < repeats; j++)
                {
                    flags[++i] = flag;
                }
            }
        }

        int[] x = new int[num_flags];
        // Each x starts from the previous point's x. IsLeft set means an unsigned byte, negated
        // unless IsPositive is set. IsLeft clear with IsPositive set means no change. Both clear
        // means a signed 16-bit delta. For example, a previous x of 100 with byte 5 and IsPositive
        // clear gives 95.
        for (int i = 0; i < num_flags; i++)
        {
            if (i > 0)
            {
                x[i] = x[i - 1];
            }
            if (IsLeft(flags, i))
            {
                int val = stream.ReadByte();

                if (!IsPositive(flags, i))
                {
                    val = -val;
                }

                x[i] += val;
            }
            else
            {
                if (!IsPositive(flags, i))
                {
                    x[i] += stream.ReadInt16();
                }
            }
        }

        int[] y = new int[num_flags];
        // Same scheme for y, with IsTop choosing byte or 16-bit and IsEndOfTag giving the sign or
        // meaning no change.
        for (int i = 0; i < num_flags; i++)
        {
            if (i > 0)
            {
                y[i] = y[i - 1];
            }
            if (IsTop(flags, i))
            {
                int val = stream.ReadByte();

                if (!IsEndOfTag(flags, i))
                {
                    val = -val;
                }

                y[i] += val;
            }
            else
            {
                if (!IsEndOfTag(flags, i))
                {
                    y[i] += stream.ReadInt16();
                }
            }
        }

        dom = new List<LayoutSlot[]>();
        int k = 0;
        int j2 = 0;
        // The first contour holds points 0 to tag_ends[0], and each later one holds tag_ends[k] -
        // tag_ends[k-1]. With ends [2, 5], both arrays hold 3 points.
        LayoutSlot[] p = new LayoutSlot[tag_ends[0] + 1];
        dom.Add(p);
        for (int i = 0; i < num_flags; i++)
        {
            p[j2++] = new LayoutSlot(x[i], y[i], flags[i]);

            // At a contour's last point, decoding either stops (last contour) or opens the next
            // array and resets j2 to 0.
            if (i == tag_ends[k])
            {
                if (k == tag_ends.Length - 1)
                {
                    return;
                }
                else
                {
                    k++;
                    p = new LayoutSlot[tag_ends[k] - tag_ends[k - 1]];
                    dom.Add(p);
                }
                j2 = 0;
            }
        }
    }
}
