/*
 * Builds deflate prefix codes in three steps: BuildTree merges the symbols with nonzero frequency
 * into a tree, GenBitLengths turns tree depths into lengths capped at a limit, and GenerateCodes
 * assigns bit-reversed canonical codes. In a tree, slot n*2 holds a frequency and later the code,
 * and slot n*2+1 holds a parent link and later the length. The arrays and counters of DeflateState
 * carry the working state from one step to the next.
 */
using System;

internal sealed class HuffmanTree
{
    internal static readonly int[] ExtraLengthBits;
    internal static readonly int[] ExtraDistBits;
    internal static readonly int[] ExtraBitLengthBits;
    internal static readonly byte[] LengthCode;
    internal static readonly byte[] DistCode;
    internal static readonly byte[] BitLengthOrder;
    internal static readonly int[] BaseLength;
    internal static readonly int[] BaseDist;

    internal short[] DynamicTree;
    internal int MaxCode;
    internal HuffmanTable Descriptor;

    internal static int GetDistCode(int dist)
    {
        // Distances below 256 index DistCode directly; larger ones use 256 plus dist shifted right
        // by 7, so 1000 reads entry 263.
        if (dist < 256)
            return DistCode[dist];
        return DistCode[256 + ByteHelpers.SafeShiftRight(dist, 7)];
    }

    internal void GenBitLengths(DeflateState s)
    {
        short[] tree = DynamicTree;
        short[] staticTree = Descriptor.Codes;
        int[] extra = Descriptor.Bases;
        int extraBase = Descriptor.CodeBits;
        int maxLength = Descriptor.Flags;
        int h, n, m, bits, xbits;
        short f;
        int overflow = 0;

        for (bits = 0; bits <= 15; bits++)
            s.yjk[bits] = 0;

        tree[s.yjl[s.yjn] * 2 + 1] = 0;

        // Nodes stored from s.yjn upward run from the root down, so a parent's slot already holds
        // its length when its child reads it.
        for (h = s.yjn + 1; h < 573; h++)
        {
            n = s.yjl[h];
            bits = tree[tree[n * 2 + 1] * 2 + 1] + 1;
            if (bits > maxLength)
            {
                bits = maxLength;
                overflow++;
            }
            tree[n * 2 + 1] = (short)bits;

            if (n <= MaxCode)
            {
                s.yjk[bits]++;
                xbits = 0;
                if (n >= extraBase)
                    xbits = extra[n - extraBase];
                f = tree[n * 2];
                s.yjt += f * (bits + xbits);
                if (staticTree != null)
                    s.yju += f * (staticTree[n * 2 + 1] + xbits);
            }
        }

        if (overflow == 0)
            return;

        // Each pass takes one code from the deepest nonempty length below the limit, adds two
        // codes one length longer, and drops one at the limit, which clears two overflows.
        do
        {
            bits = maxLength - 1;
            while (s.yjk[bits] == 0)
                bits--;
            s.yjk[bits]--;
            s.yjk[bits + 1] = (short)(s.yjk[bits + 1] + 2);
            s.yjk[maxLength]--;
            overflow -= 2;
        }
        while (overflow > 0);

        // Lengths are dealt out again from the new counts, walking s.yjl back from its end, and
        // s.yjt moves by the change times the frequency: a frequency of 5 going from length 9 to 7
        // lowers it by 10.
        for (bits = maxLength; bits != 0; bits--)
        {
            n = s.yjk[bits];
            while (n != 0)
            {
                m = s.yjl[--h];
                if (m <= MaxCode)
                {
                    if (tree[m * 2 + 1] != bits)
                    {
                        s.yjt = (int)(s.yjt + ((long)bits - (long)tree[m * 2 + 1]) * tree[m * 2]);
                        tree[m * 2 + 1] = (short)bits;
                    }
                    n--;
                }
            }
        }
    }

    internal void BuildTree(DeflateState s)
    {
        short[] tree = DynamicTree;
        short[] staticTree = Descriptor.Codes;
        int elems = Descriptor.ExtraBits;
        int n, m, node;
        int maxCode = -1;

        s.yjm = 0;
        s.yjn = 573;

        for (n = 0; n < elems; n++)
        {
            if (tree[n * 2] != 0)
            {
                s.yjl[++s.yjm] = maxCode = n;
                s.yjo[n] = 0;
            }
            else
            {
                tree[n * 2 + 1] = 0;
            }
        }

        // When fewer than two symbols are used, placeholders of frequency 1 are added and the cost
        // totals are lowered to match; with only symbol 5 used, symbol 0 joins.
        while (s.yjm < 2)
        {
            node = s.yjl[++s.yjm] = maxCode < 2 ? ++maxCode : 0;
            tree[node * 2] = 1;
            s.yjo[node] = 0;
            s.yjt--;
            if (staticTree != null)
                s.yju -= staticTree[node * 2 + 1];
        }
        MaxCode = maxCode;

        for (n = s.yjm / 2; n >= 1; n--)
            s.yjz(tree, n);

        node = elems;
        do
        {
            n = s.yjl[1];
            s.yjl[1] = s.yjl[s.yjm--];
            s.yjz(tree, 1);
            m = s.yjl[1];

            s.yjl[--s.yjn] = n;
            s.yjl[--s.yjn] = m;

            tree[node * 2] = (short)(tree[n * 2] + tree[m * 2]);
            s.yjo[node] = (byte)(Math.Max(s.yjo[n], s.yjo[m]) + 1);
            // Both children record the new node in their length slot, which GenBitLengths reads
            // back.
            tree[n * 2 + 1] = tree[m * 2 + 1] = (short)node;

            s.yjl[1] = node++;
            s.yjz(tree, 1);
        }
        while (s.yjm >= 2);

        s.yjl[--s.yjn] = s.yjl[1];

        GenBitLengths(s);
        GenerateCodes(tree, maxCode, s.yjk);
    }

    internal static void GenerateCodes(short[] tree, int maxCode, short[] bitLengthCount)
    {
        short[] nextCode = new short[16];
        short code = 0;

        for (int bits = 1; bits <= 15; bits++)
            nextCode[bits] = code = (short)((code + bitLengthCount[bits - 1]) << 1);

        for (int n = 0; n <= maxCode; n++)
        {
            int length = tree[n * 2 + 1];
            if (length != 0)
                tree[n * 2] = (short)ReverseBits(nextCode[length]++, length);
        }
    }

    /// <summary>
    /// Mirrors the low length bits of code, so 6 with length 3 gives 3.
    /// </summary>
    internal static int ReverseBits(int code, int length)
    {
        int result = 0;
        do
        {
            result |= code & 1;
            code = ByteHelpers.SafeShiftRight(code, 1);
            result <<= 1;
        }
        while (--length > 0);
        return ByteHelpers.SafeShiftRight(result, 1);
    }
}
