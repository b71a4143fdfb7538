/*
 * Produces PBKDF2 key material with its own SHA-1 and HMAC code. Output block number n is U1 XOR
 * U2 up to Uk, where U1 is the HMAC of the salt followed by n as four big-endian bytes, each later
 * U is the HMAC of the one before, and k is the iteration count. GetBytes hands these 20-byte
 * blocks out as one continuous stream: bytes left over from the last block wait in buffer for the
 * next call, so two calls of 10 bytes return the same bytes as one call of 20. A single SHA-1
 * state serves the inner and outer hash of every HMAC and is reset between them.
 */
using System;
using System.Linq;
using System.Text;

/// <summary>
/// Derives key bytes from a password and salt with PBKDF2 using HMAC-SHA1.
/// </summary>
internal sealed class Pbkdf2Generator
{
    /// <summary>
    /// Number of the next block ComputeBlock builds; it starts at 1 and rises by one per block.
    /// </summary>
    private int blockIndex;
    /// <summary>
    /// Unused bytes of the last computed block, kept from bufferStart up to bufferEnd.
    /// </summary>
    private byte[] buffer;
    private int bufferEnd;
    private int iterations;
    private byte[] salt;
    private int bufferStart;
    private byte[] password;
    /// <summary>
    /// SHA-1 input block size in bytes, which is also the HMAC pad length.
    /// </summary>
    private int blockSize = 64;

    /// <summary>
    /// HMAC pads: the key XORed with 0x36 for the inner hash and with 0x5C for the outer hash.
    /// </summary>
    private byte[] innerPad;
    private byte[] outerPad;

    /// <summary>
    /// Set once the inner pad has been fed into the hash for the current HMAC, and cleared when
    /// that HMAC is done.
    /// </summary>
    private bool innerPadDone;
    private byte[] key;
    /// <summary>
    /// Partial SHA-1 input block, holding byteCount mod 64 bytes between HashCore calls.
    /// </summary>
    private byte[] block;
    /// <summary>
    /// Total bytes fed into the current hash, used both for the partial-block position and for the
    /// length in the padding.
    /// </summary>
    private long byteCount;
    private uint[] state;
    /// <summary>
    /// SHA-1 message schedule: the 16 words of a block expanded to 80.
    /// </summary>
    private uint[] schedule;
    private byte[] lastDigest;

    private byte[] digest;

    internal Pbkdf2Generator(byte[] a, byte[] c, int e)
    {
        password = a;
        salt = c;
        iterations = e;

        state = new uint[5];
        block = new byte[64];
        schedule = new uint[80];
        InitializeState();

        SetKey(a);

        ResetBuffer();
    }

    internal byte[] GetLastDigest()
    {
        Pbkdf2Generator a = this;

        // A copy is returned, so ComputeBlock can XOR into it without changing lastDigest.
        byte[] c = (byte[])a.lastDigest.Clone();

        return c;
    }

    /// <summary>
    /// converts an integer to a 4-byte byte array in highest order first order
    /// </summary>
    private byte[] IntToBytes(int a)
    {
        byte[] c = BitConverter.GetBytes(a);
        // The reversed copy is big-endian on a little-endian machine, and on a big-endian machine
        // the native order already is; for 1 the result is 00 00 00 01.
        byte[] e = new byte[] { c[3], c[2], c[1], c[0] };
        if (!BitConverter.IsLittleEndian)
        {
            return c;
        }
        return e;
    }

    private byte[] ComputeBlock()
    {
        int a;
        byte[] c;
        byte[] e = IntToBytes(blockIndex);

        byte[] i = new byte[salt.Length + e.Length];

        Buffer.BlockCopy(salt, 0, i, 0, salt.Length);
        Buffer.BlockCopy(e, 0, i, salt.Length, e.Length);

        ComputeHmac(i);
        // A copy of lastDigest is used, not ComputeHmac's return value. That array, p, becomes the
        // XOR accumulator, while c carries the chain of HMAC values.
        c = GetLastDigest();
        byte[] p = c;

        // With iterations of 1 or less the loop does not run and the block is just U1; with 3 it
        // is U1 XOR U2 XOR U3.
        for (int s = 2; s <= iterations; s++)
        {
            c = ComputeHmac(c);
            for (a = 0; a < 20; a++)
            {
                p[a] = (byte)(p[a] ^ c[a]);
            }
        }

        blockIndex++;

        return p;
    }

    /// <summary>
    /// Gets the next n bytes of the derived key material. Used to create
    /// dynamic keys and IVs.
    /// </summary>
    internal byte[] GetBytes(int a)
    {
        // Zero or negative counts are rejected before any state changes.
        if (a <= 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75758002));
        }

        int c;
        byte[] e = new byte[a];

        c = 0;

        int i;
        int p = bufferEnd - bufferStart;
        if (p > 0)
        {
            // A request smaller than the leftover is served from the buffer alone, and the rest
            // stays for later calls.
            if (a < p)
            {
                Buffer.BlockCopy(buffer, bufferStart, e, 0, a);
                bufferStart += a;
                return e;
            }

            // Otherwise the whole leftover is used and the buffer is emptied before new blocks are
            // computed.
            Buffer.BlockCopy(buffer, bufferStart, e, 0, p);
            bufferStart = bufferEnd = 0;
            c += p;
        }

        while (c < a)
        {
            byte[] s = ComputeBlock();
            i = a - c;
            // Full blocks are copied whole, and the last one may be only partly used, with its
            // unused tail saved. For example, a request of 50 bytes takes 20, 20 and 10 bytes,
            // leaving 10 in buffer.
            if (i > 20)
            {
                Buffer.BlockCopy(s, 0, e, c, 20);
                c += 20;
            }
            else
            {
                Buffer.BlockCopy(s, 0, e, c, i);
                c += i;
                // bufferStart is 0 whenever this runs, because the buffer was either empty or just
                // emptied, so the tail lands at the front.
                Buffer.BlockCopy(s, i, buffer, bufferStart, 20 - i);
                bufferEnd += 20 - i;
                return e;
            }
        }

        return e;
    }

    private void ResetBuffer()
    {
        if (buffer != null)
        {
            // Old leftover key bytes are zeroed before the array is replaced.
            Array.Clear(buffer, 0, buffer.Length);
        }
        buffer = new byte[20];
        blockIndex = 1;
        bufferStart = bufferEnd = 0;
    }

    private void InitializePads()
    {
        if (innerPad == null)
        {
            innerPad = new byte[blockSize];
        }
        if (outerPad == null)
        {
            outerPad = new byte[blockSize];
        }

        // Both pads start as 64 copies of their constant byte; XORing the key into the front gives
        // the same result as padding a short key with zero bytes.
        for (int a = 0; a < blockSize; a++)
        {
            innerPad[a] = 0x36;
            outerPad[a] = 0x5C;
        }

        for (int c = 0; c < key.Length; c++)
        {
            //xor the key into both pads
            byte[] p = innerPad;
            int e = c; p[e] ^= key[c];
            byte[] x = outerPad;
            int i = c; x[i] ^= key[c];
        }
    }

    private void SetKey(byte[] a)
    {
        innerPad = null;
        outerPad = null;

        //keys longer than a block are hashed first

        if (a.Length > blockSize)
        {
            UpdateAndFinish(a, 0, a.Length);
            key = digest;
            digest = null;
            ResetHash();
        }
        else
        {
            key = (byte[])a.Clone();
        }

        InitializePads();
    }

    /// <summary>
    /// Computes the HMAC-SHA1 of the input.
    /// </summary>
    internal byte[] ComputeHmac(byte[] a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75758011));
        }

        // The inner pad is fed only once per HMAC, as the first 64 bytes of the inner hash.
        if (!innerPadDone)
        {
            UpdateAndCopy(innerPad, 0, innerPad.Length, innerPad, 0);
            innerPadDone = true;
        }

        UpdateAndCopy(a, 0, a.Length, a, 0);

        UpdateAndFinish(new byte[0], 0, 0); //causes the hash to finalize
        // The inner digest is taken and the field cleared before the hash state is reset for the
        // outer pass.
        byte[] c = digest;
        digest = null;

        ResetHash();

        // The outer hash covers the outer pad followed by the 20-byte inner digest.
        UpdateAndCopy(outerPad, 0, outerPad.Length, outerPad, 0);
        UpdateAndCopy(c, 0, c.Length, c, 0);

        innerPadDone = false;

        UpdateAndFinish(new byte[0], 0, 0);

        //outer hash was computed
        lastDigest = digest;

        // The caller gets a copy, while lastDigest keeps the original for GetLastDigest.
        byte[] e = (byte[])lastDigest.Clone();

        ResetHash(); //reset the hash state

        innerPadDone = false;

        return e;
    }

    private void UpdateAndCopy(byte[] a, int c, int e, byte[] i, int p)
    {
        HashCore(a, c, e);

        if (i != null)
        {
            // Bytes are copied to the output only when it differs from the input; every call here
            // passes the same array and offset, so nothing is copied.
            if (a != i || c != p)
            {
                Buffer.BlockCopy(a, c, i, p, e);
            }
        }
    }

    private void UpdateAndFinish(byte[] a, int c, int e)
    {
        HashCore(a, c, e);

        digest = HashFinal();
    }

    private void ResetHash()
    {
        InitializeState();
        Array.Clear(block, 0, block.Length);
        Array.Clear(schedule, 0, schedule.Length);
    }

    private void InitializeState()
    {
        byteCount = 0;
        state[0] = 0x67452301;
        state[1] = 0xefcdab89;
        state[2] = 0x98badcfe;
        state[3] = 0x10325476;
        state[4] = 0xC3D2E1F0;
    }

    private void HashCore(byte[] a, int c, int e)
    {
        int i;
        int p = e;
        int s = c;
        // i is how many bytes of a partial block are already in block. For example, with 60 bytes
        // buffered and 10 new ones, 4 fill the block, it is processed, and the other 6 start a new
        // block at offset 0.
        i = (int)(byteCount) & 63;
        byteCount += p;

        uint[] x = state;
        byte[] y = block;
        uint[] z = schedule;

        if (i > 0 && i + p >= 64)
        {
            Buffer.BlockCopy(a, s, block, i, 64 - i);
            s += 64 - i;
            p -= 64 - i;
            ProcessHashBlock(z, x, y);
            i = 0;
        }
        // Whole 64-byte blocks are processed straight from the input.
        while (p >= 64)
        {
            Buffer.BlockCopy(a, s, block, 0, 64);
            s += 64;
            p -= 64;
            ProcessHashBlock(z, x, y);
        }
        if (p > 0)
        {
            Buffer.BlockCopy(a, s, block, i, p);
        }

    }

    private byte[] HashFinal()
    {
        byte[] i = new byte[20];
        // The pad length leaves room for the 0x80 byte and the 8-byte length and ends on a 64-byte
        // boundary. After 84 bytes c is 44; after 60 bytes c would be 4, which is too small, so it
        // becomes 68.
        int c = 64 - (int)(byteCount & 63);

        if (c <= 8)
        {
            c += 64;
        }
        byte[] a = new byte[c];
        a[0] = 0x80; // first padding byte is 0x80 followed by all zeros
        // The length is counted in bits and taken before HashCore adds the padding to byteCount;
        // it fills the last eight pad bytes big-endian.
        long e = byteCount * 8;

        a[c - 8] = (byte)(e >> 56);
        a[c - 7] = (byte)(e >> 48);
        a[c - 6] = (byte)(e >> 40);
        a[c - 5] = (byte)(e >> 32);
        a[c - 4] = (byte)(e >> 24);
        a[c - 3] = (byte)(e >> 16);
        a[c - 2] = (byte)(e >> 8);
        a[c - 1] = (byte)(e >> 0);

        HashCore(a, 0, a.Length);

        // The five state words, written big-endian, form the 20-byte digest.
        WordsToBytes(i, state, 5);
        digest = i;
        return i;
    }

    /// <summary>
    /// SHA-1 compression function applied to one 64 byte block.
    /// </summary>
    private void ProcessHashBlock(uint[] a, uint[] c, byte[] e)
    {
        // Works on copies of the five state words. Instead of moving values at each step, the
        // unrolled code renames them, and after five steps the names are back in their starting
        // roles.
        uint i = c[0];
        uint p = c[1];
        uint s = c[2];
        uint x = c[3];
        uint y = c[4];

        BytesToWords(a, 16, e);
        ExpandWords(a);

        int z = 0;

        while (z < 20)
        {
            // Steps 0 to 19 use the choose function, written as x ^ (p & (s ^ x)), which takes the
            // bits of s where p is 1 and the bits of x where p is 0.
            y = y + ((i << 5 | i >> 27) + ((x ^ (p & (s ^ x))) + a[z] + 1518500249));
            p = p << 30 | p >> 2;

            x = x + ((y << 5 | y >> 27) + ((s ^ (i & (p ^ s))) + a[z + 1] + 1518500249));
            i = i << 30 | i >> 2;

            s = s + ((x << 5 | x >> 27) + ((p ^ (y & (i ^ p))) + a[z + 2] + 1518500249));
            y = y << 30 | y >> 2;

            p = p + ((s << 5 | s >> 27) + ((i ^ (x & (y ^ i))) + a[z + 3] + 1518500249));
            x = x << 30 | x >> 2;

            i = i + ((p << 5 | p >> 27) + ((y ^ (s & (x ^ y))) + a[z + 4] + 1518500249));
            s = s << 30 | s >> 2;

            z += 5;
        }
        while (z < 40)
        {
            // Steps 20 to 39 and 60 to 79 use the plain XOR of three words.
            y = y + ((i << 5 | i >> 27) + ((p ^ s ^ x) + a[z] + 1859775393));
            p = p << 30 | p >> 2;

            x = x + ((y << 5 | y >> 27) + ((i ^ p ^ s) + a[z + 1] + 1859775393));
            i = i << 30 | i >> 2;

            s = s + ((x << 5 | x >> 27) + ((y ^ i ^ p) + a[z + 2] + 1859775393));
            y = y << 30 | y >> 2;

            p = p + ((s << 5 | s >> 27) + ((x ^ y ^ i) + a[z + 3] + 1859775393));
            x = x << 30 | x >> 2;

            i = i + ((p << 5 | p >> 27) + ((s ^ x ^ y) + a[z + 4] + 1859775393));
            s = s << 30 | s >> 2;

            z += 5;
        }
        while (z < 60)
        {
            // Steps 40 to 59 use the bitwise majority of three words.
            y = y + ((i << 5 | i >> 27) + ((p & s | x & (p | s)) + a[z] + 2400959708));
            p = p << 30 | p >> 2;

            x = x + ((y << 5 | y >> 27) + ((i & p | s & (i | p)) + a[z + 1] + 2400959708));
            i = i << 30 | i >> 2;

            s = s + ((x << 5 | x >> 27) + ((y & i | p & (y | i)) + a[z + 2] + 2400959708));
            y = y << 30 | y >> 2;

            p = p + ((s << 5 | s >> 27) + ((x & y | i & (x | y)) + a[z + 3] + 2400959708));
            x = x << 30 | x >> 2;

            i = i + ((p << 5 | p >> 27) + ((s & x | y & (s | x)) + a[z + 4] + 2400959708));
            s = s << 30 | s >> 2;

            z += 5;
        }
        while (z < 80)
        {
            y = y + ((i << 5 | i >> 27) + ((p ^ s ^ x) + a[z] + 3395469782));
            p = p << 30 | p >> 2;

            x = x + ((y << 5 | y >> 27) + ((i ^ p ^ s) + a[z + 1] + 3395469782));
            i = i << 30 | i >> 2;

            s = s + ((x << 5 | x >> 27) + ((y ^ i ^ p) + a[z + 2] + 3395469782));
            y = y << 30 | y >> 2;

            p = p + ((s << 5 | s >> 27) + ((x ^ y ^ i) + a[z + 3] + 3395469782));
            x = x << 30 | x >> 2;

            i = i + ((p << 5 | p >> 27) + ((s ^ x ^ y) + a[z + 4] + 3395469782));
            s = s << 30 | s >> 2;

            z += 5;
        }

        // The block result is added to the incoming state.
        c[0] += i;
        c[1] += p;
        c[2] += s;
        c[3] += x;
        c[4] += y;
    }

    /// <summary>
    /// expands the first 16 words of the message schedule to 80 words.
    /// </summary>
    private void ExpandWords(uint[] a)
    {
        for (int c = 16; c < 80; c++)
        {
            // Each new word is the XOR of four earlier words, rotated left by one bit.
            uint e = a[c - 3] ^ a[c - 8] ^ a[c - 14] ^ a[c - 16];
            a[c] = (e << 1 | e >> 31);
        }
    }

    private void BytesToWords(uint[] a, int c, byte[] e)
    {
        int i = 0;
        int p = 0;
        while (i < c)
        {
            // Bytes are read big-endian, so 01 02 03 04 gives 0x01020304.
            a[i] = (uint)(e[p] << 24 | e[p + 1] << 16 | e[p + 2] << 8 | e[p + 3]);
            i++;
            p += 4;
        }
    }

    private void WordsToBytes(byte[] a, uint[] c, int e)
    {
        int i = 0;
        int p = 0;
        while (i < e)
        {
            a[p] = (byte)(c[i] >> 24);
            a[p + 1] = (byte)(c[i] >> 16);
            a[p + 2] = (byte)(c[i] >> 8);
            a[p + 3] = (byte)c[i];
            i++;
            p += 4;
        }
    }
}
