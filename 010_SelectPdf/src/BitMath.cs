/*
 * Static 32-bit helpers. Leading zeros come from a halving search, and trailing zeros from
 * isolating the lowest set bit and indexing deBruijnTable. Bit and byte reversal are built from
 * kjg rounds and rotations.
 */
using System;
internal abstract class BitMath {
      private static readonly byte[] deBruijnTable;
      public static int CountLeadingZeros(int value) {
            // Zero and negative input skip the search, since ~value >> 26 sign-extends: 0 gives
            // 0x20 (32), and any negative value gives 0.
            if (value <= 0)
                  return (~value >> 0x1A) & 0x20;
            uint bits = (uint)value;
            // count starts at 1 and the last step subtracts the remaining top bit. For value 1 the
            // four tests add 16, 8, 4 and 2, giving 31.
            int count = 1;
            if ((bits >> 0x10) == 0) {
                  count += 0x10;
                  bits <<= 0x10;
            }
            if ((bits >> 0x18) == 0) {
                  count += 8;
                  bits <<= 8;
            }
            if ((bits >> 0x1C) == 0) {
                  count += 4;
                  bits <<= 4;
            }
            if ((bits >> 0x1E) == 0) {
                  count += 2;
                  bits <<= 2;
            }
            count -= (int)(bits >> 0x1F);
            return count;
      }
      public static int CountTrailingZeros(int value) {
            byte[] table = deBruijnTable;
            // value & -value keeps only the lowest set bit, and the top five bits of the product
            // give an index from 0 to 31.
            int index = (int)((uint)((value & -value) * 0x4D7651F) >> 0x1B);
            return table[index];
      }
      /// <summary>
      /// Reverses the order of the bits in the specified integer.
      /// </summary>
      public static int ReverseBits(int value) {
            value = (int)BitIntrinsics.kjg((uint)value, 0x55555555u, 1);
            value = (int)BitIntrinsics.kjg((uint)value, 0x33333333u, 2);
            value = (int)BitIntrinsics.kjg((uint)value, 0x0f0f0f0fu, 4);
            return ReverseBytes(value);
      }

      /// <summary>
      /// Reverses the order of the bytes in the specified integer.
      /// </summary>
      public static int ReverseBytes(int value) {
            // The high byte of each 16-bit half is rotated left by 8 and the low byte by 24, so
            // 0x11223344 becomes 0x44332211. RotateLeft's negative shift count is masked to five
            // bits, so -distance acts as 32 - distance.
            int result =
                  (RotateLeft(value & unchecked((int)0xff00ff00), 8) | RotateLeft(value & 0x00ff00ff, 24));
            return result;
      }

      /// <summary> Circularly shifts the value of an integer by the specified number of bit positions to the left, wrapping the shifted-out
      /// bits around to the right.  </summary>
      public static int RotateLeft(int value, int distance) { return (value << distance) | (int)((uint)value >> -distance); }

      /// <summary> Circularly shifts the value of an uint by the specified number of bit positions to the left, wrapping the shifted-out
      /// bits around to the right.  </summary>
      [CLSCompliant(false)]
      public static uint RotateLeft(uint value, int distance) { return (value << distance) | (value >> -distance); }

      /// <summary> Circularly shifts the value of an integer by the specified number of bit positions to the right, wrapping the shifted-out
      /// bits around to the left. </summary>
      public static int RotateRight(int value, int distance) { return (int)((uint)value >> distance) | (value << -distance); }

      /// <summary> Circularly shifts the value of an uint by the specified number of bit positions to the right, wrapping the shifted-out
      /// bits around to the left. </summary>
      [CLSCompliant(false)]
      public static uint RotateRight(uint value, int distance) { return (value >> distance) | (value << -distance); }
}
