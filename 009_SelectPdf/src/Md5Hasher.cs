/*
 * Computes an MD5 digest as a BlockHasher subclass. Each ProcessBlock call takes one 32-bit
 * little-endian word from the input, and when sixteen words are buffered TransformBlock mixes them
 * into the four chaining values stateA to stateD. ProcessLength puts the message length into the
 * last two words of the final block. WriteFrom finishes the hash through the base class's
 * PadAndFinish, writes the four chaining values as the 16-byte digest and calls Flush, so the
 * instance then starts over on a new message. The copy constructor duplicates all of this state,
 * so a partly hashed message can be finished twice.
 */
using System;

/// <summary>
/// implementation of MD5 as specified in RFC 1321.
/// </summary>
internal sealed class Md5Hasher : BlockHasher
{
    /// <summary>
    /// Chaining values carried from block to block; after the last block their little-endian bytes,
    /// A first, form the digest.
    /// </summary>
    private uint stateA;
    private uint stateB;
    private uint stateC;
    private uint stateD;
    /// <summary>
    /// Number of words already stored for the current block, 0 to 15 between calls; TransformBlock
    /// sets it back to 0.
    /// </summary>
    private int wordOffset;
    /// <summary>
    /// The current 64-byte block as sixteen 32-bit words, filled in order by ProcessBlock.
    /// </summary>
    private uint[] words = new uint[16];

    public Md5Hasher()
    {
        // Sets the starting values, so a new instance is ready without an explicit Flush.
        Flush();
    }

    public Md5Hasher(Md5Hasher a)
        : base(a)
    {
        //copy over the variables
        stateA = a.stateA;
        stateB = a.stateB;
        stateC = a.stateC;
        stateD = a.stateD;
        // The word buffer is copied into this instance's own array, so the clone and the original
        // can continue independently.
        Array.Copy(a.words, 0, words, 0, a.words.Length);
        wordOffset = a.wordOffset;
    }

    /// <summary>
    /// Rotation amounts: ShiftRS is used by round R, and each round cycles through its four amounts
    /// once every four steps.
    /// </summary>
    private static readonly int Shift11 = 7;

    private static readonly int Shift12 = 12;

    private static readonly int Shift13 = 17;

    private static readonly int Shift14 = 22;

    private static readonly int Shift21 = 5;

    private static readonly int Shift22 = 9;

    private static readonly int Shift23 = 14;

    private static readonly int Shift24 = 20;

    private static readonly int Shift31 = 4;

    private static readonly int Shift32 = 11;

    private static readonly int Shift33 = 16;

    private static readonly int Shift34 = 23;

    private static readonly int Shift41 = 6;

    private static readonly int Shift42 = 10;

    private static readonly int Shift43 = 15;

    private static readonly int Shift44 = 21;

    internal override void ProcessBlock(byte[] a, int c)
    {
        // Reads four bytes at offset c as a little-endian word; for example the bytes 01 02 03 04
        // give 0x04030201.
        words[wordOffset++] = ByteUtilities.ReadUInt32LittleEndian(a, c);
        if (wordOffset == 16)
        {
            // A full block of sixteen words is mixed in at once, which also resets wordOffset to
            // 0.
            TransformBlock();
        }
    }

    internal override void ProcessLength(long a)
    {
        // Words 14 and 15 must hold the length. If the buffer already reaches word 15 there is no
        // room, so that word is zeroed and an extra block is processed before the length block.
        if (wordOffset > 14)
        {
            if (wordOffset == 15)
            {
                words[15] = 0;
            }
            TransformBlock();
        }
        // Zeroes the words between the last data word and the length slots; right after a
        // transform this clears words 0 to 13.
        for (int c = wordOffset; c < 14; c++)
        {
            words[c] = 0;
        }
        // Stores the 64-bit value a as low word then high word; for a = 4294967312, word 14 is 16
        // and word 15 is 1. No transform runs here, so this block stays pending in words.
        words[14] = (uint)(a);
        words[15] = (uint)(a >> 32);
    }

    internal override void TransformBlock()
    {
        // Works on local copies, with a, c, e and i in the roles of A, B, C and D. Each step adds
        // a round function, one message word and a constant to one variable, rotates it and adds
        // its neighbour; the roles then shift by one, so every variable is updated four times per
        // round.
        uint a = stateA;
        uint c = stateB;
        uint e = stateC;
        uint i = stateD;

        a = RotateLeft(a + F(c, e, i) + words[0] + (uint)3614090360L, Shift11) + c;
        i = RotateLeft(i + F(a, c, e) + words[1] + (uint)3905402710L, Shift12) + a;
        e = RotateLeft(e + F(i, a, c) + words[2] + (uint)606105819, Shift13) + i;
        c = RotateLeft(c + F(e, i, a) + words[3] + (uint)3250441966L, Shift14) + e;
        a = RotateLeft(a + F(c, e, i) + words[4] + (uint)4118548399L, Shift11) + c;
        i = RotateLeft(i + F(a, c, e) + words[5] + (uint)1200080426, Shift12) + a;
        e = RotateLeft(e + F(i, a, c) + words[6] + (uint)2821735955L, Shift13) + i;
        c = RotateLeft(c + F(e, i, a) + words[7] + (uint)4249261313L, Shift14) + e;
        a = RotateLeft(a + F(c, e, i) + words[8] + (uint)1770035416L, Shift11) + c;
        i = RotateLeft(i + F(a, c, e) + words[9] + (uint)2336552879L, Shift12) + a;
        e = RotateLeft(e + F(i, a, c) + words[10] + (uint)4294925233L, Shift13) + i;
        c = RotateLeft(c + F(e, i, a) + words[11] + (uint)2304563134L, Shift14) + e;
        a = RotateLeft(a + F(c, e, i) + words[12] + (uint)1804603682L, Shift11) + c;
        i = RotateLeft(i + F(a, c, e) + words[13] + (uint)4254626195L, Shift12) + a;
        e = RotateLeft(e + F(i, a, c) + words[14] + (uint)2792965006L, Shift13) + i;
        c = RotateLeft(c + F(e, i, a) + words[15] + (uint)1236535329, Shift14) + e;

        // Round two takes the words in the order (1 + 5k) mod 16, which starts 1, 6, 11, 0.
        a = RotateLeft(a + G(c, e, i) + words[1] + (uint)4129170786L, Shift21) + c;
        i = RotateLeft(i + G(a, c, e) + words[6] + (uint)3225465664L, Shift22) + a;
        e = RotateLeft(e + G(i, a, c) + words[11] + (uint)643717713, Shift23) + i;
        c = RotateLeft(c + G(e, i, a) + words[0] + (uint)3921069994L, Shift24) + e;
        a = RotateLeft(a + G(c, e, i) + words[5] + (uint)3593408605L, Shift21) + c;
        i = RotateLeft(i + G(a, c, e) + words[10] + (uint)38016083, Shift22) + a;
        e = RotateLeft(e + G(i, a, c) + words[15] + (uint)3634488961L, Shift23) + i;
        c = RotateLeft(c + G(e, i, a) + words[4] + (uint)3889429448L, Shift24) + e;
        a = RotateLeft(a + G(c, e, i) + words[9] + (uint)568446438, Shift21) + c;
        i = RotateLeft(i + G(a, c, e) + words[14] + (uint)3275163606L, Shift22) + a;
        e = RotateLeft(e + G(i, a, c) + words[3] + (uint)4107603335L, Shift23) + i;
        c = RotateLeft(c + G(e, i, a) + words[8] + (uint)1163531501, Shift24) + e;
        a = RotateLeft(a + G(c, e, i) + words[13] + (uint)2850285829L, Shift21) + c;
        i = RotateLeft(i + G(a, c, e) + words[2] + (uint)4243563512L, Shift22) + a;
        e = RotateLeft(e + G(i, a, c) + words[7] + (uint)1735328473, Shift23) + i;
        c = RotateLeft(c + G(e, i, a) + words[12] + (uint)2368359562L, Shift24) + e;

        // Round three takes the words in the order (5 + 3k) mod 16, which starts 5, 8, 11, 14, 1.
        a = RotateLeft(a + H(c, e, i) + words[5] + (uint)4294588738L, Shift31) + c;
        i = RotateLeft(i + H(a, c, e) + words[8] + (uint)2272392833L, Shift32) + a;
        e = RotateLeft(e + H(i, a, c) + words[11] + (uint)1839030562, Shift33) + i;
        c = RotateLeft(c + H(e, i, a) + words[14] + (uint)4259657740L, Shift34) + e;
        a = RotateLeft(a + H(c, e, i) + words[1] + (uint)2763975236L, Shift31) + c;
        i = RotateLeft(i + H(a, c, e) + words[4] + (uint)1272893353, Shift32) + a;
        e = RotateLeft(e + H(i, a, c) + words[7] + (uint)4139469664L, Shift33) + i;
        c = RotateLeft(c + H(e, i, a) + words[10] + (uint)3200236656L, Shift34) + e;
        a = RotateLeft(a + H(c, e, i) + words[13] + (uint)681279174, Shift31) + c;
        i = RotateLeft(i + H(a, c, e) + words[0] + (uint)3936430074L, Shift32) + a;
        e = RotateLeft(e + H(i, a, c) + words[3] + (uint)3572445317L, Shift33) + i;
        c = RotateLeft(c + H(e, i, a) + words[6] + (uint)76029189, Shift34) + e;
        a = RotateLeft(a + H(c, e, i) + words[9] + (uint)3654602809L, Shift31) + c;
        i = RotateLeft(i + H(a, c, e) + words[12] + (uint)3873151461L, Shift32) + a;
        e = RotateLeft(e + H(i, a, c) + words[15] + (uint)530742520, Shift33) + i;
        c = RotateLeft(c + H(e, i, a) + words[2] + (uint)3299628645L, Shift34) + e;

        // Round four takes the words in the order 7k mod 16, which starts 0, 7, 14, 5, 12.
        a = RotateLeft(a + I(c, e, i) + words[0] + (uint)4096336452L, Shift41) + c;
        i = RotateLeft(i + I(a, c, e) + words[7] + (uint)1126891415, Shift42) + a;
        e = RotateLeft(e + I(i, a, c) + words[14] + (uint)2878612391L, Shift43) + i;
        c = RotateLeft(c + I(e, i, a) + words[5] + (uint)4237533241L, Shift44) + e;
        a = RotateLeft(a + I(c, e, i) + words[12] + (uint)1700485571, Shift41) + c;
        i = RotateLeft(i + I(a, c, e) + words[3] + (uint)2399980690L, Shift42) + a;
        e = RotateLeft(e + I(i, a, c) + words[10] + (uint)4293915773L, Shift43) + i;
        c = RotateLeft(c + I(e, i, a) + words[1] + (uint)2240044497L, Shift44) + e;
        a = RotateLeft(a + I(c, e, i) + words[8] + (uint)1873313359, Shift41) + c;
        i = RotateLeft(i + I(a, c, e) + words[15] + (uint)4264355552L, Shift42) + a;
        e = RotateLeft(e + I(i, a, c) + words[6] + (uint)2734768916L, Shift43) + i;
        c = RotateLeft(c + I(e, i, a) + words[13] + (uint)1309151649, Shift44) + e;
        a = RotateLeft(a + I(c, e, i) + words[4] + (uint)4149444226L, Shift41) + c;
        i = RotateLeft(i + I(a, c, e) + words[11] + (uint)3174756917L, Shift42) + a;
        e = RotateLeft(e + I(i, a, c) + words[2] + (uint)718787259, Shift43) + i;
        c = RotateLeft(c + I(e, i, a) + words[9] + (uint)3951481745L, Shift44) + e;

        // The block result is added to the incoming chaining values, wrapping modulo 2^32 as uint
        // arithmetic does, instead of replacing them.
        stateA += a;
        stateB += c;
        stateC += e;
        stateD += i;
        wordOffset = 0;
    }

    public override string ReadString()
    {
        // Returns text from StringResolver for a fixed key.
        return StringResolver.Decode(-75933365);
    }

    public override int ReadInt32()
    {
        // Digest length in bytes, matching the 16 bytes WriteFrom writes.
        return 16;
    }

    public override int WriteFrom(byte[] a, int c)
    {
        // Finishing comes first, so the chaining values already include the final padded block.
        PadAndFinish();

        // The caller's array needs 16 bytes free from offset c, and each value is written low byte
        // first.
        ByteUtilities.WriteUInt32LittleEndian(stateA, a, c);
        ByteUtilities.WriteUInt32LittleEndian(stateB, a, c + 4);
        ByteUtilities.WriteUInt32LittleEndian(stateC, a, c + 8);
        ByteUtilities.WriteUInt32LittleEndian(stateD, a, c + 12);

        // Resets to the starting values, so the next input begins a new message.
        Flush();

        return 16;
    }

    /// <summary>
    /// Rotates a left by c bits, and the shown callers only pass 4 to 23. For example, rotating
    /// 0x80000001 by 7 gives 0xC0, because the top bit wraps around to bit 6.
    /// </summary>
    private uint RotateLeft(uint a, int c)
    {
        uint e = a;
        int i = 32 - c;
        return (e << c) | (a >> i);
    }

    /// <summary>
    /// same as ((x & y) | ((~x) & z))
    /// </summary>
    private uint F(uint a, uint c, uint e)
    {
        uint i = a;
        uint z = c;
        return ((i & z) | ((~a) & e));
    }

    /// <summary>
    /// same as ((x & z) | (y & (~z)))
    /// </summary>
    private uint G(uint a, uint c, uint e)
    {
        uint i = a;
        uint z = e;
        return ((i & z) | (c & ~e));
    }

    /// <summary>
    /// same as ((x ^ y) ^ z) 
    /// </summary>
    private uint H(uint a, uint c, uint e)
    {
        uint i = a;
        uint z = c;
        return (i ^ z) ^ e;
    }

    /// <summary>
    /// same as (y ^ (x | (~z)))
    /// </summary>
    private uint I(uint a, uint c, uint e)
    {
        uint i = c;
        uint y = a;
        uint z = e;
        return i ^ (y | (~z));
    }

    public override void Flush()
    {
        base.Flush();

        // These starting words are the same as the first four that the SHA-1 code in
        // Pbkdf2Generator starts from.
        stateA = 0x67452301;
        stateB = 0xefcdab89;
        stateC = 0x98badcfe;
        stateD = 0x10325476;
        wordOffset = 0;

        // Clears any words left over from an earlier message.
        for (int a = 0; a != words.Length; a++)
        {
            words[a] = 0;
        }
    }
}
