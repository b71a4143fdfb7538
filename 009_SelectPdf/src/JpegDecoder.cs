/*
 * Parses the marker segments of a JPEG stream one marker at a time and fills fields of a shared
 * DecoderContext with frame, scan, table and APPn header data. DecodeUntilMarker drives the work:
 * it obtains a marker code into context.ajrb, dispatches it to a reader, and returns when a scan
 * header or the end of the image is reached. A reader returns false when an input call on
 * context.ajon returns false, and the marker code is then kept so the next call retries it.
 * SaveMarker also keeps a partly read segment to resume it, and COM and APPn segments use handlers
 * that SetMarkerHandler and SetMarkerLength can replace.
 */
using System;
using System.IO;

/// <summary>
///     Reads the marker segments of a JPEG stream.
/// </summary>
internal sealed class JpegDecoder
{
    private readonly DecoderContext context;
    /// <summary>
    /// Reader for COM segments. It skips them unless SetMarkerHandler or SetMarkerLength installs
    /// another reader.
    /// </summary>
    private DecoderContext.SegmentHandler commentHandler;
    /// <summary>
    /// Number of COM bytes SaveMarker keeps. It is set only by SetMarkerLength.
    /// </summary>
    private int commentLengthLimit;
    private bool sawStartOfImage;
    private bool sawFrameHeader;
    /// <summary>
    /// Restart marker number expected next, kept in the range 0 to 7 by ReadRestartMarker and reset
    /// to 0 by each scan header.
    /// </summary>
    private int nextRestartIndex;
    /// <summary>
    /// Count of bytes passed over while searching for a marker. FindNextMarker clears it once a
    /// marker is found, and SkipBytes adds to it.
    /// </summary>
    private int discardedBytes;
    /// <summary>
    /// One reader per APPn marker, indexed by marker code minus APP0.
    /// </summary>
    private DecoderContext.SegmentHandler[] appHandlers = new DecoderContext.SegmentHandler[16];
    /// <summary>
    /// Per-APPn byte limits for SaveMarker, parallel to appHandlers.
    /// </summary>
    private int[] appLengthLimits = new int[16];

    /// <summary>
    /// Segment whose saving was suspended, so the next SaveMarker call continues into the same
    /// buffer instead of reading the length again.
    /// </summary>
    private ByteBuffer pendingSegment;
    /// <summary>
    /// Bytes of pendingSegment already filled when reading was suspended.
    /// </summary>
    private int savedBytes;

    public JpegDecoder(DecoderContext cinfo)
    {
        context = cinfo;
        commentHandler = SkipVariable;

        // Every APPn marker is skipped by default. APP0 and APP14 are then given ReadAppMarker so
        // their fixed headers are still examined.
        for (var i = 0; i < 16; i++)
        {
            appHandlers[i] = SkipVariable;
            appLengthLimits[i] = 0;
        }

        appHandlers[0] = ReadAppMarker;
        appHandlers[14] = ReadAppMarker;

        Reset();
    }

    /// <summary>
    /// Prepares the decoder and context for a new stream. Clearing context.ajrb means no marker is
    /// pending, and clearing sawStartOfImage makes the next DecodeUntilMarker read the first marker
    /// directly.
    /// </summary>
    public void Reset()
    {
        // ReadFrameHeader allocates a new array through ajro only when ajth() returns null.
        context.ajro(null);
        // ReadScanHeader increments this once per scan header, so after a reset it counts the
        // scans seen.
        context.ajpp = 0;
        context.ajrb = 0;
        sawStartOfImage = false;
        sawFrameHeader = false;

        discardedBytes = 0;
        pendingSegment = null;
    }

    /// <summary>
    /// Processes markers until SOS or EOI is reached or input runs short. Each pass reuses a
    /// pending marker code if one exists; otherwise it reads one. When a reader suspends, ajrb is
    /// not cleared, so the next call reruns that reader for the same marker.
    /// </summary>
    public JpegReadResult DecodeUntilMarker()
    {
        for (;;)
        {
            if (context.ajrb == 0)
            {
                // The first marker must sit at the very start of the stream. Later markers are
                // searched for, and any bytes before them are skipped.
                if (!context.ajrh.sawStartOfImage)
                {
                    if (!ReadFirstMarker())
                        return JpegReadResult.JPEG_SUSPENDED;
                }
                else if (!FindNextMarker())
                {
                    return JpegReadResult.JPEG_SUSPENDED;
                }
            }

            switch ((JpegMarker2)context.ajrb)
            {
                case JpegMarker2.SOI:
                    if (!ReadStartOfImage())
                        return JpegReadResult.JPEG_SUSPENDED;
                    break;
                case JpegMarker2.SOF0:
                case JpegMarker2.SOF1:
                    if (!ReadFrameHeader(false))
                        return JpegReadResult.JPEG_SUSPENDED;
                    break;
                case JpegMarker2.SOF2:
                    if (!ReadFrameHeader(true))
                        return JpegReadResult.JPEG_SUSPENDED;
                    break;
                case JpegMarker2.SOS:
                    if (!ReadScanHeader())
                        return JpegReadResult.JPEG_SUSPENDED;
                    context.ajrb = 0;
                    // The marker is cleared before returning so the next call searches for a new
                    // one rather than reading this scan header again.
                    return JpegReadResult.JPEG_REACHED_SOS;
                case JpegMarker2.EOI:
                    context.ajrb = 0;
                    return JpegReadResult.JPEG_REACHED_EOI;
                case JpegMarker2.DAC:
                    if (!SkipVariable(context))
                        return JpegReadResult.JPEG_SUSPENDED;
                    break;
                case JpegMarker2.DHT:
                    if (!ReadHuffmanTables())
                        return JpegReadResult.JPEG_SUSPENDED;
                    break;
                case JpegMarker2.DQT:
                    if (!ReadQuantTables())
                        return JpegReadResult.JPEG_SUSPENDED;
                    break;
                case JpegMarker2.DRI:
                    if (!ReadRestartInterval())
                        return JpegReadResult.JPEG_SUSPENDED;
                    break;
                case JpegMarker2.APP0:
                case JpegMarker2.APP1:
                case JpegMarker2.APP2:
                case JpegMarker2.APP3:
                case JpegMarker2.APP4:
                case JpegMarker2.APP5:
                case JpegMarker2.APP6:
                case JpegMarker2.APP7:
                case JpegMarker2.APP8:
                case JpegMarker2.APP9:
                case JpegMarker2.APP10:
                case JpegMarker2.APP11:
                case JpegMarker2.APP12:
                case JpegMarker2.APP13:
                case JpegMarker2.APP14:
                case JpegMarker2.APP15:
                    // The handler is chosen by offset from APP0. For example, APP2 uses
                    // appHandlers[2].
                    if (!context.ajrh.appHandlers[context.ajrb - (int)JpegMarker2.APP0].Invoke(context))
                        return JpegReadResult.JPEG_SUSPENDED;
                    break;
                case JpegMarker2.COM:
                    if (!context.ajrh.commentHandler(context))
                        return JpegReadResult.JPEG_SUSPENDED;
                    break;
                case JpegMarker2.DNL:
                    if (!SkipVariable(context))
                        return JpegReadResult.JPEG_SUSPENDED;
                    break;
            }

            // Markers that no case lists fall through to here. They are cleared without their
            // segment being read.
            context.ajrb = 0;
        }
    }

    /// <summary>
    ///     Reads the restart marker expected next in the stream, resynchronizing
    ///     when a different marker is found. Returns false if suspension is required.
    /// </summary>
    public bool ReadRestartMarker()
    {
        // Searches for a marker only if none is pending, so a marker left by an earlier suspended
        // search is reused.
        if (context.ajrb == 0 && !FindNextMarker()) return false;

        // The expected code is RST0 plus the index. For example, index 3 expects RST3.
        if (context.ajrb == (int)JpegMarker2.RST0 + context.ajrh.nextRestartIndex)
        {
            context.ajrb = 0;
        }
        else
        {
            // A different marker is handed to this call together with the expected index. A false
            // result suspends before the index is advanced.
            if (!context.ajon.__n8706bd449731068c02a12ff9(context, context.ajrh.nextRestartIndex))
                return false;
        }

        /* Update next-restart state */

        context.ajrh.nextRestartIndex = context.ajrh.nextRestartIndex + 1 & 7;
        // The index has just been advanced modulo 8, so 7 wraps to 0.
        return true;
    }

    /// <summary>
    ///     Scans forward to the next marker and stores its code as the unread marker.
    /// </summary>
    public bool FindNextMarker()
    {
        // Holds each byte returned by the input call.
        int temp;

        for (;;)
        {
            if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out temp))
                return false;

            /* Search for 0xFF byte; normally this will be the first byte read */
            while (temp != 0xff)
            {
                context.ajrh.discardedBytes++;

                if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out temp))
                    return false;
            }

            /* Skip any fill bytes */
            do
            {
                // Any run of 0xFF fill bytes is consumed, and the first non-0xFF byte becomes the
                // marker candidate.
                if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out temp))
                    return false;
            } while (temp == 0xff);

            // A nonzero byte ends the search. A zero after 0xFF is stuffed data, so the search
            // starts over. For example, the bytes FF 00 FF D9 yield the code D9 with 2 bytes
            // counted along the way.
            if (temp != 0)
                break;

            /* A stuffed zero byte is data, not a marker */
            context.ajrh.discardedBytes += 2;
        }

        if (context.ajrh.discardedBytes != 0)
            context.ajrh.discardedBytes = 0;

        // A nonzero ajrb marks a pending marker that DecodeUntilMarker will dispatch.
        context.ajrb = temp;

        return true;
    }

    /// <summary>
    /// Only COM and APP0 to APP15 can be given a handler. Any other marker code is ignored.
    /// </summary>
    public void SetMarkerHandler(int marker, DecoderContext.SegmentHandler readerine)
    {
        if (marker == (int)JpegMarker2.COM)
        {
            commentHandler = readerine;
            return;
        }

        if (marker >= (int)JpegMarker2.APP0 && marker <= (int)JpegMarker2.APP15)
            appHandlers[marker - (int)JpegMarker2.APP0] = readerine;
    }

    /// <summary>
    /// Chooses how a COM or APPn segment is read. A nonzero limit saves up to that many bytes
    /// through SaveMarker. Zero means skip, except APP0 and APP14, which still parse their headers
    /// through ReadAppMarker.
    /// </summary>
    public void SetMarkerLength(int marker, int length_limit)
    {
        DecoderContext.SegmentHandler readerAction;
        if (length_limit != 0)
        {
            readerAction = SaveMarker;

            if (marker == (int)JpegMarker2.APP0)
            {
                // The APP0 and APP14 limits are raised to the header sizes their examiners need.
                // For example, a limit of 5 for APP0 becomes 14.
                if (length_limit < 14) length_limit = 14;
            }
            else if (marker == (int)JpegMarker2.APP14)
            {
                if (length_limit < 12) length_limit = 12;
            }
        }
        else
        {
            readerAction = SkipVariable;

            if (marker == (int)JpegMarker2.APP0 || marker == (int)JpegMarker2.APP14) readerAction = ReadAppMarker;
        }

        if (marker == (int)JpegMarker2.COM)
        {
            commentHandler = readerAction;
            commentLengthLimit = length_limit;
            return;
        }

        if (marker >= (int)JpegMarker2.APP0 && marker <= (int)JpegMarker2.APP15)
        {
            appHandlers[marker - (int)JpegMarker2.APP0] = readerAction;
            appLengthLimits[marker - (int)JpegMarker2.APP0] = length_limit;
        }
    }

    public bool IsImageStarted()
    {
        return sawStartOfImage;
    }

    public bool IsFrameHeaderRead()
    {
        return sawFrameHeader;
    }
    public int GetRestartIndex()
    {
        return nextRestartIndex;
    }

    public int GetSkippedBytes()
    {
        return discardedBytes;
    }

    public void SkipBytes(int length)
    {
        discardedBytes += length;
    }

    #region

    /// <summary>
    /// Saves the first bytes of a COM or APPn segment, up to its limit, into a ByteBuffer added to
    /// lp.ajqk, then skips the rest of the segment. On a first call, a length field of 20 gives 18
    /// data bytes; with a limit of 10, it saves 10 and skips 8.
    /// </summary>
    private static bool SaveMarker(DecoderContext lp)
    {
        var ex = lp.ajrh;
        var length = 0;
        var data = ex.pendingSegment;
        byte[] b;
        int firstChunkLength;
        int savedLength;
        var offset = 0;

        if (data == null)
        {
            if (!lp.ajon.__n8706bd449731068c02a12ff9(out length)) return false;

            // The length field counts its own two bytes, so they are subtracted. A field below 2
            // leaves nothing to save.
            length -= 2;
            if (length >= 0)
            {
                firstChunkLength = lp.ajrb == (int)JpegMarker2.COM
                    ? ex.commentLengthLimit
                    : ex.appLengthLimits[lp.ajrb - (int)JpegMarker2.APP0];
                if (length < firstChunkLength) firstChunkLength = length;

                // The buffer is created and recorded before any data is read, so a suspension
                // during the loop can resume into it.
                data = new ByteBuffer((byte)lp.ajrb, length, firstChunkLength);
                b = data.Data();
                ex.pendingSegment = data;

                ex.savedBytes = 0;
                savedLength = 0;
            }
            else
            {
                firstChunkLength = 0;
                savedLength = 0;
                b = null;
            }
        }
        else
        {
            /* Resume a marker whose reading was suspended */
            savedLength = ex.savedBytes;
            b = data.Data();
            firstChunkLength = b.Length;
            offset = savedLength;
        }

        byte[] buf = null;
        if (firstChunkLength != 0)
            buf = new byte[b.Length];

        while (savedLength < firstChunkLength)
        {
            // The progress is stored before each read that can suspend, so a resumed call starts
            // at the right offset.
            ex.savedBytes = savedLength;
            if (!lp.ajon.__n6db190a1b9bc817b1cffee38())
                return false;

            var read = lp.ajon.__na7a09d7d34f6636ad68c1e40(buf, firstChunkLength - savedLength);

            System.Buffer.BlockCopy(buf, 0, b, offset, read);
            savedLength += read;
            offset += read;
        }

        if (data != null)
        {
            lp.ajqk.Add(data);
            b = data.Data();
            offset = 0;
            // What remains is the part of the segment beyond the saved chunk, which is skipped
            // below.
            length = data.Length() - firstChunkLength;
        }

        // The segment is complete, so the next COM or APPn marker starts fresh with its own length
        // field.
        ex.pendingSegment = null;

        var marker = (JpegMarker2)lp.ajrb;
        // APP0 and APP14 are examined from a copy of the saved bytes, taken from offset 0.
        if (firstChunkLength != 0 && (marker == JpegMarker2.APP0 || marker == JpegMarker2.APP14))
        {
            buf = new byte[b.Length];
            System.Buffer.BlockCopy(b, offset, buf, 0, b.Length - offset);
        }

        switch (marker)
        {
            case JpegMarker2.APP0:
                ExamineApp0(lp, buf, firstChunkLength, length);
                break;
            case JpegMarker2.APP14:
                ExamineApp14(lp, buf, firstChunkLength, length);
                break;
        }

        if (length > 0)
            lp.ajon.__n8706bd449731068c02a12ff9(length);

        return true;
    }


    /// <summary>
    /// Skips a whole segment using its length field. A field of 2 or less leaves nothing to skip.
    /// </summary>
    private static bool SkipVariable(DecoderContext lp)
    {
        if (!lp.ajon.__n8706bd449731068c02a12ff9(out var length))
            return false;
        length -= 2;

        if (length > 0)
            lp.ajon.__n8706bd449731068c02a12ff9(length);

        return true;
    }

    /// <summary>
    /// Reads up to 14 bytes of an APPn segment for examination and skips the rest. For example, a
    /// length field of 40 gives 38 bytes: 14 are read and 24 are skipped. A field of 10 reads all 8
    /// data bytes.
    /// </summary>
    private static bool ReadAppMarker(DecoderContext lp)
    {
        if (!lp.ajon.__n8706bd449731068c02a12ff9(out var length))
            return false;

        length -= 2;
        /* Read at most the fixed header of the segment */
        var skipCount = 0;
        if (length >= 14)
            skipCount = 14;
        else if (length > 0) skipCount = length;

        var b = new byte[14];
        for (var i = 0; i < skipCount; i++)
        {
            if (!lp.ajon.__na7a09d7d34f6636ad68c1e40(out var temp))
                return false;

            b[i] = (byte)temp;
        }

        length -= skipCount;

        switch ((JpegMarker2)lp.ajrb)
        {
            case JpegMarker2.APP0:
                ExamineApp0(lp, b, skipCount, length);
                break;
            case JpegMarker2.APP14:
                ExamineApp14(lp, b, skipCount, length);
                break;
            /* Nothing to do for other marker types */
        }


        if (length > 0)
            lp.ajon.__n8706bd449731068c02a12ff9(length);

        return true;
    }

    /// <summary>
    /// Uses the fields only when at least 14 bytes are present and begin with the five-byte JFIF
    /// signature. Otherwise the defaults set by ReadStartOfImage remain.
    /// </summary>
    private static void ExamineApp0(DecoderContext cinfo, byte[] d, int datalen, int remaining)
    {
        if (datalen >= 14 && d[0] == 74 && d[1] == 70 && d[2] == 73 &&
            d[3] == 70 &&
            d[4] == 0)
        {
            /* Found JFIF APP0 marker: save info */

            cinfo.ajqb = true;
            cinfo.ajqc = d[5];
            cinfo.ajqd = d[6];
            cinfo.ajqe = (ColorTransform)d[7];
            // The two-byte values are big-endian. For example, d[8]=1 and d[9]=44 give 300.
            cinfo.ajqf = (short)((d[8] << 8) + d[9]);
            cinfo.ajqg = (short)((d[10] << 8) + d[11]);
        }
    }

    /// <summary>
    /// The Adobe header needs 12 bytes. Byte 11 holds the transform value stored in ajqi.
    /// </summary>
    private static void ExamineApp14(DecoderContext lp, byte[] d, int datalen, int remaining)
    {
        /* Check for Adobe marker */
        if (datalen < 12 || d[0] != 65 || d[1] != 100 || d[2] != 111 ||
            d[3] != 98 ||
            d[4] != 101)
            return;
        /* Found Adobe APP14 marker */
        var transform = d[11];
        lp.ajqh = true;
        lp.ajqi = (byte)transform;
    }

    #endregion

    /// <summary>
    /// Resets per-image fields to their defaults before any APPn or frame header can set them. The
    /// restart interval ajqa becomes 0, and the JFIF values become 1.
    /// </summary>
    private bool ReadStartOfImage()
    {
        context.ajqa = 0;
        context.ajor = ColorSpace4.JCS_UNKNOWN;
        context.ajqj = false;
        context.ajqb = false;
        context.ajqc = 1; /* set default JFIF APP0 values */
        context.ajqd = 1;
        context.ajqe = ColorTransform.Unknown;
        context.ajqf = 1;
        context.ajqg = 1;
        context.ajqh = false;
        context.ajqi = 0;

        // From here on, DecodeUntilMarker searches for markers instead of expecting them at the
        // current position.
        context.ajrh.sawStartOfImage = true;
        return true;
    }

    /// <summary>
    ///     Common code for SOF0, SOF1, SOF2.
    /// </summary>
    private bool ReadFrameHeader(bool is_prog)
    {
        // SOF2 passes true and SOF0 and SOF1 pass false.
        context.ajpz = is_prog;

        if (!context.ajon.__n8706bd449731068c02a12ff9(out var length))
            return false;

        if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out context.ajpx))
            return false;

        if (!context.ajon.__n8706bd449731068c02a12ff9(out var tm))
            return false;

        context.ajop = tm;

        if (!context.ajon.__n8706bd449731068c02a12ff9(out tm))
            return false;

        context.ajoo = tm;

        if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out context.ajoq))
            return false;

        if (context.ajth() == null) context.ajro(CodecSettings.CreateArray(context.ajoq));
        // Each component takes three bytes. The first byte is later matched as the component id by
        // ReadScanHeader, and the second is split into two nibbles; for example, 0x21 gives Depth
        // 2 and Stride 1.
        for (var ci = 0; ci < context.ajoq; ci++)
        {
            context.ajth()[ci].Height(ci);

            if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var temp))
                return false;

            context.ajth()[ci].Width(temp);


            if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out temp))
                return false;

            context.ajth()[ci].Depth(temp >> 4 & 15);
            context.ajth()[ci].Stride(temp & 15);

            if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out temp))
                return false;

            context.ajth()[ci].Pitch(temp);
        }

        context.ajrh.sawFrameHeader = true;
        return true;
    }

    /// <summary>
    /// Reads a scan header. It maps each listed component id to its index in the frame's component
    /// array, records the per-component nibbles and the scan's range and approximation values, and
    /// restarts the restart-marker count.
    /// </summary>
    private bool ReadScanHeader()
    {
        if (!context.ajon.__n8706bd449731068c02a12ff9(out var length))
            return false;

        if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var n))
            return false;

        // A component count larger than ajqs would overflow the index table, so it is rejected
        // before anything is stored.
        if (n > context.ajqs.Length)
            throw new InvalidDataException("Invalid component count in scan header.");

        context.ajqr = n;

        for (var i = 0; i < n; i++)
        {
            if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var cc))
                return false;

            if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var c))
                return false;

            var index = -1;
            // The id is searched among the frame's components by the value ReadFrameHeader stored
            // with Width. An id that no component has throws.
            for (var j = 0; j < context.ajoq; j++)
                if (cc == context.ajth()[j].Width())
                {
                    index = j;
                    break;
                }

            if (index < 0)
                throw new InvalidDataException("Invalid component id in scan header.");

            context.ajqs[i] = index;

            context.ajth()[index].Channels(c >> 4 & 15);
            context.ajth()[index].Bias(c & 15);
        }


        if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var ss))
            return false;

        context.ajqx = ss;

        if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var se))
            return false;

        context.ajqy = se;

        if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var ah))
            return false;

        // The high and low nibbles are split. For example, 0x10 gives 1 and 0.
        context.ajqz = ah >> 4 & 15;
        context.ajra = ah & 15;

        /* Establish the starting state for this scan */
        context.ajrh.nextRestartIndex = 0;

        context.ajpp++;

        return true;
    }


    /// <summary>
    ///     Read Define Huffman Table Marker
    /// </summary>
    private bool ReadHuffmanTables()
    {
        // Reads every Huffman table in the segment. Each table takes one class/id byte, 16 length
        // counts and as many symbols as the counts add up to; for example, counts that sum to 12
        // consume 29 bytes.
        if (!context.ajon.__n8706bd449731068c02a12ff9(out var length))
            return false;

        length -= 2;

        var bits = new byte[17];
        var huffval = new byte[256];

        // A remainder of 16 bytes or fewer cannot hold another table header, so the loop stops.
        while (length > 16)
        {
            if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var read))
                return false;

            bits[0] = 0;
            var count = 0;
            for (var i = 1; i <= 16; i++)
            {
                if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var temp))
                    return false;

                bits[i] = (byte)temp;


                count += bits[i];
            }

            length -= 1 + 16;

            // The sum of the counts is checked against the 256-byte symbol array before any symbol
            // is read into it.
            if (count > huffval.Length)
                throw new InvalidDataException("Invalid Huffman table length.");

            for (var i = 0; i < count; i++)
            {
                if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var temp))
                    return false;

                huffval[i] = (byte)temp;
            }

            length -= count;

            CodeTables huffptr = null;

            // Bit 0x10 selects the AC table array, and clearing it leaves the table id. For
            // example, 0x11 selects AC table 1 and 0x01 selects DC table 1.
            if ((read & 0x10) != 0)
            {
                /* AC table definition */
                read &= 0xEF;
                if (read < 0 || read >= context.ajpw.Length)
                    throw new InvalidDataException("Invalid Huffman table id.");
                if (context.ajpw[read] == null) context.ajpw[read] = new CodeTables();

                huffptr = context.ajpw[read];
            }
            else
            {
                /* DC table definition */
                if (read < 0 || read >= context.ajpv.Length)
                    throw new InvalidDataException("Invalid Huffman table id.");
                if (context.ajpv[read] == null) context.ajpv[read] = new CodeTables();

                huffptr = context.ajpv[read];
            }

            // Both arrays are copied up to the table's own array sizes, so bits[0] and unused
            // symbol slots are copied too.
            Buffer.BlockCopy(bits, 0, huffptr.GetLengthCounts(), 0, huffptr.GetLengthCounts().Length);
            Buffer.BlockCopy(huffval, 0, huffptr.GetSymbols(), 0, huffptr.GetSymbols().Length);
        }

        return true;
    }

    /// <summary>
    /// Reads each quantization table in the segment. The high nibble of the first byte selects
    /// 8-bit or 16-bit entries, and the low nibble selects the table id.
    /// </summary>
    private bool ReadQuantTables()
    {
        if (!context.ajon.__n8706bd449731068c02a12ff9(out var length))
            return false;

        length -= 2;

        while (length > 0)
        {
            if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var read))
                return false;

            var prec = read >> 4;
            read &= 0x0F;

            if (read >= context.ajpu.Length)
                throw new InvalidDataException("Invalid quantization table id.");

            if (context.ajpu[read] == null) context.ajpu[read] = new CoefficientBlock();

            CoefficientBlock temp = context.ajpu[read];

            for (var i = 0; i < 64; i++)
            {
                int tem;

                if (prec != 0)
                {
                    if (!context.ajon.__n8706bd449731068c02a12ff9(out tem))
                        return false;
                }
                else
                {
                    if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out tem))
                        return false;
                }

                // The i-th value read is stored at the position that BitMath.adgg gives for i.
                temp.Coefficients[BitMath.adgg[i]] = (short)tem;
            }

            // A table consumes 65 bytes with 8-bit entries and 129 with 16-bit entries.
            length -= 65;
            if (prec != 0)
                length -= 64;
        }

        return true;
    }

    /// <summary>
    /// Stores the 16-bit value after the length field in context.ajqa, which ReadStartOfImage sets
    /// to 0.
    /// </summary>
    private bool ReadRestartInterval()
    {
        if (!context.ajon.__n8706bd449731068c02a12ff9(out var length))
            return false;


        if (!context.ajon.__n8706bd449731068c02a12ff9(out var readad))
            return false;


        var temp = readad;
        context.ajqa = temp;

        return true;
    }

    private bool ReadFirstMarker()
    {
        /* The first marker is read directly, without searching for it */
        if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var read))
            return false;

        if (!context.ajon.__na7a09d7d34f6636ad68c1e40(out var readadfg))
            return false;

        // Anything other than FF followed by the SOI code as the first two bytes is rejected with
        // an exception rather than a suspension.
        if (read != 0xFF || readadfg != (int)JpegMarker2.SOI)
            throw new InvalidDataException("Not a JPEG file.");

        context.ajrb = readadfg;
        return true;
    }
}
