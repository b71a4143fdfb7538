/*
 * Implements the RC2 block cipher on 8-byte blocks. Init records the direction and, for a
 * BinaryResource key, expands the key bytes through GenerateWorkingKey into 64 subkeys that both
 * directions share, so init must come before any block call. The block method sends each block to
 * EncryptBlock or DecryptBlock. These treat the block as four 16-bit little-endian words, run them
 * through mixing and mashing rounds, and always report 8 bytes processed.
 */
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO.Compression;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Security;
using System.Security.Cryptography;
using System.Security.Policy;
using System.Web;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;

internal sealed class Rc2Cipher : IStreamCodec
{
  /// <summary>
  /// A shared 256-entry substitution table used only by key expansion; every lookup index stays
  /// within 0 to 255.
  /// </summary>
  private static readonly byte[] permutationTable;
  /// <summary>
  /// Holds the 64 sixteen-bit subkeys, which must be set by init before any block is processed.
  /// </summary>
  private int[] workingKey;
  private bool encrypting;

  /// <summary>
  /// Expands a key of 1 to 128 bytes into 64 subkeys. The key bytes fill the start of a 128-byte
  /// buffer. An empty key fails at the read of index -1, and a longer key overruns the buffer.
  /// </summary>
  private int[] GenerateWorkingKey(byte[] byteArray, int bitStrength)
  {
    int[] numArray = new int[128];
    int index;
    for (index = 0; index != byteArray.Length; ++index)
      numArray[index] = (int) byteArray[index] & (int) byte.MaxValue;
    int length = byteArray.Length;
    if (length < 128)
    {
      // Fills the rest of the buffer. Each new byte is the table entry for the previous byte plus
      // the byte one key-length back. For a 5-byte key, byte 5 comes from bytes 4 and 0, byte 6
      // from bytes 5 and 1, and so on up to byte 127.
      int num = 0;
      int element = numArray[length - 1];
      do
      {
        element = (int) Rc2Cipher.permutationTable[element + numArray[num++] & (int) byte.MaxValue] & (int) byte.MaxValue;
        numArray[length++] = element;
      }
      while (length < 128);
    }
    // length now holds the effective key size in bytes, rounded up: 40 bits gives 5 and 128 bits
    // gives 16.
    length = bitStrength + 7 >> 3;
    // Reduces the byte at 128 - length through a mask of 255 shifted right by the leftover bits.
    // Init always passes a multiple of 8, so the shift is 0 and all eight bits are kept.
    int num1 = (int) Rc2Cipher.permutationTable[numArray[128 - length] & (int) byte.MaxValue >> (7 & -bitStrength)] & (int) byte.MaxValue;
    numArray[128 - length] = num1;
    // Rebuilds every earlier byte, going downward, from its successor XORed with the byte length
    // places ahead, so every byte depends on the reduced tail.
    for (int index1 = 128 - length - 1; index1 >= 0; --index1)
    {
      int num2 = (int) Rc2Cipher.permutationTable[num1 ^ numArray[index1 + length]] & (int) byte.MaxValue;
      numArray[index1] = num2;
      num1 = num2;
    }
    // Packs byte pairs little-endian into 16-bit subkeys: bytes 0x34 then 0x12 give 0x1234.
    int[] intArray = new int[64];
    for (int index2 = 0; index2 != intArray.Length; ++index2)
      intArray[index2] = numArray[2 * index2] + (numArray[2 * index2 + 1] << 8);
    return intArray;
  }

  /// <summary>Initialise the engine.</summary>
  /// <param name="forEncryption">true to encrypt blocks, false to decrypt them</param>
  /// <param name="parameters">a byte string representing the key value</param>
  public void __n18e562efd433bfdec2317009(bool forEncryption, ByteSource2 parameters)
  {
    // Only a BinaryResource key replaces workingKey. Any other parameter type changes only the
    // direction and keeps the previous key, or none.
    encrypting = forEncryption;
    if ((object) parameters is BinaryResource)
    {
      byte[] byteArray = ((BinaryResource) (object) parameters).ToArray();
      workingKey = this.GenerateWorkingKey(byteArray, byteArray.Length * 8);
    }
  }

  /// <summary>
  /// There is nothing to clear, because each block is processed independently and the key survives
  /// until the next init.
  /// </summary>
  public void Reset()
  {
  }

  [SpecialName]
  public string __n18e562efd433bfdec2317009()
  {
    return string.Empty;
  }

  [SpecialName]
  public bool IsEnabled()
  {
    return false;
  }

  /// <summary>
  /// Block size in bytes; each block call reads and writes exactly this many.
  /// </summary>
  [SpecialName]
  public int GetLength()
  {
    return 8;
  }

  /// <summary>Process one block of input from the array in and write it to the out array.</summary>
  /// <remarks>
  /// RC2 encrypts two bytes at a time so for minimum memory overhead we process in blocks of eight.
  /// </remarks>
  /// <param name="byteArray">the array containing the data to be encrypted.</param>
  /// <param name="inOffset">offset into the in array the data starts at.</param>
  /// <param name="outputBuffer">the array the encrypted data is to be copied into.</param>
  /// <param name="outOffset">the offset into the out array the output as to start.</param>
  public int __n18e562efd433bfdec2317009(
    byte[] byteArray,
    int inOffset,
    byte[] outputBuffer,
    int outOffset)
  {
    // Reads 8 bytes at inOffset and writes 8 at outOffset, and the caller must ensure both ranges
    // exist. All input is loaded into locals before any output byte is written, so the same array
    // and offset work in place.
    if (encrypting)
      this.EncryptBlock(byteArray, inOffset, outputBuffer, outOffset);
    else
      this.DecryptBlock(byteArray, inOffset, outputBuffer, outOffset);
    return 8;
  }

  /// <summary>
  /// Rotates the low 16 bits left. Bits above 16 stay in the result and are discarded later by the
  /// next rotate's mask, the &amp; 63 subkey indexes and the byte casts on output. Example: 0x8001
  /// rotated by 1 gives 0x10003, whose low 16 bits are 0x0003.
  /// </summary>
  private int RotateWordLeft(int value, int shift)
  {
    value &= (int) ushort.MaxValue;
    return value << shift | value >> 16 - shift;
  }

  private void EncryptBlock(byte[] input, int inOffset, byte[] output, int outOffset)
  {
    // Loads four little-endian 16-bit words, from num4 out of bytes 0-1 through num1 out of bytes
    // 6-7.
    int num1 = ((int) input[inOffset + 7] & (int) byte.MaxValue) << 8 | (int) input[inOffset + 6] & (int) byte.MaxValue;
    int num2 = ((int) input[inOffset + 5] & (int) byte.MaxValue) << 8 | (int) input[inOffset + 4] & (int) byte.MaxValue;
    int num3 = ((int) input[inOffset + 3] & (int) byte.MaxValue) << 8 | (int) input[inOffset + 2] & (int) byte.MaxValue;
    int num4 = ((int) input[inOffset + 1] & (int) byte.MaxValue) << 8 | (int) input[inOffset] & (int) byte.MaxValue;
    // Runs five mixing rounds with subkeys 0 to 19. Each word adds its subkey plus bits chosen
    // between two neighbours by the third, then rotates by 1, 2, 3 or 5. Each new word feeds the
    // next one.
    for (int index = 0; index <= 16; index += 4)
    {
      int num5 = this.RotateWordLeft(num4 + (num3 & ~num1) + (num2 & num1) + this.workingKey[index], 1);
      int num6 = this.RotateWordLeft(num3 + (num2 & ~num5) + (num1 & num5) + this.workingKey[index + 1], 2);
      int num7 = this.RotateWordLeft(num2 + (num1 & ~num6) + (num5 & num6) + this.workingKey[index + 2], 3);
      int num8 = this.RotateWordLeft(num1 + (num5 & ~num7) + (num6 & num7) + this.workingKey[index + 3], 5);
      num4 = num5;
      num3 = num6;
      num2 = num7;
      num1 = num8;
    }
    // Mashing step: each word adds the subkey picked by the low 6 bits of the word just before it,
    // so the key index depends on the data.
    int num9 = num4 + this.workingKey[num1 & 63];
    int num10 = num3 + this.workingKey[num9 & 63];
    int num11 = num2 + this.workingKey[num10 & 63];
    int num12 = num1 + this.workingKey[num11 & 63];
    // Runs six mixing rounds with subkeys 20 to 43, then another mash, then five rounds with
    // subkeys 44 to 63, so mixing uses every subkey once.
    for (int index = 20; index <= 40; index += 4)
    {
      int num13 = this.RotateWordLeft(num9 + (num10 & ~num12) + (num11 & num12) + this.workingKey[index], 1);
      int num14 = this.RotateWordLeft(num10 + (num11 & ~num13) + (num12 & num13) + this.workingKey[index + 1], 2);
      int num15 = this.RotateWordLeft(num11 + (num12 & ~num14) + (num13 & num14) + this.workingKey[index + 2], 3);
      int num16 = this.RotateWordLeft(num12 + (num13 & ~num15) + (num14 & num15) + this.workingKey[index + 3], 5);
      num9 = num13;
      num10 = num14;
      num11 = num15;
      num12 = num16;
    }
    int num17 = num9 + this.workingKey[num12 & 63];
    int num18 = num10 + this.workingKey[num17 & 63];
    int num19 = num11 + this.workingKey[num18 & 63];
    int num20 = num12 + this.workingKey[num19 & 63];
    for (int index = 44; index < 64; index += 4)
    {
      int num21 = this.RotateWordLeft(num17 + (num18 & ~num20) + (num19 & num20) + this.workingKey[index], 1);
      int num22 = this.RotateWordLeft(num18 + (num19 & ~num21) + (num20 & num21) + this.workingKey[index + 1], 2);
      int num23 = this.RotateWordLeft(num19 + (num20 & ~num22) + (num21 & num22) + this.workingKey[index + 2], 3);
      int num24 = this.RotateWordLeft(num20 + (num21 & ~num23) + (num22 & num23) + this.workingKey[index + 3], 5);
      num17 = num21;
      num18 = num22;
      num19 = num23;
      num20 = num24;
    }
    // Stores the words back little-endian, in the order they were read, keeping only their low 16
    // bits.
    output[outOffset] = (byte) num17;
    output[outOffset + 1] = (byte) (num17 >> 8);
    output[outOffset + 2] = (byte) num18;
    output[outOffset + 3] = (byte) (num18 >> 8);
    output[outOffset + 4] = (byte) num19;
    output[outOffset + 5] = (byte) (num19 >> 8);
    output[outOffset + 6] = (byte) num20;
    output[outOffset + 7] = (byte) (num20 >> 8);
  }

  /// <summary>
  /// Inverts EncryptBlock. The three round groups run in reverse subkey order, from 60 down to 0,
  /// and each step subtracts where encryption adds.
  /// </summary>
  private void DecryptBlock(byte[] input, int inOffset, byte[] output, int outOffset)
  {
    int num1 = ((int) input[inOffset + 7] & (int) byte.MaxValue) << 8 | (int) input[inOffset + 6] & (int) byte.MaxValue;
    int num2 = ((int) input[inOffset + 5] & (int) byte.MaxValue) << 8 | (int) input[inOffset + 4] & (int) byte.MaxValue;
    int num3 = ((int) input[inOffset + 3] & (int) byte.MaxValue) << 8 | (int) input[inOffset + 2] & (int) byte.MaxValue;
    int num4 = ((int) input[inOffset + 1] & (int) byte.MaxValue) << 8 | (int) input[inOffset] & (int) byte.MaxValue;
    for (int index = 60; index >= 44; index -= 4)
    {
      // Rotating left by 11, 13, 14 and 15 undoes the left rotations by 5, 3, 2 and 1, since on 16
      // bits a left rotation by 16 - s equals a right rotation by s. Words are restored last
      // first.
      int num5 = this.RotateWordLeft(num1, 11) - ((num4 & ~num2) + (num3 & num2) + this.workingKey[index + 3]);
      int num6 = this.RotateWordLeft(num2, 13) - ((num5 & ~num3) + (num4 & num3) + this.workingKey[index + 2]);
      int num7 = this.RotateWordLeft(num3, 14) - ((num6 & ~num4) + (num5 & num4) + this.workingKey[index + 1]);
      int num8 = this.RotateWordLeft(num4, 15) - ((num7 & ~num5) + (num6 & num5) + this.workingKey[index]);
      num1 = num5;
      num2 = num6;
      num3 = num7;
      num4 = num8;
    }
    // Reverse mash: words are restored from last to first, each subtracting the subkey it added
    // during encryption.
    int num9 = num1 - this.workingKey[num2 & 63];
    int num10 = num2 - this.workingKey[num3 & 63];
    int num11 = num3 - this.workingKey[num4 & 63];
    int num12 = num4 - this.workingKey[num9 & 63];
    for (int index = 40; index >= 20; index -= 4)
    {
      int num13 = this.RotateWordLeft(num9, 11) - ((num12 & ~num10) + (num11 & num10) + this.workingKey[index + 3]);
      int num14 = this.RotateWordLeft(num10, 13) - ((num13 & ~num11) + (num12 & num11) + this.workingKey[index + 2]);
      int num15 = this.RotateWordLeft(num11, 14) - ((num14 & ~num12) + (num13 & num12) + this.workingKey[index + 1]);
      int num16 = this.RotateWordLeft(num12, 15) - ((num15 & ~num13) + (num14 & num13) + this.workingKey[index]);
      num9 = num13;
      num10 = num14;
      num11 = num15;
      num12 = num16;
    }
    int num17 = num9 - this.workingKey[num10 & 63];
    int num18 = num10 - this.workingKey[num11 & 63];
    int num19 = num11 - this.workingKey[num12 & 63];
    int num20 = num12 - this.workingKey[num17 & 63];
    for (int index = 16; index >= 0; index -= 4)
    {
      int num21 = this.RotateWordLeft(num17, 11) - ((num20 & ~num18) + (num19 & num18) + this.workingKey[index + 3]);
      int num22 = this.RotateWordLeft(num18, 13) - ((num21 & ~num19) + (num20 & num19) + this.workingKey[index + 2]);
      int num23 = this.RotateWordLeft(num19, 14) - ((num22 & ~num20) + (num21 & num20) + this.workingKey[index + 1]);
      int num24 = this.RotateWordLeft(num20, 15) - ((num23 & ~num21) + (num22 & num21) + this.workingKey[index]);
      num17 = num21;
      num18 = num22;
      num19 = num23;
      num20 = num24;
    }
    // num20 now holds the first word, so the output order mirrors the order the input was loaded
    // in.
    output[outOffset] = (byte) num20;
    output[outOffset + 1] = (byte) (num20 >> 8);
    output[outOffset + 2] = (byte) num19;
    output[outOffset + 3] = (byte) (num19 >> 8);
    output[outOffset + 4] = (byte) num18;
    output[outOffset + 5] = (byte) (num18 >> 8);
    output[outOffset + 6] = (byte) num17;
    output[outOffset + 7] = (byte) (num17 >> 8);
  }
}
