/// <summary>
/// Reads a JPEG from the stream supplied by ImageDecoder and turns it into a PDF image stream.
/// Decode copies the whole stream into the buffer. ReadSegments then walks segment lengths to take
/// width and height from the first baseline frame header, optionally collecting APP1 payloads, and
/// falls back to the marker-by-marker ReadDimensions scan when the walk runs off the data.
/// DecodeImage relies on the buffer and dimensions Decode stored: it wraps the untouched bytes and
/// fills the dictionary with width, height, read position, a colour space from GetColorSpace and
/// decode parameters. TryReadOrientation separately parses the EXIF TIFF header, and the byte-order
/// flag it sets in littleEndian steers ToUInt16 and ToUInt32.
/// </summary>
internal sealed class JpegExifReader : ImageDecoder
{
    private PdfStream2 imageStream;
    /// <summary>
    /// Set by TryReadOrientation from the TIFF byte-order mark; false, the state before any call,
    /// means big-endian reads.
    /// </summary>
    private bool littleEndian;
    private readonly byte[] exifHeader;

    /// <summary>
    /// Gates the collection of APP1 payloads in ReadSegments.
    /// </summary>
    private bool readExif;

    protected override void Decode()
    {
        // Rewinds so the copy starts at byte 0 whatever the stream's current position; a single
        // Read call is expected to fill the buffer.
        GetStream().Position = 0;
        byte[] buffer = new byte[GetStream().Length];
        GetStream().Read(buffer, 0, buffer.Length);
        this.SetBuffer(buffer);
        ReadSegments();
    }

    private void ReadSegments()
    {
        GetStream().Position = 0L;
        // The 8 stored here is what DecodeImage and CreateDecodeParameters later publish through
        // GetReadPosition.
        SetReadPosition(8);
        byte[] data = new byte[GetStream().Length];
        GetStream().Read(data, 0, data.Length);
        // Offset 4 is the length field of the first segment, on the assumption that the file opens
        // with the two-byte start marker followed directly by a segment marker; lengths are
        // big-endian and count their own two bytes, e.g. bytes 00 10 give 16.
        long position = 4L;
        bool reachedEnd = false;
        long segmentLength = 0L;
        if (position + 1L < data.Length)
        {
            segmentLength = (data[position] * 256) + data[position + 1L];
        }
        while (position < data.Length)
        {
            if (segmentLength < 2L)
            {
                reachedEnd = true;
                break;
            }
            // Adding the length moves from a length field to the next marker's 0xFF; e.g. a length
            // of 16 at offset 4 puts the next marker at 20, with its code byte at 21.
            position += segmentLength;
            if (position + 1L < data.Length)
            {
                // 192 (0xC0) is the baseline frame header: after 2 marker bytes, 2 length bytes
                // and 1 precision byte, height sits at +5..+6 and width at +7..+8, both
                // big-endian.
                if (data[position + 1] == 192)
                {
                    if (position + 8L >= data.Length)
                    {
                        reachedEnd = true;
                        break;
                    }
                    this.SetWidth((data[position + 7] * 256) + data[position + 8]);
                    SetHeight((data[position + 5] * 256) + data[position + 6]);
                    // Returns only when both are nonzero; otherwise the walk keeps going and may
                    // end in the fallback scan.
                    if (GetWidth() != 0 && GetHeight() != 0)
                    {
                        return;
                    }
                }
                else
                {
                    byte marker = data[position + 1];
                    // Steps over the marker onto its length field, so the next iteration's
                    // addition lands on the following marker.
                    position += 2;
                    if (position + 1L >= data.Length)
                    {
                        reachedEnd = true;
                        break;
                    }
                    segmentLength = (data[position] * 256) + data[position + 1];
                    // 225 (0xE1) is APP1; its payload, without the two length bytes, is appended
                    // only when readExif is set and the segment fits inside the data.
                    if (marker == 225 && readExif && segmentLength >= 2L && position + segmentLength <= data.Length)
                    {
                        AppendExifData(new System.IO.MemoryStream(data, (int)position + 2, (int)segmentLength - 2).ToArray());
                    }
                }
            }
            else
            {
                reachedEnd = true;
                break;
            }
        }
        // Any early stop, including a length below 2, falls back to reading markers one at a time
        // from the rewound stream.
        if (reachedEnd)
        {
            GetStream().Position = 0L;
            StreamSniffer.airl(GetStream(), 2);
            ReadDimensions(GetStream());
        }
    }

    private void AppendExifData(byte[] segment)
    {
        // Segments that do not start with exifHeader are ignored; matching ones lose the header
        // and the rest is appended to a memory stream created on first use, so several APP1
        // payloads concatenate.
        if (HasExifHeader(segment))
        {
            int headerLength = exifHeader.Length;
            if (GetMemoryStream() == null)
            {
                this.SetMemoryStream(new System.IO.MemoryStream());
            }
            GetMemoryStream().Write(segment, headerLength, segment.Length - headerLength);
        }
    }

    private bool HasExifHeader(byte[] segment)
    {
        int headerLength = exifHeader.Length;
        // Shorter segments cannot match and return false instead of indexing past their end.
        if (segment.Length < headerLength)
        {
            return false;
        }
        bool matches = true;
        for (int index = 0; index < headerLength; index++)
        {
            if (segment[index] != exifHeader[index])
            {
                matches = false;
                break;
            }
        }
        return matches;
    }

    internal override PdfStream2 DecodeImage()
    {
        // The raw JPEG bytes are wrapped without re-encoding; the entries below describe them,
        // with keys resolved at runtime by StringResolver.
        imageStream = new PdfStream2();
        imageStream.SetStream(new System.IO.MemoryStream(GetBuffer()));
        imageStream.SetNew(false);
        imageStream[StringResolver.Decode(-75527449)] = new PdfName(StringResolver.Decode(-75517593));
        imageStream[StringResolver.Decode(-75527467)] = new PdfName(StringResolver.Decode(-75517583));
        imageStream[StringResolver.Decode(-75600934)] = new NumericValue(GetWidth());
        imageStream[StringResolver.Decode(-75600938)] = new NumericValue(GetHeight());
        imageStream[StringResolver.Decode(-75600925)] = new NumericValue(GetReadPosition());
        imageStream[StringResolver.Decode(-75501114)] = new PdfName(StringResolver.Decode(-75601014));
        imageStream[StringResolver.Decode(-75522340)] = new PdfName(GetColorSpace());
        imageStream[StringResolver.Decode(-75600998)] = CreateDecodeParameters();
        return imageStream;
    }

    /// <summary>
    /// Returns false for layouts it does not accept and true otherwise, setting orientation only
    /// when a nonzero value was found; short reads throw EndOfStreamException from ReadBytes
    /// instead. It reads from the current position, so the stream must sit at the file's start.
    /// </summary>
    private bool TryReadOrientation(out int orientation)
    {
        byte markerPrefix = default;
        byte marker = 0;
        orientation = 0;
        System.IO.BinaryReader reader;
        System.IO.Stream stream = GetStream();
        reader = new System.IO.BinaryReader(stream);
        // 65496 is 0xFFD8, the JPEG start-of-image marker.
        if (ToUInt16(ReadBytes(2, reader)) != 65496)
        {
            return false;
        }
        long orientationPosition;
        ushort entryIndex;
        int orientationValue;
        // Skips non-APP1 segments by their length minus its own two bytes until marker 225 is
        // reached; a byte other than 0xFF ends the walk and fails the check below.
        while (true)
        {
            markerPrefix = reader.ReadByte();
            if (markerPrefix != 255)
            {
                break;
            }
            marker = reader.ReadByte();
            if (marker == 225)
            {
                break;
            }
            int segmentLength = ToUInt16(ReadBytes(2, reader)) - 2;
            if (segmentLength < 0)
            {
                return false;
            }
            long segmentEnd = stream.Position + segmentLength;
            stream.Seek(segmentLength, System.IO.SeekOrigin.Current);
            if (stream.Position != segmentEnd)
            {
                return false;
            }
        }
        if (markerPrefix != 255 || marker != 225)
        {
            return false;
        }
        // Skips the APP1 length; the 4-byte identifier after it is compared with a resolved
        // string, then two zero bytes must follow.
        ToUInt16(ReadBytes(2, reader));
        byte[] identifier = ReadBytes(4, reader);
        if (System.Text.Encoding.UTF8.GetString(identifier, 0, identifier.Length) != StringResolver.Decode(-75600984))
        {
            return false;
        }
        if (ToUInt16(ReadBytes(2, reader)) != 0)
        {
            return false;
        }
        // TIFF offsets are relative to this position, where the byte-order mark starts.
        long tiffStart = stream.Position;
        byte[] byteOrder = ReadBytes(2, reader);
        // This flag switches every later ToUInt16 and ToUInt32 call to the file's byte order.
        littleEndian = System.Text.Encoding.UTF8.GetString(byteOrder, 0, byteOrder.Length) == StringResolver.Decode(-75600985);
        // 42 is the TIFF identifier that follows the byte-order mark.
        if (ToUInt16(ReadBytes(2, reader)) != 42)
        {
            return false;
        }
        uint directoryOffset = ToUInt32(ReadBytes(4, reader));
        stream.Position = directoryOffset + tiffStart;
        ushort entryCount = ToUInt16(ReadBytes(2, reader));
        orientationPosition = 0L;
        // Each directory entry is 12 bytes: the 2-byte tag is read and the other 10 skipped. Tag
        // 274 (0x0112) is the orientation tag; if it appears more than once the last match wins.
        for (entryIndex = 0; entryIndex < entryCount; entryIndex++)
        {
            if (ToUInt16(ReadBytes(2, reader)) == 274)
            {
                orientationPosition = stream.Position - 2L;
            }
            stream.Seek(10L, System.IO.SeekOrigin.Current);
        }
        // orientationPosition starts at 0, so this branch always runs; with no tag found it
        // re-reads the stream's first two bytes, the start marker, which never equal 274, and
        // returns false.
        if (orientationPosition >= 0L)
        {
            stream.Position = orientationPosition;
            if (ToUInt16(ReadBytes(2, reader)) != 274)
            {
                return false;
            }
            // Skips the entry's type and count to reach its 4-byte value field.
            ToUInt16(ReadBytes(2, reader));
            ToUInt32(ReadBytes(4, reader));
            byte[] valueBytes = ReadBytes(4, reader);
            orientationValue = 0;

            // The first nonzero byte is taken as the value, which reads a small short in either
            // byte order: 06 00 00 00 and 00 06 00 00 both give 6.
            foreach (byte value in valueBytes)
            {
                if (value != 0)
                {
                    orientationValue = value;
                    break;
                }
            }
            // A zero value is rejected rather than reported.
            if (orientationValue == 0)
            {
                return false;
            }
            orientation = orientationValue;
        }
        return true;
    }

    /// <summary>
    /// Turns short reads into EndOfStreamException so callers never convert partial arrays.
    /// </summary>
    private byte[] ReadBytes(int count, System.IO.BinaryReader reader)
    {
        byte[] bytes = reader.ReadBytes(count);
        if (bytes.Length != count)
        {
            throw new System.IO.EndOfStreamException();
        }
        return bytes;
    }

    private ushort ToUInt16(byte[] bytes)
    {
        // Reverses the array in place when file and host order differ; e.g. big-endian 00 2A on a
        // little-endian host becomes 2A 00 and decodes as 42.
        if (littleEndian != System.BitConverter.IsLittleEndian)
        {
            System.Array.Reverse(bytes);
        }
        return System.BitConverter.ToUInt16(bytes, 0);
    }

    private uint ToUInt32(byte[] bytes)
    {
        if (littleEndian != System.BitConverter.IsLittleEndian)
        {
            System.Array.Reverse(bytes);
        }
        return System.BitConverter.ToUInt32(bytes, 0);
    }

    /// <summary>
    /// Scans the buffer's segments up to the scan header and maps its component count to a
    /// colour-space name; anything not matched keeps the default, the same resolved string as the
    /// three-component case.
    /// </summary>
    private string GetColorSpace()
    {
        int position, segmentLength, step;
        ushort marker;
        string colorSpace = StringResolver.Decode(-75501072);
        position = 0;
        step = 2;
        // BitConverter reads in host order, so on a little-endian host 55551 is the bytes FF D8;
        // the mask check on the next marker accepts any APPn marker, FF E0 to FF EF.
        if (GetBuffer().Length >= 4 && System.BitConverter.ToUInt16(GetBuffer(), position) == 55551)
        {
            position += step;
            if ((ushort)(System.BitConverter.ToUInt16(GetBuffer(), position) & 61695) == 57599)
            {
                while (true)
                {
                    position += step;
                    if (position + 1 >= GetBuffer().Length)
                    {
                        break;
                    }
                    segmentLength = System.BitConverter.ToUInt16(GetBuffer(), position);
                    // Swaps the two bytes to get the big-endian length on a little-endian host;
                    // adding it from the length field lands on the next marker.
                    segmentLength = segmentLength >> 8 | ((segmentLength << 8) & 65535);
                    position += segmentLength;
                    if (position + 1 >= GetBuffer().Length)
                    {
                        break;
                    }
                    marker = System.BitConverter.ToUInt16(GetBuffer(), position);
                    // 56063 is bytes FF DA, the start-of-scan marker; stepping over marker and
                    // length puts position on its component count. A count of 2, or any other
                    // unlisted value, leaves the loop scanning onward from there.
                    if (marker == 56063)
                    {
                        position += step + 2;
                        if (position >= GetBuffer().Length)
                        {
                            break;
                        }
                        switch (GetBuffer()[position])
                        {
                            case 1:
                                return StringResolver.Decode(-75501138);
                            case 2:
                                break;
                            case 3:
                                return StringResolver.Decode(-75501072);
                            case 4:
                                return StringResolver.Decode(-75501238);
                        }
                    }
                    else if (marker == 55807)
                    {
                        // Bytes FF D9, end of image, end the search with the default.
                        break;
                    }
                }
            }
        }
        return colorSpace;
    }

    /// <summary>
    /// Reads markers until a frame header is found and stores its height and width; there is no
    /// other exit, so data without one ends in an exception from the helpers.
    /// </summary>
    private void ReadDimensions(System.IO.Stream stream)
    {
        bool searching = true;
        while (searching)
        {
            switch (ReadMarker(stream))
            {
                // Codes 192 to 207 except 196, 200 and 204 are frame-header markers; the three
                // excepted codes, like every other marker, have their segment skipped.
                case 192:
                case 193:
                case 194:
                case 195:
                case 197:
                case 198:
                case 199:
                case 201:
                case 202:
                case 203:
                case 205:
                case 206:
                case 207:
                    // Skips the two length bytes and the precision byte; height precedes width.
                    stream.ReadByte();
                    stream.ReadByte();
                    stream.ReadByte();
                    SetHeight(ReadBigEndianUInt16(stream));
                    this.SetWidth(ReadBigEndianUInt16(stream));
                    searching = false;
                    break;
                case 196:
                case 200:
                case 204:
                default:
                    SkipSegment(stream);
                    break;
            }
        }
    }

    /// <summary>
    /// Returns the code byte after the 0xFF prefix, skipping repeated 0xFF fill bytes; throws when
    /// other bytes preceded the 0xFF, or EndOfStreamException when the data ends first.
    /// </summary>
    private ushort ReadMarker(System.IO.Stream stream)
    {
        int skipped = 0;
        int value = stream.ReadByte();
        for (; value != 255; value = stream.ReadByte())
        {
            if (value == -1)
            {
                throw new System.IO.EndOfStreamException();
            }
            skipped++;
        }
        do
        {
            // At end of stream the -1 from ReadByte cast to ushort becomes 65535, which ends this
            // loop; Convert.ToInt16 below then throws OverflowException.
            value = (ushort)stream.ReadByte();
        } while (value == 255);
        if (skipped != 0)
        {
            throw new System.Exception(StringResolver.Decode(-75600964));
        }
        value = System.Convert.ToInt16(value);
        return (ushort)value;
    }

    private void SkipSegment(System.IO.Stream stream)
    {
        // The length counts its own two bytes, so values under 2 are malformed; the remaining
        // bytes are skipped one at a time.
        int remaining = ReadBigEndianUInt16(stream);
        if (remaining < 2)
        {
            throw new System.Exception(StringResolver.Decode(-75600964));
        }
        remaining -= 2;
        for (; remaining > 0; remaining--)
        {
            stream.ReadByte();
        }
    }

    private int ReadBigEndianUInt16(System.IO.Stream stream)
    {
        // Big-endian: e.g. bytes 01 E0 give 480.
        int high = stream.ReadByte() << 8;
        int value = high | stream.ReadByte();
        return value;
    }

    private PropertyBag3 CreateDecodeParameters()
    {
        // Built fresh on each call from the current width and read position plus three constants,
        // with keys resolved at runtime.
        PropertyBag3 parameters = new PropertyBag3();
        parameters[StringResolver.Decode(-75601060)] = new NumericValue(GetWidth());
        parameters[StringResolver.Decode(-75601042)] = new AnnotationItem(true);
        parameters[StringResolver.Decode(-75685090)] = new NumericValue(-1);
        parameters[StringResolver.Decode(-75502442)] = new NumericValue(15);
        parameters[StringResolver.Decode(-75600925)] = new NumericValue(GetReadPosition());
        return parameters;
    }
}
