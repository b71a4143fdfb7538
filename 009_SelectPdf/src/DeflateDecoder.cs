/*
 * Decodes a deflate stream, optionally preceded by a zlib header and followed by a four-byte
 * checksum. The constructor checks the header and reads the first block header. Read then fills a
 * circular window of 65535 bytes, decoding stored, fixed or dynamic blocks as needed, and copies
 * decoded bytes out. Bits are read least significant first through a 32-bit buffer that PeekBits,
 * ReadBits, SkipBits and ReadBytes share, and the Huffman tables read through the same methods.
 * Once the last block ends, the trailing checksum is compared with one accumulated over every
 * decoded byte.
 */
using System;
using System.IO;

// decoder for deflate data with an optional zlib header and checksum
internal sealed class DeflateDecoder
{
    #region Private members

    private static readonly int[] RepeatBase;
    private static readonly int[] RepeatExtraBits;
    private static readonly int[] LengthBase;
    private static readonly int[] LengthExtraBits;
    private static readonly int[] DistanceBase;
    private static readonly int[] DistanceExtraBits;

    private Stream input;
    /// <summary>
    /// Holds up to 32 buffered input bits, with the next bit to use in bit 0. bitCount says how
    /// many of them are valid.
    /// </summary>
    private uint bitBuffer;
    private int bitCount;
    private bool noHeader;
    private int windowSize;
    /// <summary>
    /// readPosition and writePosition only grow. Taking either modulo 65535 gives its slot in
    /// window, and their difference is the number of decoded bytes not yet returned by Read.
    /// </summary>
    private long readPosition;
    private long writePosition;
    private bool storedBlock;
    /// <summary>
    /// Bytes still to copy from the current stored block. It is -1 while a compressed block is
    /// active.
    /// </summary>
    private int storedRemaining;
    private HuffmanTable2 literalTable;
    private HuffmanTable2 distanceTable;
    private bool checksumVerified;
    /// <summary>
    /// Accumulated through Adler322.UpdateChecksum and compared with the stream's trailer. A fresh
    /// run starts at 1.
    /// </summary>
    private long checksum = 1L;
    private byte[] readBuffer = new byte[4];
    private byte[] window = new byte[65535];
    /// <summary>
    /// Cleared once a block with its final bit set has been started.
    /// </summary>
    private bool moreBlocks = true;
    /// <summary>
    /// Becomes false when ReadBlockHeader reports no further block. Read then stops decoding and
    /// checks the trailer.
    /// </summary>
    private bool hasMoreData = true;

    #endregion

    #region Constructors

    // constructor
    public DeflateDecoder(Stream input, bool noHeader)
    {
        // A null or zero-length stream is rejected before any header is read.
        if (input == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75756469));
        }

        if (input.Length == 0L)
        {
            throw new ArgumentException(StringResolver.Decode(-75756474));
        }

        this.input = input;
        this.noHeader = noHeader;
        if (!this.noHeader)
        {
            this.ReadZlibHeader();
        }

        // Reading the first block header here leaves the decoder positioned at that block's data
        // before the first Read.
        this.ReadBlockHeader();
    }

    #endregion

    #region Bit reading

    // returns the number of buffered bits
    protected internal int GetBitCount()
    {
        return this.bitCount;
    }

    // returns the remaining input
    protected internal long GetRemainingBitCount()
    {
        return ((this.input.Length - this.input.Position) << 3) + this.bitCount;
    }

    // resets the checksum
    protected void ResetChecksum()
    {
        this.checksum = 1L;
    }

    // adds decoded data to the checksum
    protected void UpdateChecksum(byte[] buffer, int offset, int count)
    {
        Adler322.UpdateChecksum(ref this.checksum, buffer, offset, count);
    }

    // drops the bits up to the next byte boundary
    protected internal void AlignToByte()
    {
        // Drops the partial-byte bits and rounds the count down to a multiple of eight. For
        // example, 13 buffered bits become 8.
        this.bitBuffer >>= this.bitCount & 7;
        this.bitCount &= -8;
    }

    // reads bytes from the bit buffer and then from the input
    protected internal int ReadBytes(byte[] buffer, int offset, int count)
    {
        if (buffer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75756423));
        }

        if (offset < 0 || offset > buffer.Length - 1)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75756428), StringResolver.Decode(-75756541));
        }

        if (count < 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75756071), StringResolver.Decode(-75756076));
        }

        if (count > buffer.Length - offset)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75756148), StringResolver.Decode(-75756133));
        }

        // Raw byte copying is only valid on a byte boundary. Callers align first, as
        // ReadBlockHeader does for stored blocks.
        if ((this.bitCount & 7) != 0)
        {
            throw new NotSupportedException(StringResolver.Decode(-75756122));
        }

        if (count == 0)
        {
            return 0;
        }

        int copied = 0;
        // Whole bytes already sitting in the bit buffer are handed out first, so none are skipped
        // before the stream is read.
        while (this.bitCount > 0 && count > 0)
        {
            buffer[offset++] = (byte)this.bitBuffer;
            this.bitCount -= 8;
            this.bitBuffer >>= 8;
            count--;
            copied++;
        }

        if (count > 0)
        {
            // The input may return fewer bytes than asked for. The caller compares the returned
            // count with what it needed.
            copied += this.input.Read(buffer, offset, count);
        }

        return copied;
    }

    // fills the bit buffer from the input
    protected void FillBitBuffer()
    {
        // Counts the whole free bytes in the 32-bit buffer. For example, with 13 bits held, 4 - 1
        // - 1 = 2 bytes are read, giving 29 bits.
        int needed = 4 - (this.bitCount >> 3) - ((this.bitCount & 7) != 0 ? 1 : 0);
        if (needed == 0)
        {
            return;
        }

        // Each new byte is shifted in above the bits already held, which keeps the order least
        // significant first.
        for (int read = this.input.Read(this.readBuffer, 0, needed), k = 0; k < read; k++)
        {
            this.bitBuffer |= (uint)this.readBuffer[k] << this.bitCount;
            this.bitCount += 8;
        }
    }

    // returns the next bits without consuming them, or -1 at the end of the input
    protected internal int PeekBits(int count)
    {
        if (count < 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75756203), StringResolver.Decode(-75756192));
        }

        if (count > 32)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75756260), StringResolver.Decode(-75756245));
        }

        if (this.bitCount < count)
        {
            this.FillBitBuffer();
        }

        // Still too few bits after a refill means the input has run out, and -1 reports that.
        if (this.bitCount < count)
        {
            return -1;
        }

        // Masks off all but the lowest count bits. For example, count 3 gives mask 0b111.
        uint mask = ~(uint.MaxValue << count);
        return (int)(this.bitBuffer & mask);
    }

    // skips the given number of bits
    protected internal void SkipBits(int count)
    {
        if (count < 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75756855), StringResolver.Decode(-75756192));
        }

        if (count == 0)
        {
            return;
        }

        // The skip goes past the buffered bits. What is left is skipped by moving the stream's
        // position by whole bytes, which needs a seekable input, and then by dropping leftover
        // bits after a refill.
        if (count >= this.bitCount)
        {
            count -= this.bitCount;
            this.bitCount = 0;
            this.bitBuffer = 0u;
            if (count > 0)
            {
                this.input.Position += count >> 3;
                count &= 7;
                if (count > 0)
                {
                    // For example, with 5 bits held and a skip of 20: 15 remain, one whole byte is
                    // skipped by position, and the last 7 bits are dropped from the refilled
                    // buffer.
                    this.FillBitBuffer();
                    this.bitCount -= count;
                    this.bitBuffer >>= count;
                }
            }
        }
        else
        {
            this.bitCount -= count;
            this.bitBuffer >>= count;
        }
    }

    // reads the given number of bits, or returns -1 at the end of the input
    protected internal int ReadBits(int count)
    {
        int value = this.PeekBits(count);
        if (value == -1)
        {
            return -1;
        }

        // Bits are consumed only after PeekBits has confirmed there were enough, so a failed read
        // leaves the buffer unchanged.
        this.bitCount -= count;
        this.bitBuffer >>= count;
        return value;
    }

    // reads a big endian 16 bit value
    protected internal int ReadUInt16BigEndian()
    {
        // Both operands are evaluated left to right, so the first byte read becomes the high byte.
        return this.ReadBits(8) << 8 | this.ReadBits(8);
    }

    // reads a little endian 16 bit value
    protected internal int ReadUInt16LittleEndian()
    {
        // The first byte read becomes the low byte, which matches how stored-block lengths are
        // laid out.
        return this.ReadBits(8) | this.ReadBits(8) << 8;
    }

    // reads a big endian 32 bit value
    protected internal long ReadUInt32BigEndian()
    {
        uint value = (uint)(this.ReadBits(8) << 24) | (uint)(this.ReadBits(8) << 16) | (uint)(this.ReadBits(8) << 8) | (uint)this.ReadBits(8);
        return value;
    }

    #endregion

    #region Headers and tables

    // reads and checks the zlib header
    protected void ReadZlibHeader()
    {
        int header = this.ReadUInt16BigEndian();
        if (header == -1)
        {
            throw new Exception(StringResolver.Decode(-75756860));
        }

        // A valid zlib header read as a big-endian number is divisible by 31. For example, 0x789C
        // = 30876 = 31 × 996.
        if (header % 31 != 0)
        {
            throw new FormatException(StringResolver.Decode(-75756816));
        }

        // Bits 8 to 11 (mask 0x0F00) must hold the compression method 8 (deflate).
        if ((header & 3840) != 2048)
        {
            throw new FormatException(StringResolver.Decode(-75756910));
        }

        // The top four bits give the window size as 2 to the power of that value plus 8. For
        // example, 0x789C has 7 there, giving 32768. Values of 8 or more exceed 65535 and are
        // rejected.
        this.windowSize = (int)Math.Pow(2d, ((header & 61440) >> 12) + 8);
        if (this.windowSize > 65535)
        {
            throw new FormatException(StringResolver.Decode(-75756876));
        }

        // Bit 5 (0x20) marks a preset dictionary, and such streams are refused.
        if ((header & 32) >> 5 == 1)
        {
            throw new NotImplementedException(StringResolver.Decode(-75756938));
        }
    }

    // formats the lowest bits of a value as a binary string
    protected string FormatBits(int value, int count)
    {
        string result = string.Empty;
        for (int k = 0; k < count; k++)
        {
            // A decoded separator is prepended at every eighth bit. Because each bit is prepended
            // after it, the separator ends up to the right of each group of eight, with the lowest
            // bits rightmost.
            if ((k & 7) == 0)
            {
                result = StringResolver.Decode(-75665965) + result;
            }

            result = (value & 1).ToString() + result;
            value >>= 1;
        }

        return result;
    }

    // reads the huffman tables of a dynamic block
    protected void ReadDynamicTables(out HuffmanTable2 literals, out HuffmanTable2 distances)
    {
        // All three counts are read before any is checked, and a -1 from any of them means the
        // input ended.
        int literalCount = this.ReadBits(5);
        int distanceCount = this.ReadBits(5);
        int codeLengthCount = this.ReadBits(4);
        if (literalCount < 0 || (distanceCount < 0 || codeLengthCount < 0))
        {
            throw new FormatException(StringResolver.Decode(-75756994));
        }

        // The literal/length count is stored minus 257 and the distance count minus 1. For
        // example, 29 read here gives 286 literal/length codes.
        literalCount += 257;
        distanceCount++;
        int total = literalCount + distanceCount;
        byte[] lengths = new byte[total];
        byte[] codeLengths = new byte[19];
        // The code-length count is stored minus 4, so between 4 and 19 lengths follow, three bits
        // each.
        codeLengthCount += 4;
        int index = 0;
        while (index < codeLengthCount)
        {
            int length = this.ReadBits(3);
            if (length < 0)
            {
                throw new FormatException(StringResolver.Decode(-75756994));
            }

            // Lengths arrive in the order given by NibblePacker.IndexCache, not in symbol order.
            // Positions not sent stay zero.
            codeLengths[NibblePacker.IndexCache[index++]] = (byte)length;
        }

        HuffmanTable2 codeTable = new HuffmanTable2(codeLengths);
        byte last = 0;
        int symbol;
        index = 0;
        do
        {
            bool done = false;
            // Symbols 0 to 15 are literal code lengths and are stored directly. Each one also
            // becomes the value a later symbol 16 repeats.
            while (((symbol = codeTable.DecodeSymbol(this)) & -16) == 0)
            {
                lengths[index++] = last = (byte)symbol;
                if (index == total)
                {
                    done = true;
                    break;
                }
            }

            if (done)
            {
                break;
            }

            // A negative symbol is a decoding failure from the table.
            if (symbol < 0)
            {
                throw new FormatException(StringResolver.Decode(-75756994));
            }

            // Symbols 17 and 18 repeat zero. Symbol 16 repeats the previous length, so it is
            // invalid before any length has been read.
            if (symbol >= 17)
            {
                last = 0;
            }
            else if (index == 0)
            {
                throw new FormatException(StringResolver.Decode(-75756994));
            }

            // Maps symbols 16, 17 and 18 to indexes 0, 1 and 2 of the repeat tables, which give
            // the extra-bit count and base count.
            int repeatIndex = symbol - 16;
            int repeat = this.ReadBits(RepeatExtraBits[repeatIndex]);
            if (repeat < 0)
            {
                throw new FormatException(StringResolver.Decode(-75756994));
            }

            repeat += RepeatBase[repeatIndex];
            // A repeat that would run past the combined literal and distance lengths is rejected
            // rather than truncated.
            if (index + repeat > total)
            {
                throw new FormatException(StringResolver.Decode(-75756994));
            }

            while (repeat-- > 0)
            {
                lengths[index++] = last;
            }
        }
        while (index != total);

        // The literal/length and distance lengths are sent as one run, which is split here into
        // the two tables.
        byte[] table = new byte[literalCount];
        Array.Copy(lengths, 0, table, 0, literalCount);
        literals = new HuffmanTable2(table);
        table = new byte[distanceCount];
        Array.Copy(lengths, literalCount, table, 0, distanceCount);
        distances = new HuffmanTable2(table);
    }

    // reads the header of the next block
    protected bool ReadBlockHeader()
    {
        if (!this.moreBlocks)
        {
            return false;
        }

        // First bit: set on the stream's last block. Next two bits: the block type. Running out of
        // input here reports that no block is left.
        int final = this.ReadBits(1);
        if (final == -1)
        {
            return false;
        }

        int type = this.ReadBits(2);
        if (type == -1)
        {
            return false;
        }

        this.moreBlocks = final == 0;
        switch (type)
        {
            case 0:
                this.storedBlock = true;
                // Stored data starts on a byte boundary, so the rest of the header byte is
                // discarded before the lengths are read.
                this.AlignToByte();
                int length = this.ReadUInt16LittleEndian();
                int complement = this.ReadUInt16LittleEndian();
                // The second value must be the ones' complement of the first. For example, length
                // 5 needs 65530.
                if (length != (complement ^ 65535))
                {
                    throw new FormatException(StringResolver.Decode(-75756579));
                }

                if (length > 65535)
                {
                    throw new FormatException(StringResolver.Decode(-75756549));
                }

                this.storedRemaining = length;
                this.literalTable = null;
                this.distanceTable = null;
                break;
            case 1:
                this.storedBlock = false;
                // -1 marks the block as compressed for Read, which then calls
                // DecodeCompressedBlock instead of copying stored bytes.
                this.storedRemaining = -1;
                this.literalTable = HuffmanTable2.GetFixedLiteralTable();
                this.distanceTable = HuffmanTable2.GetFixedDistanceTable();
                break;
            case 2:
                this.storedBlock = false;
                this.storedRemaining = -1;
                this.ReadDynamicTables(out this.literalTable, out this.distanceTable);
                break;
            default:
                throw new FormatException(StringResolver.Decode(-75756633));
        }

        return true;
    }

    #endregion

    #region Decoding

    // decodes compressed data into the window while there is room
    private bool DecodeCompressedBlock()
    {
        int symbol;
        // Space left in the window before unread output would be overwritten.
        int free = 65535 - (int)(this.writePosition - this.readPosition);
        bool produced = false;
        // 258 is the longest match one length symbol can produce, so any single symbol fits while
        // this much space remains.
        while (free >= 258)
        {
            // Symbols 0 to 255 are literal bytes. A negative decoding failure fails this test and
            // is rejected just below.
            if (((symbol = this.literalTable.DecodeSymbol(this)) & -256) == 0)
            {
                this.window[this.writePosition++ % 65535L] = (byte)symbol;
                produced = true;
                free--;
                continue;
            }

            if (symbol < 257)
            {
                if (symbol < 256)
                {
                    throw new FormatException(StringResolver.Decode(-75756721));
                }

                // Symbol 256 ends the block. The next header is read at once, and the method still
                // reports success if any bytes were produced before it.
                return produced | (this.hasMoreData = this.ReadBlockHeader());
            }

            if (symbol > 285)
            {
                throw new FormatException(StringResolver.Decode(-75756717));
            }

            // Symbols 257 to 285 select a base length, plus extra bits read below, through the
            // tables indexed from 0.
            int length = LengthBase[symbol - 257];
            int extraBits = LengthExtraBits[symbol - 257];
            if (extraBits > 0)
            {
                int extra = this.ReadBits(extraBits);
                if (extra < 0)
                {
                    throw new FormatException(StringResolver.Decode(-75756687));
                }

                length += extra;
            }

            symbol = this.distanceTable.DecodeSymbol(this);
            if (symbol < 0 || symbol >= DistanceBase.Length)
            {
                throw new FormatException(StringResolver.Decode(-75756793));
            }

            int distance = DistanceBase[symbol];
            extraBits = DistanceExtraBits[symbol];
            if (extraBits > 0)
            {
                int extra = this.ReadBits(extraBits);
                if (extra < 0)
                {
                    throw new FormatException(StringResolver.Decode(-75756687));
                }

                distance += extra;
            }

            // Copying one byte at a time lets a match overlap its own output. For example,
            // distance 1 with length 5 repeats the previous byte five times.
            for (int k = 0; k < length; k++)
            {
                this.window[this.writePosition % 65535L] = this.window[(this.writePosition - distance) % 65535L];
                this.writePosition++;
                free--;
            }

            produced = true;
        }

        return produced;
    }

    // reads decoded data into the buffer
    public int Read(byte[] buffer, int offset, int count)
    {
        if (buffer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75756766));
        }

        if (offset < 0 || offset > buffer.Length - 1)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75756743), StringResolver.Decode(-75756748));
        }

        if (count < 0 || count > buffer.Length - offset)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75757318), StringResolver.Decode(-75757327));
        }

        int requested = count;
        while (count > 0)
        {
            // Bytes already decoded are handed out first. Each copy stops at the window's end, and
            // the next pass continues from slot 0.
            if (this.readPosition < this.writePosition)
            {
                int start = (int)(this.readPosition % 65535L);
                int chunk = Math.Min(65535 - start, (int)(this.writePosition - this.readPosition));
                chunk = Math.Min(chunk, count);
                Array.Copy(this.window, start, buffer, offset, chunk);
                this.readPosition += chunk;
                offset += chunk;
                count -= chunk;
            }
            else
            {
                // Decoding resumes only when the window has been fully drained, so unread bytes
                // are never overwritten.
                if (!this.hasMoreData)
                {
                    break;
                }

                long before = this.writePosition;
                if (!this.storedBlock)
                {
                    if (!this.DecodeCompressedBlock())
                    {
                        break;
                    }
                }
                else if (this.storedRemaining == 0)
                {
                    // An exhausted stored block moves on to the next header. The loop then runs
                    // again to decode from the new block.
                    if (!(this.hasMoreData = this.ReadBlockHeader()))
                    {
                        break;
                    }
                }
                else
                {
                    // A stored chunk also stops at the window's end, and the rest comes on a later
                    // pass.
                    int start = (int)(this.writePosition % 65535L);
                    int chunk = Math.Min(this.storedRemaining, 65535 - start);
                    int copied = this.ReadBytes(this.window, start, chunk);
                    // The stored block declared more bytes than the input supplied.
                    if (chunk != copied)
                    {
                        throw new FormatException(StringResolver.Decode(-75757410));
                    }

                    this.storedRemaining -= copied;
                    this.writePosition += copied;
                }

                // Only the newly written bytes are added to the checksum, in two parts when they
                // wrap. For example, writing from 65530 to 65540 adds slots 65530 to 65534 and
                // then 0 to 4.
                if (before < this.writePosition)
                {
                    int from = (int)(before % 65535L);
                    int to = (int)(this.writePosition % 65535L);
                    if (from < to)
                    {
                        this.UpdateChecksum(this.window, from, to - from);
                    }
                    else
                    {
                        this.UpdateChecksum(this.window, from, 65535 - from);
                        if (to > 0)
                        {
                            this.UpdateChecksum(this.window, 0, to);
                        }
                    }
                }
            }
        }

        // The trailer is checked once, only for streams that had a zlib header, and only after the
        // last block has been consumed.
        if (!this.hasMoreData && !this.checksumVerified && !this.noHeader)
        {
            this.AlignToByte();
            // The four-byte trailer follows the last block on a byte boundary, most significant
            // byte first.
            if (this.ReadUInt32BigEndian() != this.checksum)
            {
                throw new Exception(StringResolver.Decode(-75757377));
            }

            this.checksumVerified = true;
        }

        return requested - count;
    }

    #endregion
}
