/// <summary>
/// Computes SHA-256 digests from input passed in as big-endian 32-bit words. ProcessBlock buffers
/// the words, and every sixteenth word triggers ProcessWords, which compresses the block.
/// ProcessLength puts the bit length into the last two words, and WriteFrom calls PadAndFinish,
/// writes the 32-byte digest and resets. The eight h fields carry the chaining state between
/// blocks, and words holds the 64-entry message schedule, whose first 16 slots come from the input.
/// </summary>
internal sealed class Sha256Hasher : BlockHasher {
    private uint   h1;
    private uint   h2;
    private uint   h3;
    private uint   h4;
    private uint   h5;
    private uint   h6;
    private uint   h7;
    private uint   h8;
    /// <summary>
    /// Counts the words buffered for the current block, from 0 to 16; it returns to 0 after each
    /// compression.
    /// </summary>
    private int    wordOffset;
    private static readonly uint[] K;

    private uint[] words = new uint[64];

    internal Sha256Hasher() {
        ResetState();
    }

    /// <summary>
    /// Copies the base state, the chaining values, all 64 words and the offset, so a partly hashed
    /// stream can be forked and finished separately.
    /// </summary>
    internal Sha256Hasher(Sha256Hasher other) : base(other) {
        h1 = other.h1;
        h2 = other.h2;
        h3 = other.h3;
        h4 = other.h4;
        h5 = other.h5;
        h6 = other.h6;
        h7 = other.h7;
        h8 = other.h8;
        System.Array.Copy(other.words, 0, words, 0, other.words.Length);
        wordOffset = other.wordOffset;
    }

    public override string ReadString() {
        return StringResolver.Decode(-75934110);
    }

    /// <summary>
    /// Matches the 32 bytes that WriteFrom writes.
    /// </summary>
    public override int ReadInt32() {
        return 32;
    }

    internal override void ProcessBlock(byte[] input, int offset) {
        // Reads four bytes at offset as one word; sixteen calls, or 64 bytes, complete one block.
        words[wordOffset] = ByteUtilities.ReadUInt32BigEndian(input, offset);
        int next = wordOffset + 1;
        wordOffset = next;
        if (next == 16)
        {
            ProcessWords();
        }
    }

    internal override void ProcessLength(long bitLength)
    {
        // If slot 14 is already taken, the current block is compressed first, and the length then
        // goes into a fresh zeroed block.
        if (wordOffset > 14)
        {
            ProcessWords();
        }

        // The high and low 32 bits go into words 14 and 15; 0x100000008 gives 1 and 8.
        words[14] = (uint)(bitLength >> 32);
        words[15] = (uint)bitLength;
    }

    public override int WriteFrom(byte[] output, int offset) {
        // The output needs 32 bytes from offset; Flush afterwards resets the hasher so it can be
        // reused.
        PadAndFinish();
        ByteUtilities.WriteUInt32BigEndian(h1, output, offset);
        ByteUtilities.WriteUInt32BigEndian(h2, output, offset + 4);
        ByteUtilities.WriteUInt32BigEndian(h3, output, offset + 8);
        ByteUtilities.WriteUInt32BigEndian(h4, output, offset + 12);
        ByteUtilities.WriteUInt32BigEndian(h5, output, offset + 16);
        ByteUtilities.WriteUInt32BigEndian(h6, output, offset + 20);
        ByteUtilities.WriteUInt32BigEndian(h7, output, offset + 24);
        ByteUtilities.WriteUInt32BigEndian(h8, output, offset + 28);
        Flush();
        return 32;
    }

    public override void Flush() {
        base.Flush();
        ResetState();
        wordOffset = 0;
        System.Array.Clear(words, 0, words.Length);
    }

    private void ResetState() {
        // The standard SHA-256 initial hash values.
        h1 = 0x6A09E667u;
        h2 = 0xBB67AE85u;
        h3 = 0x3C6EF372u;
        h4 = 0xA54FF53Au;
        h5 = 0x510E527Fu;
        h6 = 0x9B05688Cu;
        h7 = 0x1F83D9ABu;
        h8 = 0x5BE0CD19u;
    }

    internal override void ProcessWords() {
        int t;
        // Each schedule word is built from four earlier words, so words 16 to 63 depend only on
        // the 16 input words.
        for (int i = 16; i <= 63; i++)
        {
            words[i] = Theta1(words[i - 2]) + words[i - 7] + Theta0(words[i - 15]) + words[i - 16];
        }

        uint a = h1;
        uint b = h2;
        uint c = h3;
        uint d = h4;
        uint e = h5;
        uint f = h6;
        uint g = h7;
        uint h = h8;
        t = 0;
        // Eight passes of eight rounds make 64 rounds; the roles of a to h rotate in each round,
        // so no variables need shifting, and t indexes both K and words.
        for (int j = 0; j < 8; j++)
        {
            h += Sum1Ch(e, f, g) + K[t] + words[t];
            d += h;
            h += Sum0Maj(a, b, c);
            t++;
            g += Sum1Ch(d, e, f) + K[t] + words[t];
            c += g;
            g += Sum0Maj(h, a, b);
            t++;
            f += Sum1Ch(c, d, e) + K[t] + words[t];
            b += f;
            f += Sum0Maj(g, h, a);
            t++;
            e += Sum1Ch(b, c, d) + K[t] + words[t];
            a += e;
            e += Sum0Maj(f, g, h);
            t++;
            d += Sum1Ch(a, b, c) + K[t] + words[t];
            h += d;
            d += Sum0Maj(e, f, g);
            t++;
            c += Sum1Ch(h, a, b) + K[t] + words[t];
            g += c;
            c += Sum0Maj(d, e, f);
            t++;
            b += Sum1Ch(g, h, a) + K[t] + words[t];
            f += b;
            b += Sum0Maj(c, d, e);
            t++;
            a += Sum1Ch(f, g, h) + K[t] + words[t];
            e += a;
            a += Sum0Maj(b, c, d);
            t++;
        }

        h1 += a;
        h2 += b;
        h3 += c;
        h4 += d;
        h5 += e;
        h6 += f;
        h7 += g;
        h8 += h;
        wordOffset = 0;
        // Only the input slots are cleared, because slots 16 to 63 are rewritten by the next
        // expansion before they are read.
        System.Array.Clear(words, 0, 16);
    }

    private static uint Sum1Ch(uint x, uint y, uint z) {
        // Rotates x right by 6, 11 and 25, XORs the results, then adds a choice where each x bit
        // selects y or z.
        return (((x >> 6) | (x << 26)) ^ ((x >> 11) | (x << 21)) ^ ((x >> 25) | (x << 7))) + ((x & y) ^ (~x & z));
    }

    private static uint Sum0Maj(uint x, uint y, uint z) {
        // Rotates x right by 2, 13 and 22, XORs the results, then adds the bitwise majority of x,
        // y and z.
        return (((x >> 2) | (x << 30)) ^ ((x >> 13) | (x << 19)) ^ ((x >> 22) | (x << 10))) + ((x & y) ^ (x & z) ^ (y & z));
    }

    private static uint Theta0(uint x) {
        return ((x >> 7) | (x << 25)) ^ ((x >> 18) | (x << 14)) ^ (x >> 3);
    }

    private static uint Theta1(uint x) {
        return ((x >> 17) | (x << 15)) ^ ((x >> 19) | (x << 13)) ^ (x >> 10);
    }
}
