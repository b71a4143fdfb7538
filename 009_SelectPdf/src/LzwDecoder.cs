/*
 * Decompresses LZW data by reading variable-width codes of 9 to 12 bits and expanding them through
 * a dictionary of prefix chains. Open saves the input position, and Close restores it and drops
 * the table. AllocateTable fills the 256 single-byte entries, and ResetState detects the bit
 * packing order, wipes the learned entries and resets the code width. Decode, DecodeRow and
 * DecodeTail all dispatch to the MSB-first or LSB-first path. Each path fills the caller's buffer
 * exactly and carries a partly written string into the next call through pendingCode and
 * pendingLength.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;

/// <summary>LZW data decompress filter</summary>
internal sealed class LzwDecoder: PredictorDecoder
{
  /// <summary>
  /// Set by ResetState when the first code is packed least significant bit first. It then selects
  /// DecodeLsbFirst until Open clears it.
  /// </summary>
  private bool reversedBitOrder;
  /// <summary>
  /// Current code width in bits: 9 after a reset or clear code, grown by one each time nextCode
  /// passes codeLimit, and capped at 12.
  /// </summary>
  private short codeLength;
  private short initialLimit;
  /// <summary>
  /// Bits read from the input but not yet returned as codes; bitCount says how many of them are
  /// still unconsumed.
  /// </summary>
  private int bitBuffer;
  private int bitCount;
  /// <summary>
  /// Input position captured by Open so that Close can put BitInput back where it was.
  /// </summary>
  private int savedPosition;
  private int codeMask;
  /// <summary>
  /// Number of characters of pendingCode's string already written when the previous call ran out of
  /// buffer space; zero when nothing is pending.
  /// </summary>
  private int pendingLength;
  /// <summary>
  /// Input bits still available for codes: set to BitInput.Remaining times 8, and lowered by each
  /// code read while checkBounds is true.
  /// </summary>
  private int bitsLeft;
  /// <summary>
  /// Keeps ResetState from repeating the LSB-first setup on a stream already detected as LSB-first;
  /// cleared when the first bytes look MSB-first.
  /// </summary>
  private bool orderDetected;
  private int pendingCode;
  /// <summary>
  /// Code read just before the current one, used as the prefix of the next dictionary entry; -1
  /// right after ResetState.
  /// </summary>
  private int previousCode;
  /// <summary>
  /// Next free dictionary slot. It starts at 258 because 0 to 255 are single bytes and 256 and 257
  /// are the clear and end codes.
  /// </summary>
  private int nextCode;
  /// <summary>
  /// Once nextCode exceeds this value, the code width grows by one bit.
  /// </summary>
  private int codeLimit;
  /// <summary>
  /// Dictionary indexed by code. Each entry links to its prefix, so a string is read backwards from
  /// its last character.
  /// </summary>
  private LzwDecoder.TableEntry[] table;
  private LzwDecoder.OverflowEntry[] overflow;
  /// <summary>
  /// When true, ReadCode checks bitsLeft and reports code 257 instead of reading past the input;
  /// the constructor always sets it.
  /// </summary>
  private bool checkBounds;

  // Constructor
  public LzwDecoder(PdmDecoder input, DecoderState state, string name)
    : base(input, state, name)
  {
    checkBounds = true;
  }

  // Methods
  public override bool Open()
  {
    // Drops any existing table so Prepare allocates a fresh one, and forgets the detected bit
    // order.
    table = (LzwDecoder.TableEntry[]) null;
    orderDetected = false;
    overflow = (LzwDecoder.OverflowEntry[]) null;
    savedPosition = BitInput.Position;
    reversedBitOrder = false;
    this.SetOptions((DecodeOptions) null);
    return true;
  }

  [SpecialName]
  public override bool SupportsReset() => true;

  public override bool Reset(short predictor) => this.ResetState(predictor);

  public override void Close()
  {
    this.ReleaseTables();
    // Restores the input position saved by Open.
    BitInput.Position = savedPosition;
  }

  public override bool Prepare() => this.AllocateTable();

  public override bool Decode(
    byte[] buffer,
    int offset,
    int count,
    short predictor)
  {
    if (reversedBitOrder)
      return this.DecodeLsbFirst(buffer, offset, count, predictor);
    return this.DecodeMsbFirst(buffer, offset, count, predictor);
  }

  public override bool DecodeRow(
    byte[] buffer,
    int offset,
    int count,
    short predictor)
  {
    if (reversedBitOrder)
      return this.DecodeLsbFirst(buffer, offset, count, predictor);
    return this.DecodeMsbFirst(buffer, offset, count, predictor);
  }

  public override bool DecodeTail(
    byte[] buffer,
    int offset,
    int count,
    short predictor)
  {
    if (reversedBitOrder)
      return this.DecodeLsbFirst(buffer, offset, count, predictor);
    return this.DecodeMsbFirst(buffer, offset, count, predictor);
  }

  private bool AllocateTable()
  {
    if (table == null)
    {
      // Allocated once and then reused: 258 fixed entries plus the 4861 that ResetState and the
      // clear code wipe give exactly 5119 slots.
      table = new LzwDecoder.TableEntry[5119];
      // Counts down from 255 to 0 so every byte value becomes a one-character string whose prefix
      // of -1 ends any chain walk.
      int index = 0xff;
      int current;
      do
      {
        table[index].character = (byte) index;
        table[index].firstCharacter = (byte) index;
        table[index].length = (short) 1;
        table[index].prefix = -1;
        current = index;
        index = current - 1;
      }
      while (current != 0);
      // Zeroes entries 256 and 257, the clear and end codes, so they have length 0.
      Array.Clear((Array) table, 256, 2);
    }
    return true;
  }

  private bool ResetState(short predictor)
  {
    if (table == null)
      SetupTable();
    // A clear code 256 packed LSB-first at 9 bits gives a first byte of 0 and sets bit 0 of the
    // second byte; MSB-first packing puts its high bit into the first byte instead.
    if ((int) BitInput.Buffer[0] == 0 && ((int) BitInput.Buffer[1] & 1) != 0)
    {
      if (!orderDetected)
      {
        reversedBitOrder = true;
        SetupTable();
        orderDetected = true;
      }
      initialLimit = (short) 511;
    }
    else
    {
      initialLimit = (short) 510;
      orderDetected = false;
    }
    // Returns to 9-bit codes, empties the bit buffer and drops any half-written string.
    codeLength = (short) 9;
    bitCount = 0;
    bitBuffer = 0;
    pendingLength = 0;
    codeMask = 511;
    bitsLeft = BitInput.Remaining << 3;
    nextCode = 258;
    // Starting at 258 and clearing 4861 entries reaches the end of the table, so every learned
    // string is forgotten.
    Array.Clear((Array) table, nextCode, 4861);
    // With no previous code, any first code other than 256 or 257 fails the prefix check in the
    // decode loop, so the stream must begin with a clear code.
    previousCode = -1;
    codeLimit = codeMask - 1;
    return true;
  }

  /// <summary>
  /// Fills exactly count bytes at offset and returns true. It returns false when the end code or
  /// the end of input comes first, or when a code breaks the dictionary checks.
  /// </summary>
  private bool DecodeMsbFirst(byte[] buffer, int offset, int count, short predictor)
  {
    // Finishes a string cut off by the previous call before reading new codes. Example: a
    // 5-character string cut after 2 leaves pendingLength 2; with count 10 the remaining length is
    // 3, offset moves 3 ahead, and the chain walk writes the last 3 characters backwards.
    while (pendingLength > 0)
    {
      int index = pendingCode;
      int length = (int) table[index].length - pendingLength;
      // Still too long for this buffer: walks from the end of the string to the slice that fits,
      // writes it backwards and keeps the string pending with pendingLength raised by count.
      if (length > count)
      {
        pendingLength += count;
        do
        {
          index = table[index].prefix;
          --length;
        }
        while (length > count && index != -1);
        if (index != -1)
        {
          int position = count;
          do
          {
            --position;
            buffer[offset + position] = table[index].character;
            index = table[index].prefix;
          }
          while (--count != 0 && index != -1);
        }
        return true;
      }
      offset += length;
      count -= length;
      int back = 0;
      do
      {
        --back;
        byte character = table[index].character;
        index = table[index].prefix;
        buffer[offset + back] = character;
      }
      while (--length != 0 && index != -1);
      pendingLength = 0;
    }
    while (count > 0)
    {
      short code;
      this.ReadCode(out code, false);
      // End code: stops reading, and the check after the loop fails the call if the buffer is not
      // full.
      if ((int) code == 257)
        break;
      // Clear code: forgets learned strings and goes back to 9-bit codes; the code after it is
      // written as a single byte.
      if ((int) code == 256)
      {
        nextCode = 258;
        Array.Clear((Array) table, nextCode, 4861);
        codeLength = (short) 9;
        codeMask = 511;
        codeLimit = codeMask - 1;
        this.ReadCode(out code, false);
        if ((int) code == 257)
          break;
        // A second clear code in a row has nothing to output and fails the call.
        if ((int) code == 256)
          return false;
        buffer[offset] = (byte) code;
        ++offset;
        --count;
        previousCode = (int) code;
      }
      else
      {
        int current = (int) code;
        // Every other code adds one entry built from previousCode, even when the code itself is a
        // literal. The bounds checks fail the call instead of overrunning the table.
        if (nextCode < 0 || nextCode >= 5119)
          return false;
        table[nextCode].prefix = previousCode;
        if (table[nextCode].prefix < 0 || table[nextCode].prefix >= 5119)
          return false;
        table[nextCode].firstCharacter = table[table[nextCode].prefix].firstCharacter;
        table[nextCode].length = (short) ((int) table[table[nextCode].prefix].length + 1);
        // If the code already exists, the new entry ends with the first character of that code's
        // string. If the code equals nextCode, the string being defined, it ends with its own
        // first character. Example: previous string AB and code equal to nextCode gives ABA.
        table[nextCode].character = current < nextCode ? table[current].firstCharacter : table[nextCode].firstCharacter;
        // On the MSB-first path the width grows once entry 510 is added. That is one entry earlier
        // than the LSB-first path, which waits for entry 511.
        if (++nextCode > codeLimit)
        {
          if (++codeLength > (short) 12)
            codeLength = (short) 12;
          codeMask = LzwDecoder.MaskFor((int) codeLength);
          codeLimit = codeMask - 1;
        }
        previousCode = (int) code;
        // Multi-character string: written backwards from its last character by walking the prefix
        // chain.
        if ((int) code >= 256)
        {
          int length = (int) table[current].length;
          // Length 0 marks a code that is not yet defined.
          if (length == 0)
            return false;
          // The string does not fit: walks to the prefix whose length fits, writes those first
          // count characters, and keeps the code pending so the next call writes the rest.
          if (length > count)
          {
            pendingCode = (int) code;
            do
            {
              current = table[current].prefix;
            }
            while (current != -1 && table[current].length > count);
            if (current != -1)
            {
              pendingLength = count;
              int position = count;
              do
              {
                --position;
                buffer[offset + position] = table[current].character;
                current = table[current].prefix;
              }
              while (--count != 0 && current != -1);
            }
            break;
          }
          int index = length;
          do
          {
            --index;
            byte character = table[current].character;
            current = table[current].prefix;
            buffer[offset + index] = character;
          }
          while (current != -1 && index > 0);
          if (current != -1)
            break;
          offset += length;
          count -= length;
        }
        else
        {
          buffer[offset] = (byte) code;
          ++offset;
          --count;
        }
      }
    }
    // Any shortfall, whether from the end code or from running out of input bits, fails the call.
    if (count > 0)
      return false;
    return true;
  }

  /// <summary>
  /// Same decoding as DecodeMsbFirst, but it reads codes through ReadCodeLsbFirst and widens codes
  /// one entry later.
  /// </summary>
  private bool DecodeLsbFirst(byte[] buffer, int offset, int count, short predictor)
  {
    while (pendingLength > 0)
    {
      int index = pendingCode;
      int length = (int) table[index].length - pendingLength;
      if (length > count)
      {
        pendingLength += count;
        do
        {
          index = table[index].prefix;
          --length;
        }
        while (length > count && index != -1);
        if (index != -1)
        {
          int position = count;
          do
          {
            --position;
            buffer[offset + position] = table[index].character;
            index = table[index].prefix;
          }
          while (--count != 0 && index != -1);
        }
        return true;
      }
      offset += length;
      count -= length;
      int back = 0;
      do
      {
        --back;
        buffer[offset + back] = table[index].character;
        index = table[index].prefix;
      }
      while (--length != 0 && index != -1);
      pendingLength = 0;
    }
    while (count > 0)
    {
      short code;
      this.ReadCode(out code, true);
      if ((int) code == 257)
        break;
      if ((int) code == 256)
      {
        nextCode = 258;
        Array.Clear((Array) table, nextCode, 4861);
        codeLength = (short) 9;
        codeMask = 511;
        // Here codeLimit equals codeMask, so 9-bit codes last until nextCode passes 511.
        codeLimit = codeMask;
        this.ReadCode(out code, true);
        if ((int) code == 257)
          break;
        if ((int) code == 256)
          return false;
        buffer[offset] = (byte) code;
        ++offset;
        --count;
        previousCode = (int) code;
      }
      else
      {
        int current = (int) code;
        if (nextCode < 0 || nextCode >= 5119)
          return false;
        table[nextCode].prefix = previousCode;
        if (table[nextCode].prefix < 0 || table[nextCode].prefix >= 5119)
          return false;
        table[nextCode].firstCharacter = table[table[nextCode].prefix].firstCharacter;
        table[nextCode].length = (short) ((int) table[table[nextCode].prefix].length + 1);
        table[nextCode].character = current < nextCode ? table[current].firstCharacter : table[nextCode].firstCharacter;
        if (++nextCode > codeLimit)
        {
          if (++codeLength > (short) 12)
            codeLength = (short) 12;
          codeMask = LzwDecoder.MaskFor((int) codeLength);
          codeLimit = codeMask;
        }
        previousCode = (int) code;
        if ((int) code >= 256)
        {
          int start = offset;
          if (table[current].length == 0)
            return false;
          if ((int) table[current].length > count)
          {
            pendingCode = (int) code;
            do
            {
              current = table[current].prefix;
            }
            while (current != -1 && (int) table[current].length > count);
            if (current != -1)
            {
              pendingLength = count;
              int position = count;
              do
              {
                --position;
                buffer[offset + position] = table[current].character;
                current = table[current].prefix;
              }
              while (--count != 0 && current != -1);
            }
            break;
          }
          // Advances past the whole string first, then fills it backwards from the new offset down
          // to start.
          offset += (int) table[current].length;
          count -= (int) table[current].length;
          int index = offset;
          while (--index >= start)
          {
            buffer[index] = table[current].character;
            current = table[current].prefix;
            if (current == -1)
              break;
          }
        }
        else
        {
          buffer[offset] = (byte) code;
          ++offset;
          --count;
        }
      }
    }
    if (count > 0)
      return false;
    return true;
  }

  private void ReleaseTables()
  {
    table = (LzwDecoder.TableEntry[]) null;
    overflow = (LzwDecoder.OverflowEntry[]) null;
  }
  private static int MaskFor(int bits) => (1 << bits) - 1;

  /// <summary>
  /// Reads the next code at the current width in the requested bit order.
  /// </summary>
  private void ReadCode(out short code, bool lsbFirst)
  {
    if (checkBounds)
    {
      if (bitsLeft < (int) codeLength)
      {
        // Fewer bits are left than one code needs, so this reports the end code and the decode
        // loops stop.
        code = (short) 257;
      }
      else
      {
        if (lsbFirst)
          this.ReadCodeLsbFirst(out code);
        else
          this.ReadCodeMsbFirst(out code);
        bitsLeft -= (int) codeLength;
      }
    }
    else if (lsbFirst)
      this.ReadCodeLsbFirst(out code);
    else
      this.ReadCodeMsbFirst(out code);
  }

  private void ReadCodeMsbFirst(out short code)
  {
    // Because codeLength is at least 9, fewer than 8 bits remain after each code, so every call
    // takes one new byte and takes a second only if still short. Example at 9 bits from empty: 8
    // bits, then 16; the code is bits 15 to 7, and 7 bits remain.
    bitBuffer = bitBuffer << 8 | (int) BitInput.Buffer[BitInput.BufferLength];
    ++BitInput.BufferLength;
    bitCount += 8;
    if (bitCount < (int) codeLength)
    {
      bitBuffer = bitBuffer << 8 | (int) BitInput.Buffer[BitInput.BufferLength];
      ++BitInput.BufferLength;
      bitCount += 8;
    }
    // Takes the oldest codeLength unconsumed bits, which sit just above the leftover bits;
    // codeMask drops older bits that were already returned.
    code = (short) (bitBuffer >> bitCount - (int) codeLength & codeMask);
    bitCount -= (int) codeLength;
  }

  private void ReadCodeLsbFirst(out short code)
  {
    // New bytes go above the bits already held, so the next code is always in the low bits.
    bitBuffer |= (int) BitInput.Buffer[BitInput.BufferLength] << bitCount;
    ++BitInput.BufferLength;
    bitCount += 8;
    if (bitCount < (int) codeLength)
    {
      bitBuffer |= (int) BitInput.Buffer[BitInput.BufferLength] << bitCount;
      ++BitInput.BufferLength;
      bitCount += 8;
    }
    // Takes the low codeLength bits and shifts them out, keeping the remaining bits aligned at bit
    // 0.
    code = (short) (bitBuffer & codeMask);
    bitBuffer >>= (int) codeLength;
    bitCount -= (int) codeLength;
  }

  // Nested Types
  private struct TableEntry
  {
    /// <summary>
    /// Entry for this string without its last character; -1 marks a single-byte root.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public int prefix;
    /// <summary>
    /// Number of characters in the string; 0 for an undefined entry.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public short length;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public byte character;
    /// <summary>
    /// First character of the string, copied down the chain so a new entry can take it without a
    /// walk.
    /// </summary>
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public byte firstCharacter;
  }

  private struct OverflowEntry
  {
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public int start;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public short span;
  }
}
