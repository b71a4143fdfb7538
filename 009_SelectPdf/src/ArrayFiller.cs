/*
 * Fills int and byte arrays with one value. The first elements are seeded, and then the filled
 * prefix is doubled with Array.Copy, so a large array needs only a few copy calls instead of one
 * write per element.
 */
using System;

internal sealed class ArrayFiller {
    /// <summary>
    /// Fill an array with a certain value.
    /// </summary> 
    public static void FillInts(int[] a, int c) {
        int i = a.Length;
        int partial;

        // Arrays shorter than 8 are filled element by element. An empty array returns at once,
        // while a null array fails on a.Length.
        if (i < 8) {
            partial = i - 1;
            while (partial >= 0) {
                a[partial] = c;
                partial--;
            }
            return;
        }

        int L = i >> 1;

        for (partial = 0; partial < 4; partial++) {
            a[partial] = c;
        }
        // Each pass copies the filled prefix right after itself while it still fits, and the tail
        // is copied last. For example, with length 20, 4 elements are seeded, the copies give 8
        // and then 16, and the final copy fills the last 4.
        while (partial <= L) {
            Array.Copy(a, 0, a, partial, partial);
            partial <<= 1;
        }
        if (partial < i) {
            Array.Copy(a, 0, a, partial, i - partial);
        }
    }

    /// <summary>
    /// Fill an array with a certain value.
    /// </summary> 
    /// <param name="a">the array which should be filled</param>
    public static void FillBytes(byte[] a, byte c) {
        int i = a.Length;
        int partial;

        if (i < 8) {
            partial = i - 1;
            while (partial >= 0) {
                a[partial] = c;
                partial--;
            }
            return;
        }

        int L = i >> 1;

        // Same seeding and doubling as FillInts, applied to bytes.
        for (partial = 0; partial < 4; partial++) {
            a[partial] = c;
        }
        while (partial <= L) {
            Array.Copy(a, 0, a, partial, partial);
            partial <<= 1;
        }
        if (partial < i) {
            Array.Copy(a, 0, a, partial, i - partial);
        }
    }

}
