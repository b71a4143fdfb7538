/// <summary>
/// Packs unsigned integers into byte arrays and reads them back, either big-endian (most
/// significant byte first) or little-endian, at index 0 or at a given offset. It also offers
/// null-aware comparison, hashing and cloning of arrays. The 64-bit forms split the value into two
/// 32-bit halves and reuse the 32-bit helpers. The array forms step the offset by 4 for each
/// element. No method checks bounds, so callers must pass arrays long enough from the offset.
/// </summary>
internal sealed class ByteUtilities
{
    internal static void WriteUInt32BigEndian(uint n, byte[] bs, int off)
    {
        // Example: 0x12345678 at offset 2 stores 0x12, 0x34, 0x56, 0x78 in bs[2] to bs[5].
        bs[off] = ((byte)(n >> 24));
        bs[off + 1] = ((byte)(n >> 16));
        bs[off + 2] = ((byte)(n >> 8));
        bs[off + 3] = ((byte)(n));
    }

    internal static uint ReadUInt32BigEndian(byte[] bs, int off)
    {
        uint n = ((uint)bs[off]) << 24;
        // Pre-increment moves off before each read, so the bytes come from off to off+3, and the
        // caller's variable is unchanged because off is a value parameter.
        n |= (((uint)bs[++off]) << 16);
        n |= (((uint)bs[++off]) << 8);
        n |= ((uint)bs[++off]);
        return n;
    }

    internal static byte[] GetBytesUInt64BigEndian(ulong n)
    {
        byte[] bs = new byte[8];
        WriteUInt64BigEndian(n, bs, 0);
        return bs;
    }

    internal static void WriteUInt32BigEndian(uint n, byte[] bs)
    {
        bs[0] = ((byte)(n >> 24));
        bs[1] = ((byte)(n >> 16));
        bs[2] = ((byte)(n >> 8));
        bs[3] = ((byte)(n));
    }

    internal static void WriteUInt64BigEndian(ulong n, byte[] bs)
    {
        WriteUInt32BigEndian(((uint)(n >> 32)), bs);
        WriteUInt32BigEndian(((uint)(n)), bs, 4);
    }

    internal static void WriteUInt64BigEndian(ulong n, byte[] bs, int off)
    {
        // The high 32 bits go first, at off, and the low 32 bits at off+4, which makes the whole
        // 8-byte result big-endian.
        WriteUInt32BigEndian(((uint)(n >> 32)), bs, off);
        WriteUInt32BigEndian(((uint)(n)), bs, off + 4);
    }

    internal static uint ReadUInt32BigEndian(byte[] bs)
    {
        uint n = ((uint)bs[0]) << 24;
        n |= (((uint)bs[1]) << 16);
        n |= (((uint)bs[2]) << 8);
        n |= ((uint)bs[3]);
        return n;
    }

    internal static byte[] GetBytesUInt32BigEndian(uint n)
    {
        byte[] bs = new byte[4];
        WriteUInt32BigEndian(n, bs, 0);
        return bs;
    }

    internal static void WriteUInt32LittleEndian(uint n, byte[] bs)
    {
        bs[0] = ((byte)(n));
        bs[1] = ((byte)(n >> 8));
        bs[2] = ((byte)(n >> 16));
        bs[3] = ((byte)(n >> 24));
    }

    internal static void WriteUInt32LittleEndian(uint n, byte[] bs, int off)
    {
        bs[off] = ((byte)(n));
        bs[off + 1] = ((byte)(n >> 8));
        bs[off + 2] = ((byte)(n >> 16));
        bs[off + 3] = ((byte)(n >> 24));
    }

    internal static byte[] GetBytesUInt32ArrayLittleEndian(uint[] ns)
    {
        byte[] bs = new byte[4 * ns.Length];
        WriteUInt32ArrayLittleEndian(ns, bs, 0);
        return bs;
    }

    /// <summary>
    /// bs must hold 4 * ns.Length bytes from off; element i lands at off + 4i with its lowest byte
    /// first.
    /// </summary>
    internal static void WriteUInt32ArrayLittleEndian(uint[] ns, byte[] bs, int off)
    {
        var i = 0;
        while (i < ns.Length)
        {
            WriteUInt32LittleEndian(ns[i], bs, off);
            off += 4; i++;
        }
    }

    internal static ushort ReadUInt16LittleEndian(byte[] bs)
    {
        return ((ushort)(bs[0] | (bs[1] << 8)));
    }

    internal static ushort ReadUInt16LittleEndian(byte[] bs, int off)
    {
        // Example: bytes 0x34, 0x12 starting at off give 0x1234, the second byte being read from
        // off+1.
        return ((ushort)((byte)(bs[off]) | ((byte)(bs[++off]) << 8)));
    }

    internal static uint ReadUInt32LittleEndian(byte[] bs)
    {
        return (uint)(bs[0] | (bs[1] << 8) | (bs[2] << 16) | (bs[3] << 24));
    }

    internal static uint ReadUInt32LittleEndian(byte[] bs, int off)
    {
       return (uint)(bs[off] | (bs[++off] << 8) | (bs[++off] << 16) | (bs[++off] << 24));
    }

    internal static void ReadUInt32ArrayLittleEndian(byte[] bs, int off, uint[] ns)
    {
        // Fills the array the caller supplies, so ns.Length sets how many values are read, and bs
        // needs 4 * ns.Length bytes from off.
        for (int i = 0; i < ns.Length; i++)
        {
            ns[i] = ReadUInt32LittleEndian(bs, off);
            off += 4;
        }
    }

    internal static ulong ReadUInt64BigEndian(byte[] bs)
    {
        uint hi = ReadUInt32BigEndian(bs);
        uint lo = ReadUInt32BigEndian(bs, 4);
        return ((ulong)hi << 32) | (ulong)lo;
    }

    internal static ulong ReadUInt64BigEndian(byte[] bs, int off)
    {
        uint hi = ReadUInt32BigEndian(bs, off);
        uint lo = ReadUInt32BigEndian(bs, off + 4);
        return ((ulong)hi << 32) | (ulong)lo;
    }

    public static bool ArraysEqual(byte[] a, byte[] b)
    {
        // The same reference, including both null, counts as equal; one null and one non-null
        // never do.
        if (a == b)
            return true;
        if (a == null || b == null)
            return false;
        return HaveSameContents(a, b);
    }

    private static bool HaveSameContents(byte[] a, byte[] b)
    {
        int i = a.Length;
        // Differing lengths fail at once; otherwise bytes are compared from the last index down to
        // 0, stopping at the first mismatch.
        if (i != b.Length)
            return false;
        while (--i >= 0)
        {
            if (a[i] != b[i])
                return false;
        }
        return true;
    }

    public static int ComputeHash(byte[] data)
    {
        if (data == null)
        {
            return 0;
        }
        int i = data.Length;
        // Seeding with length + 1 makes an empty array hash to 1, unlike null's 0. Example: {1}
        // gives 2 * 257 = 514, then 514 ^ 1 = 515. Equal contents always give equal hashes, in
        // line with ArraysEqual.
        int hc = i + 1;
        while (--i >= 0)
        {
            hc *= 257;
            hc ^= data[i];
        }
        return hc;
    }

    public static byte[] CloneBytes(byte[] data)
    {
        // Array.Clone makes a new array holding the same values, so changing the copy leaves data
        // as it was; null stays null.
        return data == null ? null : (byte[])data.Clone();
    }

    public static int[] CloneInts(int[] data)
    {
        return data == null ? null : (int[])data.Clone();
    }
}
