/*
 * Wraps a document object so it can be compared by identity and handed to a document writer.
 * Inflates zlib or raw deflate streams through a 65535-byte circular window and checks the zlib
 * Adler-32 trailer once the last block is drained. Copies client options onto a web page renderer,
 * then runs one render under an optional concurrency gate and turns its failures into plain
 * exceptions with rewritten messages. Holds a single rectangle value. The inflater must be built
 * on a non-empty stream, and its constructor already consumes the headers, so the first call to
 * Read starts decoding block data at once.
 */
using System;
using System.IO;
using System.Collections.Generic;

/// <summary>
/// Stands in for a document object, keeping either that object or its AsControl() result, along
/// with conformance, observer, enabled and processed values that this class only stores and
/// returns.
/// </summary>
internal sealed class WrappedSource : PdfObject
    {
    private PdfObject inner;
    private bool processed;
    private PdfConformance2 conformance;
    private ColorMode2 observer;
    /// <summary>
    /// Starts out true; it is changed only through SetEnabled.
    /// </summary>
    private bool enabled = true;

    /// <summary>
    /// A null source throws. If the source implements IResourceProvider2, the wrapper keeps the
    /// AsControl() result instead of the source, so Inner() and equality then refer to that result.
    /// </summary>
    public WrappedSource ( PdfObject source )
        {
        if (source == null)
            {
            throw new Exception ( StringResolver.Decode ( -75901179 ) );
            }

        if (source is IResourceProvider2)
            {
            inner = ( source as IResourceProvider2 ).AsControl();
            }
        else
            {
            inner = source;
            }
        }

    [System.Runtime.CompilerServices.SpecialName]
    public PdfConformance2 Conformance ()
        {
        return conformance;
        }

    [System.Runtime.CompilerServices.SpecialName]
    public void SetConformance ( PdfConformance2 value )
        {
        conformance = value;
        }

    [System.Runtime.CompilerServices.SpecialName]
    public ColorMode2 Observer ( )
        {
        return observer;
        }

    [System.Runtime.CompilerServices.SpecialName]
    public void SetObserver ( ColorMode2 value )
        {
        observer = value;
        }

    [System.Runtime.CompilerServices.SpecialName]
    public bool Enabled ( )
        {
        return enabled;
        }

    [System.Runtime.CompilerServices.SpecialName]
    public void SetEnabled ( bool value )
        {
        enabled = value;
        }

    public PdfObject Inner ( )
        {
        return inner;
        }

    internal bool IsProcessed ( )
        {
        return processed;
        }

    internal void SetProcessed ( bool value )
        {
        processed = value;
        }

    /// <summary>
    /// Asks the writer's current sink for its document writer, looks up the reference that writer
    /// holds for this wrapper, and passes the writer to that reference. A null writer throws before
    /// anything is looked up.
    /// </summary>
    public void Attach ( CompressingWriter writer )
        {
        if (writer == null)
            {
            throw new Exception ( StringResolver.Decode ( -75901133 ) );
            }

        PdfDocumentWriter documentWriter = writer.GetCurrentSink().uti();
        documentWriter.GetReference ( this ).__n92965faf83e189cbd3db0e08 ( writer );
        }

    /// <summary>
    /// Two wrappers are equal only when they hold the very same inner object, so two wrappers built
    /// around one source compare equal even though they are different instances.
    /// </summary>
    public override bool Equals ( object obj )
        {
        WrappedSource other = obj as WrappedSource;
        if (other != null)
            {
            return ReferenceEquals ( other.inner, inner );
            }

        return false;
        }

    /// <summary>
    /// Uses the inner object's hash, which keeps it in line with Equals because equal wrappers
    /// share one inner instance.
    /// </summary>
    public override int GetHashCode ( )
        {
        return inner.GetHashCode();
        }

    /// <summary>
    /// Casting to object makes the null test use reference comparison rather than calling this
    /// operator again. Two nulls are equal, a single null is unequal to anything, and otherwise the
    /// comparison goes to Equals.
    /// </summary>
    public static bool operator == ( WrappedSource left, WrappedSource right )
        {
        object e = left;
        object i = right;
        if (e == null || i == null)
            {
            return e == i;
            }

        return left.Equals (right);
        }

    public static bool operator != ( WrappedSource left, WrappedSource right )
        {
        return !(left == right);
        }
    }

/// <summary>
/// Decodes deflate data bit by bit, least significant bit first. Decoded bytes go into a circular
/// window, and Read copies them out from there. readPosition and writePosition only ever grow, and
/// are reduced modulo 65535 each time the window is indexed.
/// </summary>
internal sealed class Inflater
    {
    private static readonly int[] codeLengthRepeatBase;
    private static readonly int[] codeLengthRepeatBits;
    private static readonly int[] lengthBase;
    private static readonly int[] lengthExtraBits;
    private static readonly int[] distanceBase;
    private static readonly int[] distanceExtraBits;
    private Stream input;
    private uint bitBuffer;
    private int bitCount;
    /// <summary>
    /// Running Adler-32 value, which starts at 1. Read updates it only over newly decoded window
    /// bytes.
    /// </summary>
    private long checksum = 1L;
    private bool rawDeflate;
    /// <summary>
    /// Set from the zlib header and checked there. The decoder itself always works within its own
    /// fixed window.
    /// </summary>
    private int windowSize;
    private long readPosition;
    private long writePosition;
    /// <summary>
    /// True while the current block is stored rather than Huffman-coded. storedRemaining then
    /// counts the bytes of that block still to copy, and it is -1 for coded blocks.
    /// </summary>
    private bool storedBlock;
    private int storedRemaining;
    private HuffmanTree2 literalTree;
    private HuffmanTree2 distanceTree;
    /// <summary>
    /// Makes sure the four-byte trailer is read and compared only once, even when Read is called
    /// again after the end of the data.
    /// </summary>
    private bool checksumVerified;
    private byte[] byteBuffer = new byte [4];
    private byte[] window = new byte [65535];
    private bool moreBlocks = true;
    private bool moreData = true;

    /// <summary>
    /// Throws on a null or zero-length stream. When raw is false, the two-byte zlib header is
    /// checked first. In both cases the first block header is read here, so a malformed start fails
    /// at construction time.
    /// </summary>
    public Inflater ( Stream stream, bool raw )
        {
        if (stream == null)
            {
            throw new Exception ( StringResolver.Decode ( -75901803 ) );
            }

        if (stream.Length == 0L)
            {
            throw new Exception ( StringResolver.Decode ( -75901771 ) );
            }

        input = stream;
        rawDeflate = raw;
        if (!rawDeflate)
            {
            ReadZlibHeader();
            }

        ReadBlockHeader();
        }

    protected internal int AvailableBits ( )
        {
        return bitCount;
        }

    /// <summary>
    /// Counts the bytes left in the stream plus the whole bytes still waiting in the bit buffer.
    /// For example, 10 unread stream bytes with 19 buffered bits gives 10 + 2 = 12.
    /// </summary>
    protected internal long AvailableBytes ( )
        {
        return input.Length - input.Position + ( bitCount >> 3 );
        }

    protected void ResetChecksum ( )
        {
        checksum = 1L;
        }

    protected void UpdateChecksum ( byte[] buffer, int offset, int count )
        {
        Adler32Checksum.UpdateAdler32 ( ref checksum, buffer, offset, count );
        }

    /// <summary>
    /// Throws away the bits left over from a partly used byte. With 13 bits buffered, 13 &amp; 7 =
    /// 5 bits are shifted out and 8 remain, which is one whole byte.
    /// </summary>
    protected internal void AlignToByte ( )
        {
        bitBuffer >>= bitCount & 7;
        bitCount &= -8;
        }

    /// <summary>
    /// Requires byte alignment, which is why block headers call AlignToByte first. Whole bytes
    /// already sitting in the bit buffer are handed out before the stream is read, so bytes fetched
    /// ahead of time are not lost. The result can be smaller than count if the stream ends.
    /// </summary>
    protected internal int ReadBytes ( byte[] buffer, int offset, int count )
        {
        if (buffer == null)
            {
            throw new Exception ( StringResolver.Decode ( -75901846 ) );
            }

        if (offset < 0 || offset > buffer.Length - 1)
            {
            throw new Exception ( StringResolver.Decode ( -75901836 ) );
            }

        if (count < 0)
            {
            throw new Exception ( StringResolver.Decode ( -75901934 ) );
            }

        if (count > buffer.Length - offset)
            {
            throw new Exception ( StringResolver.Decode ( -75901901 ) );
            }

        if ((bitCount & 7) != 0)
            {
            throw new Exception ( StringResolver.Decode ( -75901479 ) );
            }

        if (count == 0)
            {
            return 0;
            }

        int read = 0;
        while (bitCount > 0 && count > 0)
            {
            buffer [offset++] = (byte) bitBuffer;
            bitCount -= 8;
            bitBuffer >>= 8;
            count--;
            read++;
            }

        if (count > 0)
            {
            read += input.Read ( buffer, offset, count );
            }

        return read;
        }

    /// <summary>
    /// Tops the buffer up toward 32 bits using whole bytes only. With 13 bits held, 4 - 1 - 1 = 2
    /// bytes are read, giving 29 bits. With 0 bits held, 4 bytes are read. A short read just adds
    /// fewer bits.
    /// </summary>
    protected void FillBitBuffer ( )
        {
        int needed = 4 - (bitCount >> 3) - ((bitCount & 7) != 0 ? 1 : 0);
        if (needed == 0)
            {
            return;
            }

        for (int read = input.Read ( byteBuffer, 0, needed), i = 0; i < read; i++)
            {
            bitBuffer |= (uint) byteBuffer [i] << bitCount;
            bitCount += 8;
            }
        }

    /// <summary>
    /// Returns the low count bits without consuming them, or -1 if one refill still does not
    /// provide enough. For count 3 the mask is ~(0xFFFFFFF8) = 7.
    /// </summary>
    protected internal int PeekBits ( int count )
        {
        if (count < 0)
            {
            throw new Exception ( StringResolver.Decode ( -75901448 ) );
            }

        if (count > 32)
            {
            throw new Exception ( StringResolver.Decode ( -75901448 ) );
            }

        if (bitCount < count)
            {
            FillBitBuffer();
            }

        if (bitCount < count)
            {
            return -1;
            }

        uint mask = ~ ( uint.MaxValue << count );
        return (int) ( bitBuffer & mask );
        }

    /// <summary>
    /// If the skip reaches past the buffered bits, the buffer is emptied and the stream is moved
    /// forward by whole bytes. Any remaining 1 to 7 bits are then dropped from a fresh refill. For
    /// example, skipping 20 bits with 4 buffered moves the stream forward 2 bytes and leaves
    /// nothing more to drop.
    /// </summary>
    protected internal void SkipBits ( int count )
        {
        if (count < 0)
            {
            throw new Exception ( StringResolver.Decode ( -75901448 ) );
            }

        if (count == 0)
            {
            return;
            }

        if (count >= bitCount)
            {
            count -= bitCount;
            bitCount = 0;
            bitBuffer = 0u;
            if (count > 0)
                {
                input.Position += count >> 3;
                count &= 7;
                if (count > 0)
                    {
                    FillBitBuffer();
                    bitCount -= count;
                    bitBuffer >>= count;
                    }
                }
            }

        else
            {
            bitCount -= count;
            bitBuffer >>= count;
            }
        }

    /// <summary>
    /// Same as PeekBits, but on success the bits are also removed from the buffer. On -1 nothing is
    /// removed.
    /// </summary>
    protected internal int ReadBits ( int count )
        {
        int value = PeekBits(count);
        if (value == -1)
            {
            return -1;
            }

        bitCount -= count;
        bitBuffer >>= count;
        return value;
        }

    /// <summary>
    /// C# evaluates operands left to right, so the first byte read becomes the high byte. The
    /// little-endian variant below puts the first byte low instead.
    /// </summary>
    protected internal int ReadBigEndianUInt16 ( )
        {
        return ReadBits ( 8 ) << 8 | ReadBits ( 8 );
        }

    protected internal int ReadLittleEndianUInt16 ( )
        {
        return ReadBits ( 8 ) | ReadBits ( 8 ) << 8;
        }

    /// <summary>
    /// Builds a 32-bit value with the first byte most significant, as the zlib trailer stores it.
    /// The value is returned as a long so that it can be compared with checksum.
    /// </summary>
    protected internal long ReadBigEndianUInt32 ( )
        {
        ulong value = (uint) ( ReadBits ( 8 ) << 24 );
        value |= (uint) ( ReadBits ( 8 ) << 16 );
        value |= (uint) ( ReadBits ( 8 ) << 8 ) | (uint) ReadBits ( 8 );
        return (long) value;
        }

    /// <summary>
    /// The two header bytes, read as a big-endian number, must be a multiple of 31. The method
    /// nibble, 0x0F00, must equal 8. The window size is 2 to the power of the top nibble plus 8, so
    /// a nibble of 7 gives 32768. Headers that ask for a preset dictionary, bit 0x20, are rejected.
    /// </summary>
    protected void ReadZlibHeader ( )
        {
        int header = ReadBigEndianUInt16();
        if (header == -1)
            {
            throw new Exception ( StringResolver.Decode ( -75901567 ) );
            }

        if (header % 31 != 0)
            {
            throw new FormatException ( StringResolver.Decode ( -75901530 ) );
            }

        if ((header & 3840) != 2048)
            {
            throw new FormatException ( StringResolver.Decode ( -75901631 ) );
            }

        windowSize = (int) Math.Pow ( 2d, ( ( header & 61440) >> 12 ) + 8 );
        if (windowSize > 65535)
            {
            throw new FormatException ( StringResolver.Decode ( -75901593 ) );
            }

        if ( ( header & 32) >> 5 == 1)
            {
            throw new NotImplementedException ( StringResolver.Decode ( -75901666 ) );
            }
        }

    /// <summary>
    /// Writes value as binary text, least significant bit on the right. A resolved separator string
    /// is placed in front at the start of each group of eight bits.
    /// </summary>
    protected string FormatBits ( int value, int count )
        {
        string text = string.Empty;
        for (int i = 0; i < count; i++)
            {
            if ( (i & 7) == 0)
                {
                text = StringResolver.Decode (-75665965) + text;
                }

            text = (value & 1).ToString() + text;
            value >>= 1;
            }

        return text;
        }

    /// <summary>
    /// Reads the dynamic block header: 5 bits plus 257 literal and length codes, 5 bits plus 1
    /// distance codes, and 4 bits plus 4 code-length codes. The 3-bit code lengths arrive in the
    /// order given by NibbleShuffler.Permutation, and positions that are never filled stay zero.
    /// </summary>
    protected void ReadDynamicTrees ( out HuffmanTree2 literals, out HuffmanTree2 distances )
        {
        byte lastLength = 0;
        int literalCount = ReadBits (5);
        int distanceCount = ReadBits (5);
        int codeLengthCount = ReadBits (4);
        if (literalCount < 0 || distanceCount < 0 || codeLengthCount < 0)
            {
            throw new FormatException ( StringResolver.Decode ( -75901633 ) );
            }

        literalCount += 257;
        distanceCount ++;
        int total = literalCount + distanceCount;
        byte[] lengths = new byte [total];
        byte[] codeLengths = new byte [19];
        codeLengthCount += 4;
        int index = 0;
        while (index < codeLengthCount)
            {
            int value = ReadBits (3);
            if (value < 0)
                {
                throw new FormatException ( StringResolver.Decode ( -75902271 ) );
                }

            codeLengths [NibbleShuffler.Permutation [index++]] = (byte) value;
            }

        HuffmanTree2 codeLengthTree = new HuffmanTree2 ( codeLengths );
        index = 0;
        // Symbols 0 to 15 are lengths to store directly, and each one also becomes the value to
        // repeat. Symbol 16 repeats the previous length, so it cannot come first. Symbols 17 and
        // 18 repeat zero. Repeat counts come from the base and extra-bit tables, indexed by symbol
        // minus 16.
        do
            {
            bool done = false;
            int symbol;
            while ( ( ( symbol = codeLengthTree.Decode ( this ) ) & -16) == 0)
                {
                lengths [index++] = lastLength = (byte) symbol;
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

            if (symbol < 0)
                {
                throw new FormatException ( StringResolver.Decode ( -75902271 ) );
                }

            if (symbol >= 17)
                {
                lastLength = 0;
                }
            else if (index == 0)
                {
                throw new FormatException ( StringResolver.Decode ( -75902271 ) );
                }

            int repeatIndex = symbol - 16;
            int repeat = ReadBits ( codeLengthRepeatBits [repeatIndex] );
            if (repeat < 0)
                {
                throw new FormatException ( StringResolver.Decode ( -75902271 ) );
                }

            repeat += codeLengthRepeatBase [repeatIndex];
            // A run that would go past total is rejected, which keeps the literal and distance
            // length arrays from spilling into each other.
            if (index + repeat > total)
                {
                throw new FormatException ( StringResolver.Decode ( -75902271 ) );
                }

            while (repeat-- > 0)
                {
                lengths [index++] = lastLength;
                }
            } while (index != total);

        // The shared list of lengths is split after literalCount entries. The first part builds
        // the literal and length tree, and the rest builds the distance tree.
        byte[] part = new byte [literalCount];
        Array.Copy ( lengths, 0, part, 0, literalCount );
        literals = new HuffmanTree2 ( part );
        part = new byte [distanceCount];
        Array.Copy ( lengths, literalCount, part, 0, distanceCount );
        distances = new HuffmanTree2 ( part );
        }

    /// <summary>
    /// Returns false once the final block has been seen or the input runs out. Otherwise it reads
    /// the final-block bit and the 2-bit type and sets up the state for that block. Type 0 is
    /// stored, 1 uses the fixed trees, 2 reads dynamic trees, and 3 throws.
    /// </summary>
    protected bool ReadBlockHeader ( )
        {
        if (!moreBlocks)
            {
            return false;
            }

        int last = ReadBits(1);
        if (last == -1)
            {
            return false;
            }

        int type = ReadBits (2);
        if (type == -1)
            {
            return false;
            }

        // Records whether this is the last block before the type is checked, so the decoder will
        // not try to read another header after it.
        moreBlocks = last == 0;
        switch (type)
            {
            case 0:
                {
                    storedBlock = true;
                    AlignToByte();
                    int length = ReadLittleEndianUInt16();
                    int complement = ReadLittleEndianUInt16();
                    // The stored length must be the one's complement of the second field. For
                    // example, a length of 5 needs 65530.
                    if (length != (complement ^ 65535))
                        {
                        throw new FormatException ( StringResolver.Decode ( -75756579 ) );
                        }

                    if (length > 65535)
                        {
                        throw new FormatException ( StringResolver.Decode ( -75902230 ) );
                        }

                    storedRemaining = length;
                    literalTree = null;
                    distanceTree = null;
                    break;
                }

            case 1:
                {
                    storedBlock = false;
                    storedRemaining = -1;
                    literalTree = HuffmanTree2.GetFixedLiteralTree();
                    distanceTree = HuffmanTree2.GetFixedDistanceTree();
                    break;
                }

            case 2:
                {
                    storedBlock = false;
                    storedRemaining = -1;
                    ReadDynamicTrees ( out literalTree, out distanceTree );
                    break;
                }

            default:
                {
                    throw new FormatException ( StringResolver.Decode ( -75756633 ) );
                }
            }

        return true;
        }

    /// <summary>
    /// Decodes symbols only while at least 258 window bytes are free, 258 being the longest match,
    /// so a copy never overwrites bytes that have not yet been read. It returns whether anything
    /// was produced or a next block was found.
    /// </summary>
    private bool DecodeHuffmanBlock ( )
        {
        int symbol;
        bool produced = false;
        int free = 65535 - (int) ( writePosition - readPosition );
        int extra;
        while (free >= 258)
            {
            // A symbol from 0 to 255 is a literal byte and goes straight into the window.
            if ( ( ( symbol = literalTree.Decode (this) ) & -256) == 0)
                {
                window [writePosition++ % 65535L] = (byte) symbol;
                produced = true;
                free--;
                continue;
                }

            if (symbol < 257)
                {
                if (symbol < 256)
                    {
                    throw new FormatException ( StringResolver.Decode ( -75756721 ) );
                    }

                // Symbol 256 ends the block. The | operator makes sure the next header is always
                // read, and moreData records whether one exists.
                return produced | (moreData = ReadBlockHeader());
                }

            else
                {
                if (symbol > 285)
                    {
                    throw new FormatException ( StringResolver.Decode ( -75902217 ) );
                    }

                int length = lengthBase [symbol - 257];
                extra = lengthExtraBits [symbol - 257];
                if (extra > 0)
                    {
                    int lengthBits = ReadBits (extra);
                    if (lengthBits < 0)
                        {
                        throw new FormatException ( StringResolver.Decode ( -75902317 ) );
                        }

                    length += lengthBits;
                    }

                symbol = distanceTree.Decode (this);
                if (symbol < 0 || symbol >= distanceBase.Length)
                    {
                    throw new FormatException ( StringResolver.Decode ( -75902298 ) );
                    }

                int distance = distanceBase [symbol];
                extra = distanceExtraBits [symbol];
                if (extra > 0)
                    {
                    int distanceBits = ReadBits (extra);
                    if (distanceBits < 0)
                        {
                        throw new FormatException ( StringResolver.Decode ( -75756687 ) );
                        }

                    distance += distanceBits;
                    }

                // Copies one byte at a time so that a distance shorter than the length repeats
                // bytes just written. For example, distance 1 with length 4 writes the previous
                // byte four times.
                for (int i = 0; i < length; i++)
                    {
                    window [writePosition % 65535L] = window [(writePosition - distance) % 65535L];
                    writePosition++;
                    free--;
                    }

                produced = true;
                }
            }

        return produced;
        }

    /// <summary>
    /// Fills buffer from decoded window bytes, decoding more only when none are left unread. It
    /// returns the number of bytes copied, which is less than count only at the end of the data.
    /// </summary>
    public int Read ( byte[] buffer, int offset, int count )
        {
        if (buffer == null)
            {
            throw new Exception ( StringResolver.Decode ( -75902397 ) );
            }

        if (offset < 0 || offset > buffer.Length - 1)
            {
            throw new Exception ( StringResolver.Decode ( -75901836 ) );
            }

        if (count < 0 || count > buffer.Length - offset)
            {
            throw new Exception ( StringResolver.Decode ( -75901901 ) );
            }

        int requested = count;
        while (count > 0)
            {
            if (readPosition < writePosition)
                {
                int windowOffset = (int) ( readPosition % 65535L);
                // A copy stops where the window wraps around. The loop picks up the remainder from
                // offset 0 on its next pass.
                int chunk = Math.Min ( 65535 - windowOffset, (int) ( writePosition - readPosition ) );
                chunk = Math.Min ( chunk, count );
                Array.Copy ( window, windowOffset, buffer, offset, chunk );
                readPosition += chunk;
                offset += chunk;
                count -= chunk;
                }

            else
                {
                if (!moreData)
                    {
                    break;
                    }

                long start = writePosition;
                if (!storedBlock)
                    {
                    if (!DecodeHuffmanBlock())
                        {
                        break;
                        }
                    }
                else if (storedRemaining == 0)
                    {
                    if (!(moreData = ReadBlockHeader()))
                        {
                        break;
                        }
                    }
                else
                    {
                    // Stored data is read straight into the window, but no further than its end,
                    // so a block that crosses the wrap point takes two passes.
                    int windowOffset = (int) ( writePosition % 65535L);
                    int toRead = Math.Min ( storedRemaining, 65535 - windowOffset );
                    int got = ReadBytes (window, windowOffset, toRead);
                    if (toRead != got)
                        {
                        throw new FormatException ( StringResolver.Decode ( -75586083 ) );
                        }

                    storedRemaining -= got;
                    writePosition += got;
                    }

                // Adds to the checksum the bytes just produced. If they wrap around, the update is
                // done in two parts. For example, going from write position 65530 to 65540 covers
                // offsets 65530 to 65534, then 0 to 4.
                if (start < writePosition)
                    {
                    int from = (int) ( start % 65535L);
                    int to = (int) ( writePosition % 65535L);
                    if (from < to)
                        {
                        UpdateChecksum ( window, from, to - from );
                        }

                    else
                        {
                        UpdateChecksum ( window, from, 65535 - from );
                        if (to > 0)
                            {
                            UpdateChecksum ( window, 0, to );
                            }
                        }
                    }
                }
            }

        // Once no data is left in zlib mode, the bits that pad out the last byte are dropped and
        // the four-byte trailer is compared with the running Adler-32. Raw deflate streams carry
        // no trailer.
        if (!moreData && !checksumVerified && !rawDeflate)
            {
            AlignToByte();
            if (ReadBigEndianUInt32() != checksum)
                {
                throw new Exception ( StringResolver.Decode ( -75902359 ) );
                }

            checksumVerified = true;
            }

        return requested - count;
        }
    }

/// <summary>
/// Links client options to a renderer. WriteRequest must run before SendRequest so that the render
/// uses those settings.
/// </summary>
internal static class ApiRequestHelper
    {
    /// <summary>
    /// Copies each option onto its setter in a fixed order. Null Note and Comment become empty
    /// strings. Width and Height are multiplied by 1000. The text encoding is always UTF-8. Header
    /// is applied only when it is non-empty.
    /// </summary>
    public static void WriteRequest ( ClientOptions options, WebPageRenderer renderer )
        {
        renderer.SetDomain (options.Note ?? string.Empty );
        renderer.SetRestrictFileUris ( options.Trim );
        renderer.SetTimeoutSeconds ( options.Width * 1000 );
        renderer.SetRetryCount ( options.Height * 1000 );
        renderer.SetExecutablePath ( options.Host );
        renderer.SetCacheDirectory ( options.Username );
        renderer.SetIgnoreSslErrors ( options.Verbose );
        renderer.SetOutputSize ( options.ImageSize );
        renderer.SetHasImage ( options.UseCache );
        // AllowZoom set to true maps to flag value 0, and false maps to 1.
        renderer.SetOptions ( (ByteFlag) (options.AllowZoom ? 0 : 1 ) ) ;
        renderer.SetTextEncoding ( System.Text.Encoding.UTF8 );
        renderer.SetUserAgent ( options.Comment ?? string.Empty );
        if (!string.IsNullOrEmpty(options.Header))
            {
            renderer.SetPassword ( options.Header);
            }

        renderer.SetKeepTemporaryFiles ( options.Validate ) ;
        renderer.SetEnableLogging ( options.EnableDebug ) ;
        renderer.SetAutoClose ( options.Compress ) ;
        renderer.SetViewportSize ( options.ScaleFactor ) ;
        renderer.SetEnableScaling ( options.Normalize ) ;
        renderer.SetMaxRetry ( options.BatchSize ) ;
        renderer.SetConnectTimeoutMs ( options.TimeoutMs ) ;
        renderer.SetMaxConcurrency ( options.MaxRetries ) ;
        renderer.SetMinThreads ( options.RetryDelayMs ) ;
        // Optional lists and MaxItems are passed on only when present, so whatever the renderer
        // already holds for them stays in place otherwise.
        if (options.Tags != null)
            {
            renderer.SetAllowedHosts ( options.Tags ) ;
            }

        renderer.SetPageLimit ( options.QueueLimit ) ;
        if (options.MaxItems.HasValue)
            {
            renderer.SetMaxLength ( options.MaxItems.Value ) ;
            }

        if (options.Aliases != null)
            {
            renderer.SetExcludedPatterns ( options.Aliases ) ;
            }

        if (options.Excludes != null)
            {
            renderer.SetIncludedPatterns ( options.Excludes ) ;
            }

        if (options.Includes != null)
            {
            renderer.SetScriptUrls ( options.Includes ) ;
            }

        renderer.SetProfileName ( options.Title ) ;
        renderer.SetTemplateName ( options.Subtitle ) ;
        renderer.SetQuality ( options.PoolSize ) ;
        renderer.SetBaseUrl ( options.Footer ) ;
        renderer.SetJavaScriptEnabled ( options.Pretty ) ;
        // ibv and ibw are each called twice. The calls with Retries and Offset come after the
        // calls with Prefix and Suffix.
        renderer.GetBrowserOptions().ibv ( options.Prefix ) ;
        renderer.GetBrowserOptions().ibw ( options.Suffix ) ;
        renderer.GetBrowserOptions().ibx ( options.Separator ) ;
        renderer.GetBrowserOptions().iby ( options.Culture ) ;
        renderer.GetBrowserOptions().ibz ( options.TimeZone ) ;
        renderer.GetBrowserOptions().ica ( options.Encoding ) ;
        renderer.GetBrowserOptions().ibv ( options.Retries ) ;
        renderer.GetBrowserOptions().ibw ( options.Offset ) ;
        renderer.SetMimeType ( options.Password ) ;
        renderer.SetWaitForIdle (true);
        renderer.SetAllowCache ( options.KeepAlive ) ;
        renderer.SetContentType ( options.Locale ) ;
        renderer.SetErrorCode ( options.Level ) ;
        renderer.SetReferrer ( options.Scheme ) ;
        renderer.SetUserName ( options.Realm ) ;
        // Each of the three key-value sets is turned into a dictionary and applied only when
        // ToDictionary returns non-null.
        Dictionary<string, string> headers = ClientOptions.ToDictionary(options.Headers);
        if (headers != null)
            {
            renderer.SetCookies ( headers ) ;
            }

        Dictionary<string, string> cookies = ClientOptions.ToDictionary ( options.Cookies ) ;
        if (cookies != null)
            {
            renderer.SetRequestHeaders ( cookies ) ;
            }

        Dictionary<string, string> queryParams = ClientOptions.ToDictionary ( options.QueryParams ) ;
        if (queryParams != null)
            {
            renderer.SetFormData ( queryParams ) ;
            }

        renderer.SetFileName ( options.Referrer );
        renderer.SetOutputFormat ( options.UserAgent );
        renderer.SetDeleteOnExit ( options.UseProxy );
        }

    /// <summary>
    /// Renders either the source text or the file at path with basePath, returning the bytes and
    /// setting document and message through the out parameters. A null result is logged and turned
    /// into an exception, so a caller never receives null.
    /// </summary>
    public static byte[] SendRequest ( ClientOptions options, WebPageRenderer renderer, bool useSource, string source, string path, string basePath, out LayoutDocument document, out string message )
        {
        document = null;
        message = null;
        byte[] result = null;
        bool notAcquired = false;
        // If waiting on the gate throws, notAcquired is set and the render still goes ahead. The
        // finally block then skips Release, so the gate is never released for a wait that failed.
        if (options.ConcurrencyGate != null)
            {
            try
                {
                options.ConcurrencyGate.WaitOne();
                }
            catch
                {
                notAcquired = true;
                }
            }

        options.Log ( StringResolver.Decode ( -75904365 ) );
        try
            {
            if (useSource)
                {
                result = renderer.RenderBytes ( source, out document, out message );
                }
            else
                {
                result = renderer.RenderFileBytes ( path, basePath, out document, out message );
                }
            }
        catch (UrlException ex)
            {
            // Renderer URL failures are matched by substring in the order shown, and the first
            // match decides the new message. The third message includes options.Height. Anything
            // that matches none of them keeps its original message, wrapped between two fixed
            // strings.
            if (ex.Message.Contains(StringResolver.Decode(-75904330)))
                {
                throw new Exception(StringResolver.Decode(-75904430));
                }

            if (ex.Message.Contains(StringResolver.Decode(-75904486)))
                {
                throw new Exception(StringResolver.Decode(-75904456));
                }

            if (ex.Message.Contains(StringResolver.Decode(-75904023)))
                {
                throw new Exception(StringResolver.Decode(-75904016) + options.Height.ToString() + StringResolver.Decode(-75730669));
                }

            throw new Exception(StringResolver.Decode(-75904084) + ex.Message + StringResolver.Decode(-75678977));
            }
        catch (Exception ex)
            {
            // Other failures are thrown again as a plain Exception that carries only the original
            // message.
            throw new Exception ( ex.Message ) ;
            }
        finally
            {
            if (options.ConcurrencyGate != null && !notAcquired)
                {
                // Errors thrown by Release are swallowed, so the original render exception, if
                // there is one, is the one that leaves the method.
                try
                    {
                    options.ConcurrencyGate.Release();
                    }
                catch
                    {
                    }
                }
            }

        options.Log ( StringResolver.Decode ( -75904167 ) );
        if (result == null)
            {
            options.Log(StringResolver.Decode(-75904137));
            throw new Exception(StringResolver.Decode(-75904137));
            }

        return result;
        }
    }

/// <summary>
/// RectangleF is a value type, so Bounds() returns a copy. Changes made to that copy take effect
/// only when it is passed back through the setter overload.
/// </summary>
internal sealed class BoundsHolder2
    {
    private System.Drawing.RectangleF bounds;
    public BoundsHolder2 ( System.Drawing.RectangleF value )
        {
        bounds = value;
        }

    public System.Drawing.RectangleF Bounds ( )
        {
        return bounds;
        }

    public void Bounds ( System.Drawing.RectangleF value )
        {
        bounds = value;
        }
    }
