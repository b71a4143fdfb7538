/*
 * Scans a GIF byte stream block by block and copies the sub-block data of one kind of application
 * extension into a memory stream. Filter checks the first three bytes and the next three against
 * resolved strings, then skips the logical screen descriptor and any global color table. It then
 * loops over extension and image blocks until it reaches a byte that is neither, or the end of the
 * stream. ReadApplicationExtension does the collecting and writes through GetOutputStream, which
 * creates fGifImage on first use. If the header does not match or nothing is collected, Filter
 * returns null.
 */
using System.IO;
using System.Text;

/// <summary>
/// Walks the blocks of a GIF stream and collects application extension data
/// </summary>
internal sealed class GifExtensionFilter : IStreamProvider2
{

    /// <summary>
    /// Stays null until GetOutputStream is first called.
    /// </summary>
    private MemoryStream fGifImage;

    private BinaryReader frReader;

    /// <param name="a"></param>
    internal GifExtensionFilter(Stream a) :
        base()
    {
        // The reader wraps the caller's stream and starts at that stream's current position.
        frReader = new BinaryReader(a);
    }

    /// <summary>
    /// Returns the output stream, creating it when needed
    /// </summary>
    /// <returns></returns>
    internal MemoryStream GetOutputStream()
    {
        if (fGifImage == null)
        {
            fGifImage = new MemoryStream();
        }
        return fGifImage;
    }

    /// <summary>
    /// Reads the GIF blocks and returns the collected data
    /// </summary>
    public MemoryStream Filter()
    {
        if (Encoding.UTF8.GetString(frReader.ReadBytes(3), 0, 3) != StringResolver.Decode(-75601320))
        {
            return fGifImage;
        }

        string iVersion = Encoding.UTF8.GetString(frReader.ReadBytes(3), 0, 3);
        if (iVersion != StringResolver.Decode(-75601322) && iVersion != StringResolver.Decode(-75601300))
        {
            return fGifImage;
        }

        // Skips the logical screen width and height, two bytes each, before the packed field byte.
        frReader.ReadBytes(4);
        byte iFieldByte = frReader.ReadByte();

        // The low three bits n give the table size as 2^(n+1) entries. A field of 0xF7 has bit 7
        // set and n = 7, so 256 entries and 768 bytes are skipped.
        int iGlobalColorTableSize = 1 << ((iFieldByte & 0x7) + 1);

        bool bGlobalColorTable = (iFieldByte >> 7) != 0;

        // Skips the background color index and the pixel aspect ratio.
        frReader.ReadBytes(2);

        if (bGlobalColorTable)
        {
            frReader.ReadBytes(3 * iGlobalColorTableSize);
        }

        byte iHeader = 0;
        bool bReading = true;

        while (bReading)
        {
            // Only this header read is guarded: end of stream here stops the scan, while a stream
            // that ends inside a block still throws out of Filter.
            try
            {
                iHeader = frReader.ReadByte();
            }
            catch
            {
                break;
            }

            switch (iHeader)
            {
                // Extended block
                case 0x21:
                    {
                        byte iFunction = frReader.ReadByte();
                        byte iSize = frReader.ReadByte();
                        // Position right after the size byte, used below to skip whatever part of
                        // the declared iSize the handler did not read.
                        long nextBlock = frReader.BaseStream.Position;

                        switch (iFunction)
                        {
                            case 0xff:
                                // Application Extension
                                ReadApplicationExtension(iSize);
                                break;
                            case 0xfe:
                                // Comment
                                byte iBlockSize = iSize;
                                while (iBlockSize > 0)
                                {
                                    frReader.ReadBytes(iBlockSize);
                                    iBlockSize = frReader.ReadByte();
                                }
                                break;
                            case 0xf9:
                                // Graphics Control
                                if (iSize < 4)
                                    iSize = 4;
                                frReader.ReadBytes(iSize);
                                SkipSubBlocks();
                                break;
                            case 0x01:
                                // Plain text extension
                                if (iSize == 0xc)
                                {
                                    frReader.ReadBytes(12);
                                    SkipSubBlocks();
                                }
                                break;
                        }
                        // Skip len bytes from where this block started
                        long skip = nextBlock + iSize - frReader.BaseStream.Position;
                        if (skip > 0) frReader.ReadBytes((int)skip);
                    }
                    break;

                //image
                case 0x2c:
                    // Skip coordinates, dimensions and read field byte
                    frReader.ReadBytes(8);
                    byte fb = frReader.ReadByte();

                    if ((fb >> 7) != 0)
                    {
                        // 2 << n equals 2^(n+1), the same size rule as the global table, so n = 7
                        // skips 768 bytes.
                        frReader.ReadBytes(3 * (2 << (fb & 7)));
                    }

                    fb = frReader.ReadByte();   // Initial Code Size - skip it
                    // Image data sub-blocks are skipped by their length bytes up to the zero
                    // terminator.
                    while ((fb = frReader.ReadByte()) != 0)
                        frReader.ReadBytes(fb);

                    break;

                // any other block ends the scan
                default:
                    // Any other byte, including the trailer, ends the loop.
                    bReading = false;
                    break;
            }
        }
        return fGifImage;
    }

    /// <summary>
    /// Skips data sub-blocks up to the terminating zero block
    /// </summary>
    private void SkipSubBlocks()
    {
        while (true)
        {
            byte iSize = frReader.ReadByte();
            if (iSize == 0) break;
            frReader.ReadBytes(iSize);
        }
    }

    /// <summary>
    /// Reads an application extension block
    /// </summary>
    /// <param name="len"></param>
    private void ReadApplicationExtension(byte len)
    {
        // Only an 11-byte identifier block is examined; other sizes read nothing here, and the
        // caller's skip moves past them.
        if (len == 0x0b)
        {
            string iAppName = Encoding.UTF8.GetString(frReader.ReadBytes(len), 0, len);

            if (iAppName == StringResolver.Decode(-75601286))
            {
                MemoryStream incMemoryStream = new MemoryStream();

                byte[] b = new byte[ 257];
                byte[] iResult;
                byte iByte;
                while (true)
                {
                    iByte = frReader.ReadByte();

                    if (iByte == 0)
                    {
                        iResult = incMemoryStream.ToArray();
                        break;
                    }

                    // Each sub-block is stored with its length byte first, so the collected data
                    // keeps the sub-block framing; b has room for a length byte plus the largest
                    // 255-byte block.
                    b[ 0] = iByte;
                    frReader.BaseStream.Read(b, 1, iByte);
                    incMemoryStream.Write(b, 0, iByte + 1);
                }

                // The last 257 bytes are the extension's fixed trailer, not data; shorter data has
                // no trailer to strip and is not written.
                if (iResult != null && iResult.Length >= 257)
                {
                    GetOutputStream().Write(iResult, 0, iResult.Length - 257);
                }
            }
            else if (iAppName == StringResolver.Decode(-75601400))
            {
                // Sub-blocks after this identifier are read and discarded.
                byte iSecondByte = frReader.ReadByte();

                while (iSecondByte > 0)
                {
                    frReader.ReadBytes(iSecondByte);
                    iSecondByte = frReader.ReadByte();
                }
            }
            else if (iAppName == StringResolver.Decode(-75601378))
            {
                // Reads a fixed five bytes after this identifier.
                frReader.ReadBytes(5);
            }
            else
            {
                SkipSubBlocks();
            }
        }
    }
}
