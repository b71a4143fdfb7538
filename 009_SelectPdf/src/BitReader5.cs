/*
 * Reads bits, most significant first, from either a BufferedStreamReader or a MemoryStream, chosen
 * by the constructor through useStream. After a 0xFF byte, the next byte is read ahead into
 * nextByte and later used with only its lower 7 bits. The reset methods clear the byte and the bit
 * position, so the next read fetches a new byte.
 */
using System.IO;

internal sealed class BitReader5
{
    internal BufferedStreamReader source;
    internal MemoryStream stream;

    /// <summary>
    /// currentByte is the byte being read, bitsRemaining is how many of its low bits are still
    /// unread, and nextByte is the byte read ahead after 0xFF.
    /// </summary>
    internal int currentByte, bitsRemaining, nextByte;
    internal bool useStream;

    internal BitReader5(BufferedStreamReader reader)
    {
        this.source = reader;
        this.useStream = false;
    }
    internal BitReader5(MemoryStream input)
    {
        this.stream = input;
        this.useStream = true;
    }

    /// <summary>
    /// Both fields start at 0, so the first call fetches a byte. With currentByte 0xB2 and 8 bits
    /// left, successive calls return 1, 0, 1, 1 and so on.
    /// </summary>
    internal int ReadBit()
    {
        if (this.bitsRemaining == 0)
        {
            if (this.currentByte != 0xff)
            {
                if (this.useStream)
                {
                    this.currentByte = this.stream.ReadByte();
                }
                else
                {
                    this.currentByte = this.source.ReadByteInternal();
                }
                this.bitsRemaining = 8;
                if (this.currentByte == 0xff)
                {
                    if (this.useStream)
                    {
                        this.nextByte = this.stream.ReadByte();
                    }
                    else
                    {
                        this.nextByte = this.source.ReadByteInternal();
                    }
                }
            }
            else
            {
                // The previous byte was 0xFF, so the byte read ahead is used with bitsRemaining 7,
                // which skips its top bit.
                this.currentByte = this.nextByte;
                this.bitsRemaining = 7;
            }
        }
        checked
        {
            return this.currentByte >> --this.bitsRemaining & 1;
        }
    }

    internal int ReadBits(int count)
    {
        checked
        {
            // When the count fits in the current byte, the bits are shifted and masked in one
            // step. With 0xB2 and 8 bits left, ReadBits(3) leaves 5 bits and returns binary 101,
            // which is 5.
            if (count <= this.bitsRemaining)
            {
                int result = this.currentByte >> (this.bitsRemaining -= count) & ((1 << count) - 1);
                return result;
            }
            else
            {
                int value = 0;
                do
                {
                    // Uses up the rest of the current byte, loads the next byte under the same
                    // 0xFF rule as ReadBit, and repeats until the remaining count fits. With 0xB2
                    // and 3 bits left followed by 0xC0, ReadBits(5) takes 010, then 11, and
                    // returns 11.
                    value <<= this.bitsRemaining;
                    count -= this.bitsRemaining;
                    value |= this.ReadBits(this.bitsRemaining);
                    if (this.currentByte != 0xff)
                    {
                        if (this.useStream)
                        {
                            this.currentByte = this.stream.ReadByte();
                        }
                        else
                        {
                            this.currentByte = this.source.ReadByteInternal();
                        }
                        this.bitsRemaining = 8;
                        if (this.currentByte == 0xff)
                        {
                            if (this.useStream)
                            {
                                this.nextByte = this.stream.ReadByte();
                            }
                            else
                            {
                                this.nextByte = this.source.ReadByteInternal();
                            }
                        }
                    }
                    else
                    {
                        this.currentByte = this.nextByte;
                        this.bitsRemaining = 7;
                    }
                } while (count > this.bitsRemaining);
                value <<= count;
                value |= (this.currentByte >> (this.bitsRemaining -= count)) & ((1 << count) - 1);
                return value;
            }
        }
    }

    internal void Reset()
    {
        // Leaves the source and nextByte as they are. Clearing currentByte also cancels any
        // pending 0xFF handling.
        currentByte = 0;
        bitsRemaining = 0;
    }

    internal void ResetSource(BufferedStreamReader reader)
    {
        source = reader;
        currentByte = 0;
        bitsRemaining = 0;
    }

    internal void ResetStream(MemoryStream input)
    {
        stream = input;
        currentByte = 0;
        bitsRemaining = 0;
    }
}
