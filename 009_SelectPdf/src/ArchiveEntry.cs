/*
 * Moves one file or directory of a zip archive between a stream in memory and the archive format,
 * in both directions. When writing, WriteEntryData emits a local header with placeholder CRC and
 * sizes, then writes the data: stored, already compressed, or compressed now, and encrypted when
 * the owning archive's GetComment() is non-null. It then seeks back to patch the header, and
 * WriteCentralHeader reuses the offset, sizes and flags left behind. When reading,
 * ReadCentralHeader fills the fields, PrepareForRead loads the still-compressed bytes, and
 * GetStream inflates them on first use.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

/// <summary>
/// A single entry (file or directory) of a zip archive.
/// </summary>
internal sealed class ArchiveEntry : IDisposable
{
    /// <summary>
    /// Written at the start of every central directory record. Its lowest byte, 0x50, is what
    /// ReadData scans for when the compressed size is unknown.
    /// </summary>
    private const int CentralHeaderSignature = 0x02014B50;
    /// <summary>
    /// Checked by ReadLocalHeader at the stored offset; any other value makes it throw
    /// BadArchiveException.
    /// </summary>
    private const int LocalHeaderSignature = 0x04034B50;
    /// <summary>
    /// Chunk size for copying, compressing, inflating and CRC passes. ReadData also reads
    /// compressed bytes in pieces of at most this size.
    /// </summary>
    private const int BufferSize = 4096;

    /// <summary>
    /// Set to null by CloseStream and Dispose; Dispose uses a non-null name to decide whether the
    /// stream still needs closing.
    /// </summary>
    private string _name;
    /// <summary>
    /// CRC-32 of the uncompressed data. WriteData and WriteEntryData treat zero as "not yet
    /// computed" and then compute it themselves.
    /// </summary>
    private uint _crc;
    /// <summary>
    /// Holds the uncompressed data, or, while _isPending is true, the compressed bytes exactly as
    /// they sit in the archive.
    /// </summary>
    private Stream _stream;
    /// <summary>
    /// Zero until data is written or read. A negative value taken from a header makes ReadData scan
    /// for the next central record instead.
    /// </summary>
    private long _compressedSize;
    private long _uncompressedSize;
    /// <summary>
    /// When true, the entry closes _stream before replacing it and in CloseStream; when false, the
    /// caller keeps that duty.
    /// </summary>
    private bool _ownsStream;
    /// <summary>
    /// True while _stream holds compressed bytes. ReadFromSource and ReadCentralHeader set it;
    /// Decompress, SetStream and ResetState clear it. WriteData copies pending bytes verbatim
    /// instead of compressing them again.
    /// </summary>
    private bool _isPending;
    /// <summary>
    /// Output position of the local header's CRC field, recorded by WriteLocalHeader.
    /// PatchLocalHeader overwrites the CRC and the two sizes after it once they are known.
    /// </summary>
    private long _crcPosition;
    /// <summary>
    /// Set by WriteLocalHeader when writing and by ReadCentralHeader when reading.
    /// WriteCentralHeader and PrepareForRead then use it. As an int, it caps the offset at
    /// int.MaxValue.
    /// </summary>
    private int _localHeaderOffset;
    /// <summary>
    /// WriteLocalHeader may add Unicode and Encrypted here. ReadCentralHeader resets it to None
    /// once the name is decoded, so a later write recomputes both bits.
    /// </summary>
    private GeneralFlags _flags;
    private int _attributes;
    /// <summary>
    /// Decides whether the inflated result is checked against _crc by VerifyCrc.
    /// </summary>
    private bool _verifyCrc;
    /// <summary>
    /// When set, Decompress wraps the compressed bytes in a DeflateStream instead of inflating into
    /// memory. That path skips the CRC check and the size fix-up.
    /// </summary>
    private bool _useStreamingInflate;
    private ZipArchive _archive;
    /// <summary>
    /// Two bytes read after the cipher byte of an AES local header. DecryptBytes turns them back
    /// into _method, and WriteEncryptionHeader writes them out again.
    /// </summary>
    private byte[] _aesMethodBytes;
    private DateTime? _lastModified;
    private CompressionMethod _method = global::CompressionMethod.Deflated;
    private CompressionLevel3 _level = CompressionLevel3.Normal;

    /// <summary>
    /// Leaves every data field at its default; ReadCentralHeader fills them later from an archive.
    /// </summary>
    internal ArchiveEntry(ZipArchive archive)
    {
        _archive = archive;
    }

    public ArchiveEntry(ZipArchive archive, string name, Stream stream, bool ownsStream, FileAttributes attributes)
        : this(archive)
    {
        _name = name;
        _ownsStream = ownsStream;
        _stream = stream;
        // Kept as a raw int because it is written unchanged as the 4-byte external attributes
        // field of the central record.
        _attributes = (int)attributes;
    }

    /// <summary>
    /// The name of the entry inside the archive.
    /// </summary>
    public string GetName()
    {
        return _name;
    }

    public void SetName(string name)
    {
        // An empty name is refused here; during writing, IsOem437Encodable would also throw on it.
        if (name == null || name.Length == 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75758086));
        }
        _name = name;
    }

    public CompressionMethod CompressionMethod()
    {
        return _method;
    }

    public void SetCompressionMethod(CompressionMethod method)
    {
        _method = method;
    }

    public CompressionLevel3 CompressionLevel()
    {
        return _level;
    }

    public void SetCompressionLevel(CompressionLevel3 level)
    {
        if (_level != level)
        {
            // Pending bytes are inflated first because WriteData copies pending data unchanged.
            // Without this step, the new level would never reach the written archive.
            if (_isPending)
            {
                Decompress();
            }
            _level = level;
        }
    }

    public uint Crc()
    {
        return _crc;
    }

    /// <summary>
    /// Returns the uncompressed data of the entry, inflating it first when needed.
    /// </summary>
    public Stream GetStream()
    {
        // Only the first call inflates, since Decompress clears _isPending; later calls return the
        // same stream. Stored entries come back as the raw bytes.
        if (_isPending)
        {
            Decompress();
        }
        return _stream;
    }

    public long CompressedSize()
    {
        return _compressedSize;
    }

    public long UncompressedSize()
    {
        return _uncompressedSize;
    }

    public bool OwnsStream()
    {
        return _ownsStream;
    }

    public bool IsPending()
    {
        return _isPending;
    }

    public FileAttributes FileAttributes()
    {
        return (FileAttributes)_attributes;
    }

    public void SetFileAttributes(FileAttributes attributes)
    {
        _attributes = (int)attributes;
    }

    public bool UseStreamingInflate()
    {
        return _useStreamingInflate;
    }

    public void SetUseStreamingInflate(bool value)
    {
        _useStreamingInflate = value;
    }

    /// <summary>
    /// Code page for names without the Unicode flag. GetFallbackCodePage's 850 replaces it when
    /// HasLatinCharacters reports a match.
    /// </summary>
    public static int GetOemCodePage()
    {
        return 437;
    }

    private static int GetFallbackCodePage()
    {
        return 850;
    }

    internal DateTime? LastModified()
    {
        return _lastModified;
    }

    internal void SetLastModified(DateTime? value)
    {
        _lastModified = value;
    }

    /// <summary>
    /// Takes over the already compressed data of a checksum stream.
    /// </summary>
    public void ReadFromSource(ChecksumStream source)
    {
        if (source == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75758091));
        }
        // The old stream is closed only when this entry owns it.
        if (_stream != null && _ownsStream)
        {
            _stream.Close();
        }
        // The compressed buffer becomes the data, and the pending flag makes WriteData copy it as
        // is. The byte count and CRC come from the source, since the compressed length says
        // nothing about them.
        _stream = source.CloseAndGetBuffer();
        _compressedSize = _stream.Length;
        _uncompressedSize = source.GetByteCount();
        _isPending = true;
        _crc = source.GetChecksum();
        // The entry does not close the taken-over buffer.
        _ownsStream = false;
    }

    public void SetStream(Stream stream, bool ownsStream)
    {
        // The ReferenceEquals check stops a call that passes the current stream again from closing
        // it.
        if (_stream != null && _ownsStream && !ReferenceEquals(_stream, stream))
        {
            _stream.Close();
        }
        _ownsStream = ownsStream;
        _stream = stream;
        // Clears the CRC, the compressed size and the pending flag, so the next write compresses
        // afresh and recomputes the CRC. A null stream gives an uncompressed size of 0.
        ResetState();
        _uncompressedSize = stream != null ? stream.Length : 0L;
    }

    public void ResetState()
    {
        _compressedSize = 0L;
        _uncompressedSize = 0L;
        _isPending = false;
        _crc = 0u;
    }

    /// <summary>
    /// Writes the local header and the data of the entry.
    /// </summary>
    internal void WriteEntryData(Stream output)
    {
        // Missing or empty data forces Stored with no compression, so nothing goes through the
        // compressor and the sizes stay zero.
        if (_stream == null || _stream.Length == 0L)
        {
            _level = CompressionLevel3.NoCompression;
            _method = global::CompressionMethod.Stored;
        }
        // The header goes out with placeholder CRC and sizes. PatchLocalHeader fills them only
        // after the data is written and measured.
        WriteLocalHeader(output);
        WriteData(output);
        // The bytes just written are read back from the output, encrypted and written over the
        // same spot, so the output must be readable and seekable. The compressed size then becomes
        // the encrypted length, which can differ from the input length.
        if (_archive.GetComment() != null)
        {
            byte[] data = new byte[_compressedSize];
            output.Position -= _compressedSize;
            for (int i = 0; i < _compressedSize; i++)
            {
                data[i] = (byte)output.ReadByte();
            }
            byte[] encrypted = EncryptBytes(data);
            output.Position -= _compressedSize;
            for (int i = 0; i < encrypted.Length; i++)
            {
                output.WriteByte(encrypted[i]);
            }
            _compressedSize = encrypted.Length;
        }
        if (_crc == 0u)
        {
            _verifyCrc = false;
        }
        // When the CRC is still zero and no encryption applies, it is computed by reading the
        // entry's stream in BufferSize chunks. Verification is switched on only in that case.
        if (_crc == 0u && _archive.GetComment() == null && GetStream() != null)
        {
            long remaining = GetStream().Length;
            byte[] buffer = new byte[BufferSize];
            Stream source = GetStream();
            while (remaining > 0L)
            {
                int read = source.Read(buffer, 0, BufferSize);
                remaining -= read;
                _crc = Crc32.ComputeCrc(buffer, 0, read, _crc);
            }
            _verifyCrc = true;
        }
        // PatchLocalHeader restores the output position, so the next entry starts right after this
        // one's data.
        PatchLocalHeader(output);
    }

    /// <summary>
    /// Also nulls the name, which tells Dispose the entry is already closed.
    /// </summary>
    internal void CloseStream()
    {
        if (_stream != null)
        {
            if (_ownsStream)
            {
                _stream.Close();
            }
            _stream = null;
            _name = null;
        }
    }

    /// <summary>
    /// Writes the central directory record of the entry.
    /// </summary>
    internal void WriteCentralHeader(Stream output)
    {
        output.Write(BitConverter.GetBytes(CentralHeaderSignature), 0, 4);
        output.Write(BitConverter.GetBytes((short)45), 0, 2);
        if (_method == global::CompressionMethod.Aes)
        {
            output.Write(BitConverter.GetBytes((short)51), 0, 2);
        }
        else
        {
            output.Write(BitConverter.GetBytes((short)20), 0, 2);
        }
        // AES entries also get the Encrypted bit here when the archive's GetComment() is non-null.
        if (_method == global::CompressionMethod.Aes && _archive.GetComment() != null)
        {
            _flags |= GeneralFlags.Encrypted;
        }
        output.Write(BitConverter.GetBytes((short)_flags), 0, 2);
        output.Write(BitConverter.GetBytes((short)_method), 0, 2);

        // Without a stored time, the current local time is written.
        int dosTime;
        DateTime? lastModified = LastModified();
        if (lastModified.HasValue)
        {
            dosTime = ToDosDateTime(lastModified.Value);
        }
        else
        {
            dosTime = ToDosDateTime(DateTime.Now);
        }
        // Little-endian split of the packed value: the time in the low 16 bits comes first, then
        // the date.
        byte[] timeBytes = new byte[4];
        timeBytes[0] = (byte)dosTime;
        timeBytes[1] = (byte)((dosTime & 0xFF00) >> 8);
        timeBytes[2] = (byte)((dosTime & 0xFF0000) >> 16);
        timeBytes[3] = (byte)((dosTime & 0xFF000000L) >> 24);
        output.Write(timeBytes, 0, 4);

        // The sizes are cast to int, so only their low 32 bits are written.
        output.Write(BitConverter.GetBytes(_crc), 0, 4);
        output.Write(BitConverter.GetBytes((int)_compressedSize), 0, 4);
        output.Write(BitConverter.GetBytes((int)_uncompressedSize), 0, 4);

        // Repeats the choice WriteLocalHeader made: UTF-8 with the Unicode flag, otherwise 437, or
        // 850 when HasLatinCharacters matches. Because ASCII counts as Latin there, any
        // non-Unicode name with an ASCII character uses 850.
        Encoding encoding = (_flags & GeneralFlags.Unicode) != 0 ? Encoding.UTF8 : Encoding.GetEncoding(GetOemCodePage());
        if ((_flags & GeneralFlags.Unicode) == 0 && HasLatinCharacters(_name))
        {
            encoding = Encoding.GetEncoding(GetFallbackCodePage());
        }
        byte[] nameBytes = encoding.GetBytes(_name);
        int nameLength = encoding.GetByteCount(_name);
        output.Write(BitConverter.GetBytes((short)nameLength), 0, 2);
        if (_method == global::CompressionMethod.Aes)
        {
            output.WriteByte(47);
        }
        else
        {
            output.WriteByte(0);
        }
        // high byte of the extra field length, comment length, disk number and internal attributes
        for (int i = 0; i < 7; i++)
        {
            output.WriteByte(0);
        }
        // The offset comes from WriteLocalHeader, so WriteEntryData must have run for this entry
        // before its central record is written.
        output.Write(BitConverter.GetBytes(_attributes), 0, 4);
        output.Write(BitConverter.GetBytes(_localHeaderOffset), 0, 4);
        output.Write(nameBytes, 0, nameBytes.Length);
        if (_method == global::CompressionMethod.Aes && _archive.GetComment() != null)
        {
            output.Position += 36L;
            WriteEncryptionHeader(output);
        }
    }

    private int ToDosDateTime(DateTime value)
    {
        // UTC values are turned into local time because the DOS format has no time zone.
        value = value.Kind == DateTimeKind.Utc ? value.ToLocalTime() : value;
        // Day takes 5 bits, month 4 bits from bit 5, and years since 1980 7 bits from bit 9. Month
        // 3, day 15 gives 15 | 96 = 111, plus (year - 1980) << 9; years outside 1980–2107 are cut
        // by the mask.
        ushort date = (ushort)((value.Day & 31) | ((value.Month << 5) & 480) | (((value.Year - 1980) << 9) & 65024));
        // Seconds are halved. 14:30:46 gives 23 | 960 | 28672 = 29655, and 14:30:47 gives the same
        // value.
        ushort time = (ushort)((value.Second / 2 & 31) | ((value.Minute << 5) & 2016) | ((value.Hour << 11) & 63488));
        // The date goes into the high 16 bits and the time into the low 16.
        return (date << 16) | time;
    }

    private DateTime FromDosDateTime(int value)
    {
        uint date = (uint)(value >> 16);
        uint time = (uint)(value & 0xFFFF);
        ushort seconds = (ushort)((time & 31u) * 2u);
        ushort minutes = (ushort)((time & 2016u) >> 5);
        ushort hours = (ushort)((time & 63488u) >> 11);
        ushort day = (ushort)(date & 31u);
        ushort month = (ushort)((date & 480u) >> 5);
        ushort year = (ushort)(((date & 65024u) >> 9) + 1980u);
        // A zero month or day, or an impossible date such as day 31 of month 4, yields
        // DateTime.Now instead of letting the DateTime constructor throw.
        if (year > 0 && year <= 9999 && month > 0 && month <= 12 && day > 0 && IsValidDate(year, month, day)
            && hours < 24 && minutes < 60 && seconds < 60)
        {
            return new DateTime(year, month, day, hours, minutes, seconds);
        }
        return DateTime.Now;
    }

    internal bool IsValidDate(ushort year, ushort month, ushort day)
    {
        switch (month)
        {
            case 1:
                return day <= 31;
            case 2:
                // Gregorian leap rule: a year divisible by 4 is a leap year unless it is divisible
                // by 100 but not by 400, so 2000 is one and 2100 is not.
                if ((year % 4 == 0 && year % 100 != 0) || year % 400 == 0)
                {
                    return day <= 29;
                }
                return day <= 28;
            case 3:
                return day <= 31;
            case 4:
                return day <= 30;
            case 5:
                return day <= 31;
            case 6:
                return day <= 30;
            case 7:
                return day <= 31;
            case 8:
                return day <= 31;
            case 9:
                return day <= 30;
            case 10:
                return day <= 31;
            case 11:
                return day <= 30;
            case 12:
                return day <= 31;
            // Months 0 and 13–15, which the 4-bit field allows, are invalid.
            default:
                return false;
        }
    }

    /// <summary>
    /// Reads the central directory record of the entry; the signature has already been consumed.
    /// </summary>
    internal void ReadCentralHeader(Stream input)
    {
        // Skips the two 2-byte version fields, which are not kept.
        input.Position += 4L;
        _flags = (GeneralFlags)ZipArchive.ReadInt16(input);
        // An encrypted entry requires a non-null GetComment() on the archive. The cipher starts as
        // ZipCrypto, and ReadLocalHeader overrides it for AES entries.
        if ((_flags & GeneralFlags.Encrypted) != 0)
        {
            if (_archive.GetComment() == null)
            {
                throw new Exception(StringResolver.Decode(-75758208));
            }
        }
        if ((_flags & GeneralFlags.Encrypted) != 0)
        {
            _archive.SetCommentEncoding(CipherSettings.ZipCrypto);
        }
        _method = (CompressionMethod)ZipArchive.ReadInt16(input);
        // CRCs of AES entries are never verified.
        _verifyCrc = _method != global::CompressionMethod.Aes;
        // The data stays compressed until GetStream triggers Decompress.
        _isPending = true;

        int dosTime = ZipArchive.ReadInt32(input);
        SetLastModified(FromDosDateTime(dosTime));
        _crc = (uint)ZipArchive.ReadInt32(input);
        _compressedSize = ZipArchive.ReadInt32(input);
        _uncompressedSize = ZipArchive.ReadInt32(input);
        int nameLength = ZipArchive.ReadInt16(input);
        int extraLength = ZipArchive.ReadInt16(input);
        int commentLength = ZipArchive.ReadInt16(input);
        // Skips the disk number and the internal attributes.
        input.Position += 4L;
        _attributes = ZipArchive.ReadInt32(input);
        _localHeaderOffset = ZipArchive.ReadInt32(input);

        byte[] nameBytes = new byte[nameLength];
        input.Read(nameBytes, 0, nameLength);
        // Decodes with 437 first. If the result has Latin characters, the same bytes are decoded
        // again with 850, and backslashes in either result become forward slashes.
        Encoding encoding = (_flags & GeneralFlags.Unicode) != 0 ? Encoding.UTF8 : Encoding.GetEncoding(GetOemCodePage());
        _name = encoding.GetString(nameBytes, 0, nameBytes.Length);
        _name = _name.Replace('\\', '/');
        if ((_flags & GeneralFlags.Unicode) == 0)
        {
            _name = HasLatinCharacters(_name)
                ? Encoding.GetEncoding(GetFallbackCodePage()).GetString(nameBytes, 0, nameBytes.Length).Replace('\\', '/')
                : _name;
        }
        // When the lower-cased name starts with one resolved string, its first nine characters are
        // replaced by another resolved string.
        if (_name.ToLower().StartsWith(StringResolver.Decode(-75758168)))
        {
            _name = StringResolver.Decode(-75758152) + _name.Remove(0, 9);
        }
        // The extra field and the comment are skipped, leaving the stream at the next central
        // record.
        input.Position += extraLength + commentLength;
        _flags = GeneralFlags.None;
    }

    /// <summary>
    /// Reads the local header and the data of the entry from the archive stream.
    /// </summary>
    internal void PrepareForRead(Stream input, bool verifyCrc)
    {
        if (input == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75758264));
        }
        // The offset comes from ReadCentralHeader, which must run first.
        input.Position = _localHeaderOffset;
        _verifyCrc = verifyCrc;
        ReadLocalHeader(input);
        ReadData(input);
    }

    private void ReadData(Stream input)
    {
        // With a known size, exactly that many bytes are read into a MemoryStream sized in
        // advance. Too few remaining bytes, or a short read, raises BadArchiveException.
        if (_compressedSize > 0L)
        {
            MemoryStream buffer = new MemoryStream();
            int remaining = (int)_compressedSize;
            if (input.Length - input.Position < remaining)
            {
                throw new BadArchiveException(StringResolver.Decode(-75758265));
            }
            buffer.Capacity = remaining;
            byte[] chunk = new byte[BufferSize];
            while (remaining > 0)
            {
                int count = Math.Min(remaining, BufferSize);
                if (input.Read(chunk, 0, count) != count)
                {
                    throw new BadArchiveException(StringResolver.Decode(-75758265));
                }
                buffer.Write(chunk, 0, count);
                remaining -= count;
            }
            // With a non-null GetComment(), the whole buffer is decrypted at once and replaces the
            // compressed bytes.
            if (_archive.GetComment() != null)
            {
                buffer = new MemoryStream(DecryptBytes(buffer.ToArray()));
            }
            _stream = buffer;
            _ownsStream = true;
            return;
        }
        // A size of exactly zero leaves _stream untouched.
        if (_compressedSize < 0L)
        {
            // size unknown: read up to the start of the central directory
            MemoryStream buffer = new MemoryStream();
            int value = 0;
            bool reading = true;
            while (reading)
            {
                // At position p, a 0x50 byte makes the code step back to p and read a 4-byte
                // value, which moves to p+4. It then steps back 3, leaving the position at p+1.
                if ((value = input.ReadByte()) == 0x50)
                {
                    input.Position -= 1L;
                    int signature = ZipArchive.ReadInt32(input);
                    if (signature == CentralHeaderSignature)
                    {
                        reading = false;
                    }
                    // Scanning therefore resumes right after the 0x50 byte. When the signature
                    // matches, the stream stays one byte into it, and that 0x50 is not stored.
                    input.Position -= 3L;
                }
                if (reading)
                {
                    buffer.WriteByte((byte)value);
                }
            }
            _stream = buffer;
            // The compressed size becomes the number of bytes collected.
            _compressedSize = _stream.Length;
            _ownsStream = true;
        }
    }

    private void ReadLocalHeader(Stream input)
    {
        if (input == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75758331));
        }
        if (ZipArchive.ReadInt32(input) != LocalHeaderSignature)
        {
            throw new BadArchiveException(StringResolver.Decode(-75758320));
        }
        // Skips version, flags, method, time, CRC and both sizes (2+2+2+4+4+4+4 = 22 bytes); the
        // values from the central record are kept.
        input.Position += 22L;
        int nameLength = ZipArchive.ReadInt16(input);
        int extraLength = ZipArchive.ReadUInt16(input);
        // For AES, the code skips the name and 8 extra bytes, reads a cipher byte, then two method
        // bytes. That leaves the position 11 bytes into the extra field, the length
        // WriteLocalHeader declares for AES.
        if (_method == global::CompressionMethod.Aes)
        {
            input.Position += nameLength + 8;
            _archive.SetCommentEncoding((CipherSettings)input.ReadByte());
            _aesMethodBytes = new byte[2];
            input.Read(_aesMethodBytes, 0, 2);
            return;
        }
        if (extraLength > 2)
        {
            input.Position += nameLength;
            // The first two bytes of a longer extra field are read as an id; the value 23 is
            // rejected and any other id has its remaining bytes skipped.
            if (ZipArchive.ReadInt16(input) == 23)
            {
                throw new Exception(StringResolver.Decode(-75758880));
            }
            input.Position += extraLength - 2;
            return;
        }
        // An extra field of two bytes or fewer is skipped whole.
        input.Position += nameLength + extraLength;
    }

    private void Decompress()
    {
        if (_isPending)
        {
            if (_method == global::CompressionMethod.Deflated)
            {
                // Streaming is used only with a known positive size. A zero or negative size
                // always inflates into memory, so the real size can be measured.
                if (_uncompressedSize > 0L)
                {
                    _stream.Position = 0L;
                    if (_useStreamingInflate)
                    {
                        WrapInflateStream();
                    }
                    else
                    {
                        InflateToMemory();
                    }
                }
                else
                {
                    _stream.Position = 0L;
                    InflateToMemory();
                }
                _isPending = false;
                return;
            }
            // For Stored entries, the compressed bytes already are the data.
            if (_method == global::CompressionMethod.Stored)
            {
                _isPending = false;
                return;
            }
            // Any other method throws, including Aes when DecryptBytes has not restored the real
            // method.
            throw new NotSupportedException(StringResolver.Decode(-75758858) + _method.ToString() + StringResolver.Decode(-75758945));
        }
    }

    /// <summary>
    /// Fallback used when DeflateStream produced no bytes. The size is taken from the output
    /// unconditionally.
    /// </summary>
    private void InflateWithDecoder()
    {
        DeflateDecoder decoder = new DeflateDecoder(_stream, true);
        MemoryStream output = new MemoryStream();
        byte[] buffer = new byte[BufferSize];
        int read;
        while ((read = decoder.Read(buffer, 0, BufferSize)) > 0)
        {
            output.Write(buffer, 0, read);
        }
        if (_ownsStream)
        {
            _stream.Close();
        }
        _uncompressedSize = output.Length;
        _ownsStream = true;
        _stream = output;
        // SetLength plus Capacity make GetBuffer return exactly the data, so VerifyCrc sees no
        // trailing bytes.
        output.SetLength(_uncompressedSize);
        output.Capacity = (int)_uncompressedSize;
        if (_verifyCrc)
        {
            VerifyCrc(output.GetBuffer());
        }
        _stream.Position = 0L;
    }

    private void WrapInflateStream()
    {
        // Inflation happens lazily as the caller reads. The inner stream is disposed with the
        // wrapper only when the entry owned it, and _uncompressedSize keeps its header value.
        _stream = new System.IO.Compression.DeflateStream(_stream, System.IO.Compression.CompressionMode.Decompress, _ownsStream);
    }

    private void InflateToMemory()
    {
        // leaveOpen is true so _stream can be rewound for the InflateWithDecoder fallback.
        System.IO.Compression.DeflateStream inflater = new System.IO.Compression.DeflateStream(_stream, System.IO.Compression.CompressionMode.Decompress, true);
        MemoryStream output = new MemoryStream();
        byte[] buffer = new byte[BufferSize];
        bool anyRead = false;
        int read;
        while ((read = inflater.Read(buffer, 0, BufferSize)) > 0)
        {
            anyRead = true;
            output.Write(buffer, 0, read);
        }
        inflater.Dispose();
        if (!anyRead)
        {
            _stream.Position = 0L;
            InflateWithDecoder();
            return;
        }
        if (_ownsStream)
        {
            _stream.Close();
        }
        // A header size of 150 with 120 inflated bytes becomes 120. A header size of 100 with 120
        // inflated bytes stays 100, and SetLength then cuts the output to 100.
        if (_uncompressedSize < 0L || _uncompressedSize > output.Length)
        {
            _uncompressedSize = output.Length;
        }
        _ownsStream = true;
        _stream = output;
        output.SetLength(_uncompressedSize);
        output.Capacity = (int)_uncompressedSize;
        if (_verifyCrc)
        {
            VerifyCrc(output.GetBuffer());
        }
        _stream.Position = 0L;
    }

    private void WriteLocalHeader(Stream output)
    {
        // Recorded so the central record can point back here.
        _localHeaderOffset = (int)output.Position;
        output.Write(BitConverter.GetBytes(LocalHeaderSignature), 0, 4);
        if (_archive.GetComment() != null)
        {
            output.Write(BitConverter.GetBytes((short)51), 0, 2);
        }
        else
        {
            output.Write(BitConverter.GetBytes((short)20), 0, 2);
        }
        // The Unicode flag is set when the name does not survive a round trip through 437, or when
        // it has Latin characters and does not survive one through 850. Both headers then store
        // the name in UTF-8.
        if (!IsOem437Encodable(GetName()) || (HasLatinCharacters(GetName()) && !IsFallbackEncodable(GetName())))
        {
            _flags |= GeneralFlags.Unicode;
        }
        // With a non-null GetComment(), the Encrypted bit is set. An AES cipher also switches the
        // method to Aes and zeroes the CRC; ZipCrypto keeps the method.
        if (_archive.GetComment() != null)
        {
            _flags |= GeneralFlags.Encrypted;
            CipherSettings cipher = _archive.GetCommentEncoding();
            if (cipher == CipherSettings.Aes128 || cipher == CipherSettings.Aes192 || cipher == CipherSettings.Aes256)
            {
                _method = global::CompressionMethod.Aes;
                _crc = 0u;
            }
        }
        output.Write(BitConverter.GetBytes((short)_flags), 0, 2);
        output.Write(BitConverter.GetBytes((short)_method), 0, 2);

        int dosTime;
        if (LastModified().HasValue)
        {
            dosTime = ToDosDateTime(LastModified().Value);
        }
        else
        {
            dosTime = ToDosDateTime(DateTime.Now);
        }
        byte[] timeBytes = new byte[4];
        timeBytes[0] = (byte)dosTime;
        timeBytes[1] = (byte)((dosTime & 0xFF00) >> 8);
        timeBytes[2] = (byte)((dosTime & 0xFF0000) >> 16);
        timeBytes[3] = (byte)((dosTime & 0xFF000000L) >> 24);
        output.Write(timeBytes, 0, 4);

        // These three values are placeholders that PatchLocalHeader overwrites later.
        _crcPosition = output.Position;
        output.Write(BitConverter.GetBytes(_crc), 0, 4);
        output.Write(BitConverter.GetBytes((int)_compressedSize), 0, 4);
        output.Write(BitConverter.GetBytes((int)_uncompressedSize), 0, 4);

        Encoding encoding = (_flags & GeneralFlags.Unicode) != 0 ? Encoding.UTF8 : Encoding.GetEncoding(GetOemCodePage());
        if ((_flags & GeneralFlags.Unicode) == 0 && HasLatinCharacters(_name))
        {
            encoding = Encoding.GetEncoding(GetFallbackCodePage());
        }
        int nameLength = encoding.GetByteCount(_name);
        output.Write(BitConverter.GetBytes((short)nameLength), 0, 2);
        // The extra-field length is written as two bytes: 11 for AES, otherwise 0, then a zero
        // high byte.
        if (_method == global::CompressionMethod.Aes && _archive.GetComment() != null)
        {
            output.WriteByte(11);
        }
        else
        {
            output.WriteByte(0);
        }
        output.WriteByte(0);
        byte[] nameBytes = encoding.GetBytes(_name);
        output.Write(nameBytes, 0, nameBytes.Length);
        if (_method == global::CompressionMethod.Aes && _archive.GetComment() != null)
        {
            WriteEncryptionHeader(output);
        }
    }

    private void WriteData(Stream output)
    {
        // Missing or empty data writes nothing and leaves _compressedSize as it was.
        long remaining = _stream != null ? _stream.Length : 0L;
        if (remaining <= 0L)
        {
            return;
        }
        long start = output.Position;
        // Pending or stored data is copied raw. A CRC is computed only for Stored data whose CRC
        // is still zero, since pending data already has one from its source or header.
        if (_isPending || _method == global::CompressionMethod.Stored)
        {
            _stream.Position = 0L;
            byte[] buffer = new byte[BufferSize];
            bool computeCrc = _method == global::CompressionMethod.Stored && _crc == 0u;
            while (remaining > 0L)
            {
                int read = _stream.Read(buffer, 0, BufferSize);
                output.Write(buffer, 0, read);
                remaining -= read;
                if (computeCrc)
                {
                    _crc = Crc32.ComputeCrc(buffer, 0, read, _crc);
                }
            }
        }
        else if (_method == global::CompressionMethod.Deflated || _method == global::CompressionMethod.Aes)
        {
            _uncompressedSize = remaining;
            _stream.Position = 0L;
            _crc = 0u;
            byte[] buffer = new byte[BufferSize];
            Stream compressor = _archive.Filter(output);
            while (remaining > 0L)
            {
                int read = _stream.Read(buffer, 0, BufferSize);
                compressor.Write(buffer, 0, read);
                remaining -= read;
                _crc = Crc32.ComputeCrc(buffer, 0, read, _crc);
            }
            // Flushing and closing push every compressed byte to the output before it is measured.
            compressor.Flush();
            compressor.Close();
        }
        // The compressed size is how far the output advanced. An output moving from 1000 to 1350
        // gives 350.
        _compressedSize = output.Position - start;
    }

    private void PatchLocalHeader(Stream output)
    {
        if (output == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75758937));
        }
        // The position is saved and restored so that writing continues after the data.
        long position = output.Position;
        output.Position = _crcPosition;
        output.Write(BitConverter.GetBytes(_crc), 0, 4);
        output.Write(BitConverter.GetBytes((int)_compressedSize), 0, 4);
        output.Write(BitConverter.GetBytes((int)_uncompressedSize), 0, 4);
        output.Position = position;
    }

    private void VerifyCrc(byte[] data)
    {
        // Only the first _uncompressedSize bytes are compared. A mismatch raises
        // BadArchiveException.
        if (Crc32.ComputeCrc(data, 0, (int)_uncompressedSize, 0u) != _crc)
        {
            throw new BadArchiveException(StringResolver.Decode(-75758926));
        }
    }

    internal ArchiveEntry Clone()
    {
        // MemberwiseClone shares every other field, including _archive and the _aesMethodBytes
        // array. Only the stream is deep-copied, so the clone's data is independent.
        ArchiveEntry clone = (ArchiveEntry)MemberwiseClone();
        clone._stream = CopyToMemory(_stream);
        return clone;
    }

    /// <summary>
    /// Returns null for null. The source must be seekable, because it is read from position 0 and
    /// its position is restored afterwards.
    /// </summary>
    public static Stream CopyToMemory(Stream source)
    {
        if (source == null)
        {
            return null;
        }
        long position = source.Position;
        MemoryStream copy = new MemoryStream((int)source.Length);
        source.Position = 0L;
        byte[] buffer = new byte[32768];
        int read;
        while ((read = source.Read(buffer, 0, 32768)) != 0)
        {
            copy.Write(buffer, 0, read);
        }
        source.Position = position;
        // The copy's position mirrors the source's, so reading resumes at the same place.
        copy.Position = position;
        return copy;
    }

    private bool HasLatinCharacters(string value)
    {
        // An empty string gives false. Any ASCII character gives true, so most names qualify.
        char[] chars = value.ToCharArray();
        for (int i = 0; i < chars.Length; i++)
        {
            char c = chars[i];
            // Basic Latin, Latin-1 Supplement, Latin Extended-A/B, Extended Additional, Extended-C and Extended-D
            if (c <= 0x007F
                || (c >= 0x0080 && c <= 0x00FF)
                || (c >= 0x0100 && c <= 0x017F)
                || (c >= 0x0180 && c <= 0x024F)
                || (c >= 0x1E00 && c <= 0x1EFF)
                || (c >= 0x2C60 && c <= 0x2C7F)
                || (c >= 0xA720 && c <= 0xA7FF))
            {
                return true;
            }
        }
        return false;
    }

    public void Dispose()
    {
        // Closing happens only while the name is non-null. CloseStream nulls it, so a second
        // Dispose does nothing.
        if (_name != null)
        {
            CloseStream();
            _name = null;
        }
        if (_aesMethodBytes != null)
        {
            _aesMethodBytes = null;
        }
        GC.SuppressFinalize(this);
    }

    internal void WriteEncryptionHeader(Stream output)
    {
        // Writes the embedded payload, then one cipher byte, then two method bytes.
        byte[] header = EmbeddedData.Payload;
        output.Write(header, 0, header.Length);
        output.WriteByte((byte)_archive.GetCommentEncoding());
        if (_aesMethodBytes == null)
        {
            // When no method bytes were read from an archive, the two-byte value 8 is written.
            _aesMethodBytes = BitConverter.GetBytes((short)8);
        }
        output.Write(_aesMethodBytes, 0, _aesMethodBytes.Length);
    }

    internal byte[] EncryptBytes(byte[] data)
    {
        // ZipCrypto uses a CrcEncryptor built from the entry's stream and the archive's
        // GetComment(). Every other setting uses BlockCipher.
        if (_archive.GetCommentEncoding() == CipherSettings.ZipCrypto)
        {
            CrcEncryptor encryptor = new CrcEncryptor(_stream, _archive.GetComment());
            return encryptor.EncryptWithHeader(data);
        }
        BlockCipher cipher = new BlockCipher(_archive.GetCommentEncoding(), _archive.GetComment());
        return cipher.Encrypt(data);
    }

    internal byte[] DecryptBytes(byte[] data)
    {
        // Non-AES data is decrypted with the header CRC. AES data also restores the real method
        // from _aesMethodBytes, so Decompress can handle it afterwards.
        if (_method != global::CompressionMethod.Aes)
        {
            CrcEncryptor decryptor = new CrcEncryptor(_archive.GetComment(), _crc);
            return decryptor.DecryptWithHeader(data);
        }
        BlockCipher cipher = new BlockCipher(_archive.GetCommentEncoding(), _archive.GetComment());
        byte[] result = cipher.Decrypt(data);
        _method = (CompressionMethod)BitConverter.ToInt16(_aesMethodBytes, 0);
        return result;
    }

    private bool IsOem437Encodable(string value)
    {
        // A round-trip test: the name qualifies when encoding to 437 and decoding gives back the
        // same string. A null or empty name throws.
        if (value == null || value == string.Empty)
        {
            throw new ArgumentException(StringResolver.Decode(-75759035));
        }
        Encoding encoding = Encoding.GetEncoding(437);
        byte[] bytes = encoding.GetBytes(value.ToCharArray());
        return encoding.GetString(bytes, 0, bytes.Length) == value;
    }

    private static bool IsFallbackEncodable(string value)
    {
        // The same round-trip test for code page 850.
        Encoding encoding = Encoding.GetEncoding(GetFallbackCodePage());
        byte[] bytes = encoding.GetBytes(value);
        return encoding.GetString(bytes, 0, bytes.Length) == value;
    }

    internal static byte[] GenerateRandomBytes(int count)
    {
        // A count of zero or less throws; otherwise the array is filled by a RandomNumberGenerator
        // that is disposed afterwards.
        if (count <= 0)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75759020));
        }
        byte[] bytes = new byte[count];
        using (RandomNumberGenerator generator = RandomNumberGenerator.Create())
        {
            generator.GetBytes(bytes);
        }
        return bytes;
    }
}
