/*
 * Implements a fixed-size signed integer of 70 32-bit words in two's complement, stored least
 * significant word first, with the sign taken from the top bit of words[69]. Every operator works
 * on fresh instances, so inputs are never changed, and results that leave the range throw
 * ArithmeticException. Values can be built from long, ulong, big-endian byte arrays and,
 * internally, big-endian word arrays. Remainder uses DivideBySingleWord or DivideMultiWord; the
 * latter normalises with ShiftLeft and ShiftRight and checks trial digits with *, - and the
 * comparisons.
 */
using System;

internal sealed class LargeInteger
{
  /// <summary>
  /// Always 70 entries. The sign is always read from words[69] whatever wordCount says, so negative
  /// values need their upper words filled with ones.
  /// </summary>
  private uint[] words;
  /// <summary>
  /// Count of significant low words, found by dropping zero high words; zero normally has a count
  /// of 1.
  /// </summary>
  private int wordCount;

  internal LargeInteger()
  {
    this.words = new uint[70];
    this.wordCount = 1;
  }

  /// <summary>
  /// Splits the value into 32-bit chunks from the low end. A positive value stops once its bits run
  /// out. A negative one keeps shifting as -1, so it fills all 70 words with sign bits and ends
  /// with wordCount 70. Example: 5 gives words[0]=5 and wordCount 1, while -1 gives 70 words of
  /// 0xFFFFFFFF. Zero leaves the loop at once, and its count is raised to 1.
  /// </summary>
  internal LargeInteger(long a)
  {
    this.words = new uint[70];
    long num = a;
    this.wordCount = 0;
    for (; a != 0L && this.wordCount < 70; ++this.wordCount)
    {
      this.words[this.wordCount] = (uint) (a & (long) uint.MaxValue);
      a >>= 32;
    }
    if (num > 0L)
    {
      if (a != 0L || (int) this.words[69] < 0)
        throw new ArithmeticException(StringResolver.Decode(-75925362));
    }
    else if (num < 0L && (a != -1L || ((int) this.words[this.wordCount - 1] & int.MinValue) == 0))
      throw new ArithmeticException(StringResolver.Decode(-75925338));
    if (this.wordCount != 0)
      return;
    this.wordCount = 1;
  }

  private LargeInteger(LargeInteger a)
  {
    this.words = new uint[70];
    this.wordCount = a.wordCount;
    for (int i = 0; i < this.wordCount; ++i)
      this.words[i] = a.words[i];
  }

  /// <summary>
  /// Takes words most significant first and reverses them into low-first storage, then trims zero
  /// high words; DivideMultiWord relies on this order for its window.
  /// </summary>
  private LargeInteger(uint[] a)
  {
    this.wordCount = a.Length;
    if (this.wordCount > 70)
      throw new ArithmeticException(StringResolver.Decode(-75925409));
    this.words = new uint[70];
    int index1 = this.wordCount - 1;
    int index2 = 0;
    while (index1 >= 0)
    {
      this.words[index2] = a[index1];
      --index1;
      ++index2;
    }
    while (this.wordCount > 1 && (int) this.words[this.wordCount - 1] == 0)
      --this.wordCount;
  }

  /// <summary>
  /// Reads unsigned big-endian bytes. Full four-byte groups are taken from the end of the array
  /// into words[0], words[1] and so on, and 1 to 3 leftover leading bytes form the top word.
  /// Example: 01 02 03 04 05 gives words[0]=0x02030405, words[1]=0x01 and wordCount 2. More than
  /// 280 bytes throws.
  /// </summary>
  internal LargeInteger(byte[] a)
  {
    this.wordCount = a.Length >> 2;
    int num1 = a.Length & 3;
    if (num1 != 0)
      ++this.wordCount;
    if (this.wordCount > 70)
      throw new ArithmeticException(StringResolver.Decode(-75925409));
    this.words = new uint[70];
    int index1 = a.Length - 1;
    int index2 = 0;
    while (index1 >= 3)
    {
      this.words[index2] = (uint) ((int) a[index1 - 3] << 24 | (int) a[index1 - 2] << 16 | (int) a[index1 - 1] << 8) | (uint) a[index1];
      index1 -= 4;
      ++index2;
    }
    switch (num1)
    {
      case 1:
        this.words[this.wordCount - 1] = (uint) a[0];
        break;
      case 2:
        this.words[this.wordCount - 1] = (uint) ((int) a[0] << 8) | (uint) a[1];
        break;
      case 3:
        this.words[this.wordCount - 1] = (uint) ((int) a[0] << 16 | (int) a[1] << 8) | (uint) a[2];
        break;
    }
    while (this.wordCount > 1 && (int) this.words[this.wordCount - 1] == 0)
      --this.wordCount;
  }

  private LargeInteger(ulong a)
  {
    this.words = new uint[70];
    this.wordCount = 0;
    for (; a != 0UL && this.wordCount < 70; ++this.wordCount)
    {
      this.words[this.wordCount] = (uint) (a & (ulong) uint.MaxValue);
      a >>= 32;
    }
    if (a != 0UL || (int) this.words[69] < 0)
      throw new ArithmeticException(StringResolver.Decode(-75925362));
    if (this.wordCount != 0)
      return;
    this.wordCount = 1;
  }

  /// <summary>
  /// Returns the low 32 bits reinterpreted as int; higher words are ignored, so large values are
  /// truncated.
  /// </summary>
  internal int ToInt32()
  {
    return (int) this.words[0];
  }

  /// <summary>
  /// A negative operand is smaller than a non-negative one. With equal signs, the words are
  /// compared as unsigned values from the highest used index down, which orders two's-complement
  /// values of the same sign correctly. Equal values give false.
  /// </summary>
  public static bool operator <(LargeInteger a, LargeInteger c)
  {
    int index1 = 69;
    if (((int) a.words[index1] & int.MinValue) != 0 && ((int) c.words[index1] & int.MinValue) == 0)
      return true;
    if (((int) a.words[index1] & int.MinValue) == 0 && ((int) c.words[index1] & int.MinValue) != 0)
      return false;
    int num = ((a.wordCount > c.wordCount ? a.wordCount : c.wordCount) - 1);
    for (; num >= 0 && a.words[num] == c.words[num]; --num)
      ;
    return num >= 0 && a.words[num] < c.words[num];
  }

  /// <summary>
  /// Two's-complement negation across all 70 words: invert, then add 1 with carry. Zero
  /// short-circuits to a new zero. For any other value the sign bit must flip; only the most
  /// negative value keeps it, having no positive counterpart, so that case throws. Example: 1
  /// becomes 70 words of 0xFFFFFFFF with wordCount 70.
  /// </summary>
  public static LargeInteger operator -(LargeInteger a)
  {
    if (a.wordCount == 1 && (int) a.words[0] == 0)
      return new LargeInteger();
    LargeInteger result = new LargeInteger(a);
    for (int index = 0; index < 70; ++index)
      result.words[index] = ~a.words[index];
    long num;
    long carry = 1L;
    for (int index = 0; carry != 0L && index < 70; ++index)
    {
      num = (long) result.words[index] + 1L;
      result.words[index] = (uint) (num & (long) uint.MaxValue);
      carry = num >> 32;
    }
    if (((int) a.words[69] & int.MinValue) == ((int) result.words[69] & int.MinValue))
      throw new ArithmeticException(StringResolver.Decode(-75925389));
    result.wordCount = 70;
    while (result.wordCount > 1 && (int) result.words[result.wordCount - 1] == 0)
      --result.wordCount;
    return result;
  }

  /// <summary>
  /// Remainder with the sign of the dividend, computed on magnitudes. Both operands are made
  /// non-negative and divided, and the remainder is negated back if a was negative. Example: -7 % 3
  /// gives 1 on magnitudes and is returned as -1. If |a| &lt; |c|, the result is a copy of the
  /// original a, sign included. The quotient is computed and then discarded.
  /// </summary>
  public static LargeInteger operator %(LargeInteger a, LargeInteger c)
  {
    LargeInteger quotient = new LargeInteger();
    LargeInteger remainder = new LargeInteger(a);
    int index = 69;
    bool flag = false;
    if (((int) a.words[index] & int.MinValue) != 0)
    {
      a = -a;
      flag = true;
    }
    if (((int) c.words[index] & int.MinValue) != 0)
      c = -c;
    if (a < c)
      return remainder;
    // A zero divisor also takes the single-word path, where the unsigned division throws
    // DivideByZeroException.
    if (c.wordCount == 1)
      LargeInteger.DivideBySingleWord(a, c, quotient, remainder);
    else
      LargeInteger.DivideMultiWord(a, c, quotient, remainder);
    return flag ? -remainder : remainder;
  }

  public static implicit operator LargeInteger(long a) => new LargeInteger(a);

  public static implicit operator LargeInteger(ulong a) => new LargeInteger(a);

  public static implicit operator LargeInteger(int a) => new LargeInteger((long) a);

  public static implicit operator LargeInteger(uint a) => new LargeInteger((ulong) a);

  /// <summary>
  /// Subtracts 1 with borrow, stopping at the first word that does not underflow, and widens
  /// wordCount to cover every word touched. Example: 0 borrows through all 70 words and becomes -1
  /// with wordCount 70. Only a negative input can overflow, by changing its sign bit, which happens
  /// for the most negative value.
  /// </summary>
  public static LargeInteger operator --(LargeInteger a)
  {
    LargeInteger result = new LargeInteger(a);
    bool flag = true;
    int index1 = 0;
    for (; flag && index1 < 70; ++index1)
    {
      long num = (long) result.words[index1] - 1L;
      result.words[index1] = (uint) (num & (long) uint.MaxValue);
      if (num >= 0L)
        flag = false;
    }
    if (index1 > result.wordCount)
      result.wordCount = index1;
    while (result.wordCount > 1 && (int) result.words[result.wordCount - 1] == 0)
      --result.wordCount;
    int index2 = 69;
    if (((int) a.words[index2] & int.MinValue) != 0 && ((int) result.words[index2] & int.MinValue) != ((int) a.words[index2] & int.MinValue))
      throw new ArithmeticException(StringResolver.Decode(-75925476));
    return result;
  }

  /// <summary>
  /// Shifts a copy in place over its 70 words; bits carried past words[69] are dropped rather than
  /// reported.
  /// </summary>
  public static LargeInteger operator <<(LargeInteger a, int c)
  {
    LargeInteger result = new LargeInteger(a);
    result.wordCount = LargeInteger.ShiftLeft(result.words, c);
    return result;
  }

  /// <summary>
  /// Multiplies magnitudes by schoolbook long multiplication and applies the sign at the end,
  /// negating when exactly one operand was negative.
  /// </summary>
  public static LargeInteger operator *(LargeInteger a, LargeInteger c)
  {
    int index1 = 69;
    bool flag1 = false;
    bool flag2 = false;
    // If negating an operand throws, as it does for the most negative value, the exception is
    // caught. That operand then keeps its original words while its flag stays set.
    try
    {
      if (((int) a.words[index1] & int.MinValue) != 0)
      {
        flag1 = true;
        a = -a;
      }
      if (((int) c.words[index1] & int.MinValue) != 0)
      {
        flag2 = true;
        c = -c;
      }
    }
    catch (Exception)
    {
    }
    LargeInteger result = new LargeInteger();
    try
    {
      // Each non-zero word of a is multiplied by every word of c and added into result starting at
      // the same offset, with the final carry landing in word index2 + c.wordCount. A write past
      // words[69] throws, and that is turned into ArithmeticException.
      for (int index2 = 0; index2 < a.wordCount; ++index2)
      {
        if ((int) a.words[index2] != 0)
        {
          ulong num = 0;
          int index3 = 0;
          for (int index4 = index2; index3 < c.wordCount; ++index4)
          {
            ulong a1 = (ulong) a.words[index2] * (ulong) c.words[index3] + (ulong) result.words[index4] + num;
            result.words[index4] = (uint) (a1 & (ulong) uint.MaxValue);
            num = a1 >> 32;
            ++index3;
          }
          if (num != 0UL)
            result.words[index2 + c.wordCount] = (uint) num;
        }
      }
    }
    catch (Exception)
    {
      throw new ArithmeticException(StringResolver.Decode(-75925465));
    }
    result.wordCount = a.wordCount + c.wordCount;
    if (result.wordCount > 70)
      result.wordCount = 70;
    while (result.wordCount > 1 && (int) result.words[result.wordCount - 1] == 0)
      --result.wordCount;
    // A set top bit means the magnitude product does not fit. The exception is when the signs
    // differ and the product is exactly the most negative value (top word 0x80000000, all lower
    // words zero). That value is already the correct negative result and is returned without
    // negation.
    if (((int) result.words[index1] & int.MinValue) != 0)
    {
      if (flag1 != flag2 && (int) result.words[index1] == int.MinValue)
      {
        if (result.wordCount == 1)
          return result;
        bool flag4 = true;
        for (int index5 = 0; index5 < result.wordCount - 1 && flag4; ++index5)
        {
          if ((int) result.words[index5] != 0)
            flag4 = false;
        }
        if (flag4)
          return result;
      }
      throw new ArithmeticException(StringResolver.Decode(-75925465));
    }
    return flag1 != flag2 ? -result : result;
  }

  /// <summary>
  /// Long division by a divisor of at least two words, in the style of Knuth's Algorithm D. Both
  /// operands are shifted left until the divisor's top bit is set. Each quotient digit is then
  /// estimated from the top two dividend words divided by the divisor's top word, and corrected
  /// using the next divisor word. A window of divisor.wordCount + 1 dividend words is checked by
  /// multiplying back, lowered while the product is too large, and replaced by the difference.
  /// Example: a 4-word dividend and a 2-word divisor give 5 - 2 = 3 quotient digits.
  /// </summary>
  private static void DivideMultiWord(LargeInteger a, LargeInteger c, LargeInteger e, LargeInteger i)
  {
    uint[] quotientDigits = new uint[70];
    // One extra word, so the normalising shift cannot push bits out of the dividend.
    int dividendLength = a.wordCount + 1;
    uint[] dividend = new uint[dividendLength];
    uint mask = 2147483648U;
    uint topWord = c.words[c.wordCount - 1];
    int shift = 0;
    int digitCount = 0;
    for (; mask != 0U && (topWord & mask) == 0U; mask >>= 1)
      ++shift;
    for (int index = 0; index < a.wordCount; ++index)
      dividend[index] = a.words[index];
    LargeInteger.ShiftLeft(dividend, shift);
    LargeInteger divisor = c << shift;
    int steps = dividendLength - divisor.wordCount;
    int top = dividendLength - 1;
    ulong divisorHigh = (ulong) divisor.words[divisor.wordCount - 1];
    ulong divisorNext = (ulong) divisor.words[divisor.wordCount - 2];
    int windowLength = divisor.wordCount + 1;
    uint[] windowWords = new uint[windowLength];
    for (; steps > 0; --steps)
    {
      ulong num5 = ((ulong) dividend[top] << 32) + (ulong) dividend[top - 1];
      ulong num6 = num5 / divisorHigh;
      ulong num7 = num5 % divisorHigh;
      bool flag = false;
      while (!flag)
      {
        flag = true;
        // The estimate is lowered while it equals 2^32 or the two-word check exceeds the next
        // dividend word. Refinement stops once the running remainder reaches 2^32.
        if (num6 == 4294967296UL || num6 * divisorNext > (num7 << 32) + (ulong) dividend[top - 2])
        {
          --num6;
          num7 += divisorHigh;
          if (num7 < 4294967296UL)
            flag = false;
        }
      }
      // Copies the window most significant first, matching the word-array constructor; the
      // write-back below reverses that mapping.
      for (int index = 0; index < windowLength; ++index)
        windowWords[index] = dividend[top - index];
      LargeInteger part = new LargeInteger(windowWords);
      LargeInteger product = divisor * (LargeInteger) (long) num6;
      for (; product > part; product -= divisor)
        --num6;
      LargeInteger difference = part - product;
      for (int index = 0; index < windowLength; ++index)
        dividend[top - index] = difference.words[divisor.wordCount - index];
      // Digits come out most significant first and are reversed into e below.
      quotientDigits[digitCount++] = (uint) num6;
      --top;
    }
    e.wordCount = digitCount;
    int index6 = 0;
    int index7 = e.wordCount - 1;
    for (; index7 >= 0; --index7)
    {
      e.words[index6] = quotientDigits[index7];
      ++index6;
    }
    for (; index6 < 70; ++index6)
      e.words[index6] = 0U;
    while (e.wordCount > 1 && (int) e.words[e.wordCount - 1] == 0)
      --e.wordCount;
    if (e.wordCount == 0)
      e.wordCount = 1;
    // Undoes the normalising shift, so the remaining low dividend words hold the true remainder.
    i.wordCount = LargeInteger.ShiftRight(dividend, shift);
    int index8 = 0;
    for (; index8 < i.wordCount; ++index8)
      i.words[index8] = dividend[index8];
    for (; index8 < 70; ++index8)
      i.words[index8] = 0U;
  }

  /// <summary>
  /// Word-by-word subtraction with borrow over the longer operand. A final borrow means the result
  /// is negative, so the upper words are filled with ones and wordCount becomes 70. Example: 5 - 7
  /// leaves 0xFFFFFFFE in words[0] with a borrow, giving -2. Overflow is only possible when the
  /// operands' signs differ, and is reported when the result's sign then differs from a's.
  /// </summary>
  public static LargeInteger operator -(LargeInteger a, LargeInteger c)
  {
    LargeInteger result = new LargeInteger();
    result.wordCount = a.wordCount > c.wordCount ? a.wordCount : c.wordCount;
    long num1 = 0;
    for (int index = 0; index < result.wordCount; ++index)
    {
      long num2 = (long) a.words[index] - (long) c.words[index] - num1;
      result.words[index] = (uint) (num2 & (long) uint.MaxValue);
      num1 = num2 < 0L ? 1L : 0L;
    }
    if (num1 != 0L)
    {
      for (int index = result.wordCount; index < 70; ++index)
        result.words[index] = uint.MaxValue;
      result.wordCount = 70;
    }
    while (result.wordCount > 1 && (int) result.words[result.wordCount - 1] == 0)
      --result.wordCount;
    int index1 = 69;
    return ((int) a.words[index1] & int.MinValue) == ((int) c.words[index1] & int.MinValue) || ((int) result.words[index1] & int.MinValue) == ((int) a.words[index1] & int.MinValue) ? result : throw new ArithmeticException();
  }

  public static bool operator >(LargeInteger a, LargeInteger c)
  {
    int index1 = 69;
    if (((int) a.words[index1] & int.MinValue) != 0 && ((int) c.words[index1] & int.MinValue) == 0)
      return false;
    if (((int) a.words[index1] & int.MinValue) == 0 && ((int) c.words[index1] & int.MinValue) != 0)
      return true;
    int num = ((a.wordCount > c.wordCount ? a.wordCount : c.wordCount) - 1);
    for (; num >= 0 && a.words[num] == c.words[num]; --num)
      ;
    return num >= 0 && a.words[num] > c.words[num];
  }

  /// <summary>
  /// Shifts the whole array right by c bits in place, in passes of at most 32 bits. In each pass,
  /// every word moves its own bits down and takes in the low bits of the word above, shifted up by
  /// 32 minus the pass size. A 32-bit pass moves every word down one place. Returns the trimmed
  /// length.
  /// </summary>
  private static int ShiftRight(uint[] a, int c)
  {
    int length = a.Length;
    for (; length > 1 && (int) a[length - 1] == 0; --length)
      ;
    int index1 = c;
    int num1 = 32;
    int num2 = 0;
    while (index1 > 0)
    {
      if (index1 < num1)
      {
        num1 = index1;
        num2 = 32 - num1;
      }
      ulong num3 = 0;
      for (int index2 = length - 1; index2 >= 0; --index2)
      {
        ulong num4 = (ulong) a[index2] >> num1;
        ulong num5 = num4 | num3;
        num3 = (ulong) a[index2] << num2;
        a[index2] = (uint) num5;
      }
      index1 -= num1;
    }
    for (; length > 1 && (int) a[length - 1] == 0; --length)
      ;
    return length;
  }

  /// <summary>
  /// Divides by one 32-bit word from the top down. The remainder so far and the next word form a
  /// 64-bit value that is divided by c.words[0]; each step yields one quotient digit and leaves the
  /// new remainder in the current word. Example: words [5, 1] divided by 2 skip the first digit
  /// because 1 &lt; 2, then (1 &lt;&lt; 32) + 5 gives digit 0x80000002 and remainder 1.
  /// </summary>
  private static void DivideBySingleWord(LargeInteger a, LargeInteger c, LargeInteger e, LargeInteger i)
  {
    uint[] numArray = new uint[70];
    int index1 = 0;
    for (int index2 = 0; index2 < 70; ++index2)
      i.words[index2] = a.words[index2];
    i.wordCount = a.wordCount;
    while (i.wordCount > 1 && (int) i.words[i.wordCount - 1] == 0)
      --i.wordCount;
    ulong zbw1 = (ulong) c.words[0];
    int index3 = i.wordCount - 1;
    ulong a1 = (ulong) i.words[index3];
    if (a1 >= zbw1)
    {
      ulong num = a1 / zbw1;
      numArray[index1++] = (uint) num;
      i.words[index3] = (uint) (a1 % zbw1);
    }
    int index4 = index3 - 1;
    while (index4 >= 0)
    {
      a1 = ((ulong) i.words[index4 + 1] << 32) + (ulong) i.words[index4];
      ulong num = a1 / zbw1;
      numArray[index1++] = (uint) num;
      // The higher word has been folded into the digit, so it is cleared and only the new
      // remainder stays in i.
      i.words[index4 + 1] = 0U;
      i.words[index4--] = (uint) (a1 % zbw1);
    }
    e.wordCount = index1;
    int index5 = 0;
    int index6 = e.wordCount - 1;
    for (; index6 >= 0; --index6)
    {
      e.words[index5] = numArray[index6];
      ++index5;
    }
    for (; index5 < 70; ++index5)
      e.words[index5] = 0U;
    while (e.wordCount > 1 && (int) e.words[e.wordCount - 1] == 0)
      --e.wordCount;
    if (e.wordCount == 0)
      e.wordCount = 1;
    while (i.wordCount > 1 && (int) i.words[i.wordCount - 1] == 0)
      --i.wordCount;
  }

  /// <summary>
  /// Shifts left in place in passes of at most 32 bits, carrying each word's overflow into the next
  /// one. A leftover carry is appended as a new word only while the array has room. Example: a
  /// shift of 40 runs a 32-bit pass and then an 8-bit pass. Returns the new length.
  /// </summary>
  private static int ShiftLeft(uint[] a, int c)
  {
    int length = a.Length;
    for (; length > 1 && (int) a[length - 1] == 0; --length)
      ;
    int num1 = c;
    int a1 = 32;
    while (num1 > 0)
    {
      if (num1 < a1)
        a1 = num1;
      ulong num2 = 0;
      for (int index = 0; index < length; ++index)
      {
        ulong num3 = (ulong) a[index] << a1;
        ulong num4 = num3 | num2;
        a[index] = (uint) (num4 & (ulong) uint.MaxValue);
        num2 = num4 >> 32;
      }
      if (num2 != 0UL && length + 1 <= a.Length)
      {
        a[length] = (uint) num2;
        ++length;
      }
      num1 -= a1;
    }
    return length;
  }
}
