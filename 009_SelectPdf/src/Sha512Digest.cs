/*
 * Computes SHA-512 incrementally, packing input bytes into 8-byte big-endian words. Every
 * sixteenth word triggers a 128-byte block compression that folds into the chaining values h1 to
 * h8, and FinishHash pads the tail and appends the 128-bit message length. The byte count is split
 * over two longs so the bit length can exceed 64 bits. The SetState methods let a subclass seed
 * the chaining values, which Flush leaves untouched, and the copy constructor duplicates all state
 * so a clone can continue independently.
 */
using System;

internal abstract class Sha512Digest : ByteSink
{
    /// <summary>
    /// Collects bytes until a full 8-byte word is available; wordOffset is its fill level.
    /// </summary>
    private byte[] wordBuffer;

    private int wordOffset;

    private int blockSize = 128;

    /// <summary>
    /// Bytes hashed so far, kept below 2^61 by AdjustByteCounts so that shifting left by 3 into a
    /// bit count cannot overflow.
    /// </summary>
    private long byteCount1;

    /// <summary>
    /// Overflow from byteCount1 in units of 2^61 bytes, which equals 2^64 bits, so it is directly
    /// the high half of the bit length.
    /// </summary>
    private long byteCount2;

    private ulong h1;

    private ulong h2;

    private ulong h3;

    private ulong h4;

    private ulong h5;

    private ulong h6;

    private ulong h7;

    private ulong h8;

    private int wordIndex;

    /// <summary>
    /// Message schedule: slots 0 to 15 hold the current block, and ProcessBlock expands slots 16 to
    /// 79 from them.
    /// </summary>
    private ulong[] words = new ulong[80];

    internal static readonly ulong[] roundConstants;

    [System.Runtime.CompilerServices.SpecialName]
    public abstract string ReadString();

    [System.Runtime.CompilerServices.SpecialName]
    public abstract int ReadInt32();

    public abstract int WriteFrom(byte[] output, int offset);

    internal Sha512Digest()
    {
        wordBuffer = new byte[8];
        // Flush is virtual, so an override runs here before any derived constructor body.
        Flush();
    }

    internal Sha512Digest(Sha512Digest other)
    {
        wordBuffer = new byte[other.wordBuffer.Length];
        Array.Copy(other.wordBuffer, 0, wordBuffer, 0, other.wordBuffer.Length);
        wordOffset = other.wordOffset;
        byteCount1 = other.byteCount1;
        byteCount2 = other.byteCount2;
        h1 = other.h1;
        h2 = other.h2;
        h3 = other.h3;
        h4 = other.h4;
        h5 = other.h5;
        h6 = other.h6;
        h7 = other.h7;
        h8 = other.h8;
        Array.Copy(other.words, 0, words, 0, other.words.Length);
        wordIndex = other.wordIndex;
    }

    internal ulong GetStateA()
    {
        return h1;
    }

    internal void SetStateA(ulong value)
    {
        h1 = value;
    }

    internal ulong GetStateB()
    {
        return h2;
    }

    internal void SetStateB(ulong value)
    {
        h2 = value;
    }

    internal ulong GetStateC()
    {
        return h3;
    }

    internal void SetStateC(ulong value)
    {
        h3 = value;
    }

    internal ulong GetStateD()
    {
        return h4;
    }

    internal void SetStateD(ulong value)
    {
        h4 = value;
    }

    internal ulong GetStateE()
    {
        return h5;
    }

    internal void SetStateE(ulong value)
    {
        h5 = value;
    }

    internal ulong GetStateF()
    {
        return h6;
    }

    internal void SetStateF(ulong value)
    {
        h6 = value;
    }

    internal ulong GetStateG()
    {
        return h7;
    }

    internal void SetStateG(ulong value)
    {
        h7 = value;
    }

    internal ulong GetStateH()
    {
        return h8;
    }

    internal void SetStateH(ulong value)
    {
        h8 = value;
    }

    public void WriteByte(byte input)
    {
        wordBuffer[wordOffset++] = input;
        if (wordOffset == wordBuffer.Length)
        {
            ProcessWord(wordBuffer, 0);
            wordOffset = 0;
        }
        byteCount1++;
    }

    public void WriteBytes(byte[] input, int offset, int length)
    {
        // Tops up a partly filled word byte by byte first, so the bulk loop below always starts on
        // a word boundary.
        while (wordOffset != 0 && length > 0)
        {
            WriteByte(input[offset]);
            offset++;
            length--;
        }
        // Whole words go straight to ProcessWord without touching wordBuffer; the strict
        // comparison leaves a final exact word to WriteByte, which processes it too.
        while (length > wordBuffer.Length)
        {
            ProcessWord(input, offset);
            offset += wordBuffer.Length;
            length -= wordBuffer.Length;
            byteCount1 += wordBuffer.Length;
        }
        for (; length > 0; length--)
        {
            WriteByte(input[offset]);
            offset++;
        }
    }

    /// <summary>
    /// Same steps as WriteBytes; both feed the digest.
    /// </summary>
    public void ReadBytes(byte[] input, int offset, int length)
    {
        while (wordOffset != 0 && length > 0)
        {
            WriteByte(input[offset]);
            offset++;
            length--;
        }
        while (length > wordBuffer.Length)
        {
            ProcessWord(input, offset);
            offset += wordBuffer.Length;
            length -= wordBuffer.Length;
            byteCount1 += wordBuffer.Length;
        }
        for (; length > 0; length--)
        {
            WriteByte(input[offset]);
            offset++;
        }
    }

    public void FinishHash()
    {
        AdjustByteCounts();
        // The count is captured before padding, so the padding bytes do not change the recorded
        // length.
        long lowBitLength = byteCount1 << 3;
        long highBitLength = byteCount2;
        // 0x80 marks the end of the message, and zero bytes then fill the current word; the rest
        // of the block is already zero because ProcessBlock clears words 0 to 15.
        WriteByte(128);
        while (wordOffset != 0)
        {
            WriteByte(0);
        }
        ProcessLength(lowBitLength, highBitLength);
        ProcessBlock();
    }

    public virtual void Flush()
    {
        // Resets the counters, word buffer and schedule but not h1 to h8, so the chaining values
        // must be set separately before hashing starts again.
        byteCount1 = 0L;
        byteCount2 = 0L;
        wordOffset = 0;
        for (int index = 0; index < wordBuffer.Length; index++)
        {
            wordBuffer[index] = 0;
        }
        wordIndex = 0;
        Array.Clear(words, 0, words.Length);
    }

    internal void ProcessWord(byte[] input, int offset)
    {
        words[wordIndex] = ByteUtilities.ReadUInt64BigEndian(input, offset);
        wordIndex++;
        if (wordIndex == 16)
        {
            ProcessBlock();
        }
    }

    private void AdjustByteCounts()
    {
        // Example: byteCount1 = 2^61 + 5 moves 1 into byteCount2 and leaves 5, giving a bit length
        // of 2^64 + 40.
        if (byteCount1 > 2305843009213693951L)
        {
            byteCount2 += byteCount1 >> 61;
            byteCount1 &= 2305843009213693951L;
        }
    }

    internal void ProcessLength(long lowBitLength, long highBitLength)
    {
        // Words 14 and 15 are reserved for the length; if word 14 is already filled, the block is
        // compressed first and the length goes into a fresh, zeroed block.
        if (wordIndex > 14)
        {
            ProcessBlock();
        }
        words[14] = (ulong)highBitLength;
        words[15] = (ulong)lowBitLength;
    }

    internal void ProcessBlock()
    {
        AdjustByteCounts();
        int round;

        ulong workA, workB, workC, workD, workE, workF, workG, workH;

        // Expands the 16 input words to 80; ulong addition wraps modulo 2^64 as the algorithm
        // requires.
        for (int index = 16; index <= 79; index++)
        {
            words[index] = Sigma1(words[index - 2]) + words[index - 7] + Sigma0(words[index - 15]) + words[index - 16];
        }
        workA = h1;
        workB = h2;
        workC = h3;
        workD = h4;
        workE = h5;
        workF = h6;
        workG = h7;
        workH = h8;
        round = 0;
        // Ten passes of eight rounds give the 80 rounds; instead of shifting the eight work
        // values, each round rotates which variable plays which role.
        for (int pass = 0; pass < 10; pass++)
        {
            workH += Sum1(workE) + Ch(workE, workF, workG) + roundConstants[round] + words[round++];
            workD += workH;
            workH += Sum0(workA) + Maj(workA, workB, workC);
            workG += Sum1(workD) + Ch(workD, workE, workF) + roundConstants[round] + words[round++];
            workC += workG;
            workG += Sum0(workH) + Maj(workH, workA, workB);
            workF += Sum1(workC) + Ch(workC, workD, workE) + roundConstants[round] + words[round++];
            workB += workF;
            workF += Sum0(workG) + Maj(workG, workH, workA);
            workE += Sum1(workB) + Ch(workB, workC, workD) + roundConstants[round] + words[round++];
            workA += workE;
            workE += Sum0(workF) + Maj(workF, workG, workH);
            workD += Sum1(workA) + Ch(workA, workB, workC) + roundConstants[round] + words[round++];
            workH += workD;
            workD += Sum0(workE) + Maj(workE, workF, workG);
            workC += Sum1(workH) + Ch(workH, workA, workB) + roundConstants[round] + words[round++];
            workG += workC;
            workC += Sum0(workD) + Maj(workD, workE, workF);
            workB += Sum1(workG) + Ch(workG, workH, workA) + roundConstants[round] + words[round++];
            workF += workB;
            workB += Sum0(workC) + Maj(workC, workD, workE);
            workA += Sum1(workF) + Ch(workF, workG, workH) + roundConstants[round] + words[round++];
            workE += workA;
            workA += Sum0(workB) + Maj(workB, workC, workD);
        }
        h1 += workA;
        h2 += workB;
        h3 += workC;
        h4 += workD;
        h5 += workE;
        h6 += workF;
        h7 += workG;
        h8 += workH;
        // Clearing words 0 to 15 lets FinishHash rely on zero padding in the next block.
        wordIndex = 0;
        Array.Clear(words, 0, 16);
    }

    private static ulong Ch(ulong x, ulong y, ulong z)
    {
        return (x & y) ^ (~x & z);
    }

    private static ulong Maj(ulong x, ulong y, ulong z)
    {
        return (x & y) ^ (x & z) ^ (y & z);
    }

    private static ulong Sum0(ulong x)
    {
        // Each x << n | x >> (64 - n) is a right rotation, here by 28, 34 and 39.
        return (x << 36 | x >> 28) ^ (x << 30 | x >> 34) ^ (x << 25 | x >> 39);
    }

    private static ulong Sum1(ulong x)
    {
        return (x << 50 | x >> 14) ^ (x << 46 | x >> 18) ^ (x << 23 | x >> 41);
    }

    private static ulong Sigma0(ulong x)
    {
        return (x << 63 | x >> 1) ^ (x << 56 | x >> 8) ^ (x >> 7);
    }

    private static ulong Sigma1(ulong x)
    {
        return (x << 45 | x >> 19) ^ (x << 3 | x >> 61) ^ (x >> 6);
    }

    [System.Runtime.CompilerServices.SpecialName]
    public int ReadLength()
    {
        return blockSize;
    }
}
