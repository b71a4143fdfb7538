/*
 * Keeps a stream object's raw bytes in a MemoryStream alongside its dictionary entries, and tracks
 * whether the content was set in memory (new) or read from a file, and whether the security
 * handler has already transformed it. Readers call GetDecodedBytes or ApplyFilterChain, which walk
 * the filter entry in order and send each name to hex decoding, run-length decoding, or a codec
 * from GetCodec followed by ApplyPredictor. Writing goes through Apply. CompressForWrite deflates
 * new content, then the security settings decide whether EncryptForWrite runs and whether a crypt
 * filter name is prepended. The length entries are then refreshed and the bytes are emitted
 * between writer labels. CreateCopy keeps one cached copy per writer.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

/// <summary>
/// A dictionary object that carries a stream of bytes, together with its filters.
/// </summary>
public class PdfStream2 : PropertyBag3, IFlagSource
{
    #region Private fields

    /// <summary>
    /// Every read and write method goes through this stream; ReleaseStream sets it to null, after
    /// which GetBytes and the append methods cannot work.
    /// </summary>
    private MemoryStream _stream;

    // filters are not applied when the content is written
    private bool _filtersDisabled;

    // the content was already transformed by the security handler
    private bool _isDecrypted;

    // the content was set in memory and was not read from a file
    private bool _isNew;

    // the content was encrypted while writing
    private bool _wasEncrypted;

    // the last copy, reused for the same writer
    private PdfStream2 _cachedCopy;

    internal bool isReadOnly;

    /// <summary>
    /// When true, Apply removes only the deflate name from the filter entry after writing a new
    /// stream, instead of removing the whole entry.
    /// </summary>
    internal bool removeFilterOnSave;

    #endregion

    #region Constructors

    /// <summary>
    /// Creates a new, empty stream.
    /// </summary>
    internal PdfStream2()
    {
        // The capacity of 100 only presizes the buffer. Marking the stream new makes
        // CompressForWrite deflate it on write.
        _stream = new MemoryStream(100);
        _isNew = true;
    }

    /// <summary>
    /// Creates a stream from a dictionary and the stream bytes read from a file.
    /// </summary>
    /// <param name="source">The dictionary of the stream</param>
    /// <param name="data">The stream bytes</param>
    internal PdfStream2(PropertyBag3 source, byte[] data) : base(source)
    {
        // The file bytes are copied in through SetBytes, and _isNew is false so CompressForWrite
        // writes them back as they are.
        _stream = new MemoryStream(data.Length);
        SetBytes(data);
        _isNew = false;

        // Replaces whatever the length entry held, such as an indirect reference, with the actual
        // byte count.
        this[LengthKey] = new NumericValue(data.Length);

        if (ContainsKey2(StringResolver.Decode(-75582214)))
        {
            if (ContainsKey2(FilterKey) && _isDecrypted && GetValue(StringResolver.Decode(-75582214)) is ValueReference)
            {
                int headerLength;
                int bodyLength;
                int trailerLength;
                if (MeasureSections(data, out headerLength, out bodyLength, out trailerLength))
                {
                    this[StringResolver.Decode(-75600133)] = new NumericValue(headerLength);
                    this[StringResolver.Decode(-75582220)] = new NumericValue(bodyLength);
                    this[StringResolver.Decode(-75582214)] = new NumericValue(trailerLength);
                }
            }
        }

        // An indirect reference under this key is replaced by the byte count when the filter is an
        // array, matching what Apply does before writing.
        if (ContainsKey2(StringResolver.Decode(-75600133)) && ContainsKey2(FilterKey) &&
            GetValue(StringResolver.Decode(-75600133)) is ValueReference && GetValue(FilterKey) is ObjectArray2)
        {
            this[StringResolver.Decode(-75600133)] = new NumericValue(data.Length);
        }
    }

    #endregion

    #region Keys

    /// <summary>
    /// Key names come from StringResolver on every access; nothing is cached.
    /// </summary>
    private static string LengthKey
    {
        get { return StringResolver.Decode(-75624396); }
    }

    private static string FilterKey
    {
        get { return StringResolver.Decode(-75501114); }
    }

    private static string DecodeParmsKey
    {
        get { return StringResolver.Decode(-75600998); }
    }

    private static string FlateName
    {
        get { return StringResolver.Decode(-75501101); }
    }

    private static string CryptName
    {
        get { return StringResolver.Decode(-75582396); }
    }

    #endregion

    #region Internal and private methods and properties

    /// <summary>
    /// Returns the live stream, not a copy; writing through it does not call MarkDirty.
    /// </summary>
    internal MemoryStream GetStream()
    {
        return _stream;
    }

    /// <summary>
    /// Replaces the stream without disposing the previous one.
    /// </summary>
    internal void SetStream(MemoryStream stream)
    {
        _stream = stream;
    }

    /// <summary>
    /// ToArray returns a new array with the whole content, whatever the current Position is.
    /// </summary>
    internal byte[] GetBytes()
    {
        return _stream.ToArray();
    }

    /// <summary>
    /// Truncating first means shorter data leaves no tail of old bytes; Position ends at the end,
    /// so a later AppendBytes adds after it.
    /// </summary>
    internal void SetBytes(byte[] data)
    {
        _stream.SetLength(0L);
        _stream.Write(data, 0, data.Length);
        MarkDirty();
    }

    internal bool IsNew()
    {
        return _isNew;
    }

    /// <summary>
    /// Marks the object dirty because the new flag changes what CompressForWrite and Apply do on
    /// the next write.
    /// </summary>
    internal void SetNew(bool isNew)
    {
        _isNew = isNew;
        MarkDirty();
    }

    /// <summary>
    /// Null until CreateCopy runs, and reset to null whenever CreateCopy is called for a different
    /// writer.
    /// </summary>
    public override PdfObject2 CachedCopy
    {
        get
        {
            return _cachedCopy;
        }
    }

    public static byte[] ReadAllBytes(Stream stream)
    {
        if (stream == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75582330));
        }

        return ReadAllBytesFrom(stream, false);
    }

    /// <summary>
    /// With wholeStream false, reads the bytes before the current position, or the whole stream
    /// when the position is zero. For a 50-byte stream at position 20 it returns the first 20
    /// bytes; at position 0 it returns all 50. The stream must be seekable, and its position is
    /// restored afterwards.
    /// </summary>
    public static byte[] ReadAllBytesFrom(Stream stream, bool wholeStream)
    {
        if (stream == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75582307));
        }

        long position = stream.Position;
        long length = wholeStream ? stream.Length : (stream.Position != 0L ? stream.Position : stream.Length);

        byte[] buffer = new byte[length];
        stream.Position = 0L;
        stream.Read(buffer, 0, (int)length);
        stream.Position = position;
        return buffer;
    }

    /// <summary>
    /// Swaps each UTF-16 code unit from little-endian to big-endian order; 'A' stored as 41 00
    /// becomes 00 41.
    /// </summary>
    public static byte[] ReadUnicodeBytes(Stream stream)
    {
        byte[] data = ReadAllBytes(stream);
        return Encoding.Convert(Encoding.Unicode, Encoding.BigEndianUnicode, data);
    }

    /// <summary>
    /// Goes through AppendString, so the character is stored UTF-8 encoded; a non-ASCII character
    /// becomes two or more bytes.
    /// </summary>
    internal void AppendChar(char value)
    {
        AppendString(value.ToString());
    }

    /// <summary>
    /// An empty string throws instead of being ignored, just as an empty array does in AppendBytes.
    /// </summary>
    internal void AppendString(string value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75582296));
        }

        if (value.Length <= 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75581292), StringResolver.Decode(-75582297));
        }

        AppendBytes(Encoding.UTF8.GetBytes(value));
    }

    /// <summary>
    /// Writes at the current position, which is the end after SetBytes or an earlier append, so
    /// successive calls add up.
    /// </summary>
    internal void AppendBytes(byte[] data)
    {
        if (data == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75582286));
        }

        if (data.Length == 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75581347), StringResolver.Decode(-75582391));
        }

        _stream.Write(data, 0, data.Length);
        MarkDirty();
    }

    /// <summary>
    /// In this class its only effect is that EncryptForWrite stops encrypting; nothing here sets
    /// the flag back.
    /// </summary>
    internal void DisableFilters()
    {
        _filtersDisabled = true;
    }

    /// <summary>
    /// Follows one level of indirect reference; returns null when the filter entry is absent.
    /// </summary>
    private PdfObject2 ResolveFilter()
    {
        PdfObject2 filter = GetValue(FilterKey);
        if (filter is ValueReference)
        {
            filter = ((ValueReference)filter).GetValue();
        }
        return filter;
    }

    /// <summary>
    /// Decodes the content with all its filters and removes the filter entry.
    /// </summary>
    internal void ApplyFilterChain()
    {
        string filterName = string.Empty;
        // Filters run in array order, and each step stores its output through SetBytes. A name
        // GetCodec does not know throws, leaving the stream's content partly decoded.
        PdfObject2 filter = ResolveFilter();

        if (filter != null)
        {
            if (filter is PdfName)
            {
                PdfName name = (PdfName)filter;
                if (name.GetName() == StringResolver.Decode(-75573730))
                {
                    SetBytes(HexDecode(GetBytes()));
                }
                else
                {
                    SetBytes(DecodeWithFilter(GetBytes(), name.GetName()));
                }
            }
            else if (filter is ObjectArray2)
            {
                foreach (PdfObject2 item in (ObjectArray2)filter)
                {
                    filterName = (item as PdfName).GetName();
                    if (filterName == null)
                    {
                        throw new LayoutException(StringResolver.Decode(-75618656));
                    }

                    if (filterName == StringResolver.Decode(-75573730))
                    {
                        SetBytes(HexDecode(GetBytes()));
                    }
                    else
                    {
                        SetBytes(DecodeWithFilter(GetBytes(), filterName));
                    }
                }
            }
            else
            {
                throw new LayoutException(StringResolver.Decode(-75581426));
            }
        }

        // The filter entry is removed even when there was none. Marking the stream new makes
        // CompressForWrite deflate the decoded bytes again on the next write.
        Remove(FilterKey);
        _isNew = true;
    }

    /// <summary>
    /// Returns the decoded content without changing the stream.
    /// </summary>
    internal byte[] GetDecodedBytes()
    {
        string filterName = string.Empty;
        // Works on a local copy, so the stored bytes and the filter entry stay unchanged.
        byte[] decoded = GetBytes();
        PdfObject2 filter = ResolveFilter();

        if (filter != null)
        {
            if (filter is PdfName)
            {
                PdfName name = (PdfName)filter;
                if (name.GetName() == StringResolver.Decode(-75573730))
                {
                    decoded = HexDecode(decoded);
                }
                else
                {
                    decoded = DecodeWithFilter(GetBytes(), name.GetName());
                }
            }
            else if (filter is ObjectArray2)
            {
                foreach (PdfObject2 item in (ObjectArray2)filter)
                {
                    filterName = (item as PdfName).GetName();
                    if (filterName == null)
                    {
                        throw new LayoutException(StringResolver.Decode(-75618656));
                    }

                    if (filterName == StringResolver.Decode(-75573730))
                    {
                        decoded = HexDecode(decoded);
                    }
                    else
                    {
                        decoded = DecodeWithFilter(decoded, filterName);
                    }
                }
            }
            else
            {
                throw new LayoutException(StringResolver.Decode(-75581426));
            }
        }

        return decoded;
    }

    /// <summary>
    /// Any character that is not a digit or a lowercase a–f is treated as an uppercase letter; 'F'
    /// gives 15, 'c' gives 12.
    /// </summary>
    private byte HexDigitValue(char digit)
    {
        if (digit >= '0' && digit <= '9')
        {
            return (byte)(digit - '0');
        }

        if (digit >= 'a' && digit <= 'f')
        {
            return (byte)(digit - 'a' + 10);
        }

        return (byte)(digit - 'A' + 10);
    }

    /// <summary>
    /// Whitespace is removed first, then characters are paired, high nibble first. A '&gt;' in the
    /// high position ends decoding; a '&gt;' in the low position counts as '0', so "4A 7&gt;"
    /// yields 0x4A and 0x70.
    /// </summary>
    private byte[] HexDecode(byte[] data)
    {
        data = RemoveWhitespace(data);
        List<byte> result = new List<byte>(data.Length);

        int index = 0;
        while (index < data.Length)
        {
            byte high = data[index];
            if (high == (byte)'>')
            {
                break;
            }

            byte low = index + 1 < data.Length ? data[index + 1] : (byte)'0';
            index += 2;
            if (low == (byte)'>')
            {
                low = (byte)'0';
            }

            result.Add((byte)(HexDigitValue((char)high) << 4 | HexDigitValue((char)low)));
        }

        return result.ToArray();
    }

    /// <summary>
    /// Each byte is tested as a Latin-1 character, so 0x85 and 0xA0 are dropped along with space,
    /// tab, CR and LF.
    /// </summary>
    private byte[] RemoveWhitespace(byte[] data)
    {
        List<byte> result = new List<byte>(data.Length);
        for (int i = 0; i < data.Length; i++)
        {
            if (!char.IsWhiteSpace((char)data[i]))
            {
                result.Add(data[i]);
            }
        }
        return result.ToArray();
    }

    /// <summary>
    /// Bytes are cleared only when the stream is writable, but the filter entry is always removed
    /// and the stream marked new. Whatever is appended next is compressed on write.
    /// </summary>
    internal void ClearContent()
    {
        if (GetStream() != null && GetStream().CanWrite)
        {
            GetStream().SetLength(0L);
            GetStream().Position = 0L;
        }

        Remove(FilterKey);
        _isNew = true;
        MarkDirty();
    }

    /// <summary>
    /// Drops the stream and clears all dictionary entries, leaving the object with no content and
    /// no keys; it does nothing when the stream is already null.
    /// </summary>
    internal void ReleaseStream()
    {
        if (GetStream() != null)
        {
            GetStream().Dispose();
            GetStream().Close();
            SetStream(null);

            GetEntries().Clear();

            _isNew = true;
            MarkDirty();
        }
    }

    /// <summary>
    /// Builds a two-element array: a dictionary mapping the name Decode(-75528125) to the name
    /// Decode(-75582384), then a ParameterSlot. ApplyPredictor recognises the same pair in the
    /// first element and skips prediction.
    /// </summary>
    private ObjectArray2 CreateIdentityParameters()
    {
        ObjectArray2 parameters = new ObjectArray2();
        PropertyBag3 cryptParameters = new PropertyBag3();
        cryptParameters[new PdfName(StringResolver.Decode(-75528125))] = new PdfName(StringResolver.Decode(-75582384));
        parameters.Add(cryptParameters);
        parameters.Add(new ParameterSlot());
        return parameters;
    }

    /// <summary>
    /// Inflates the data and splits the text at the Decode(-75588725) marker. The header is the
    /// first part's length plus 7. The trailer is the second part split on 32 repeats of
    /// Decode(-75684773): every block after the first is summed, plus 32 per split point. The body
    /// is the remainder. Example: 1000 decoded characters with a first part of 93 give a header of
    /// 100; blocks after the first of 40 and 60 give a trailer of 164; the body is 736.
    /// </summary>
    private bool MeasureSections(byte[] data, out int headerLength, out int bodyLength, out int trailerLength)
    {
        byte[] decoded = DecodeWithFilter(data, FlateName);
        string[] parts = Encoding.UTF8.GetString(decoded, 0, decoded.Length).Split(
            new string[] { StringResolver.Decode(-75588725) }, StringSplitOptions.None);

        string separator = string.Empty;
        for (int i = 0; i < 32; i++)
        {
            separator += StringResolver.Decode(-75684773);
        }

        headerLength = parts[0].Length + 7;
        bodyLength = 0;
        trailerLength = 0;

        // Without the marker, only headerLength has been set and false is returned, so callers
        // leave the entries alone.
        if (parts.Length <= 1)
        {
            return false;
        }

        string[] blocks = parts[1].Split(new string[] { separator }, StringSplitOptions.None);
        int blocksLength = 0;
        for (int i = 1; i < blocks.Length; i++)
        {
            blocksLength += blocks[i].Length;
        }

        trailerLength = 32 * (blocks.Length - 1) + blocksLength;
        // Counts are in characters of the UTF-8-decoded text, so they equal byte counts only for
        // single-byte text.
        bodyLength = decoded.Length - headerLength - trailerLength;
        return true;
    }

    public override void Apply(IValueAccessor writer)
    {
        OnChanging(new ContextEventArgs2(writer));

        // Deflates new content and prepends the deflate name before the encryption decisions below
        // read the filter entry.
        byte[] data = CompressForWrite(writer);
        EncryptionSettings settings = writer.GetPayload().GetEncryptionSettings();
        StandardSecurityHandler security = settings != null ? settings.GetDictionary() : null;

        // When the handler requires a password and GetEncryptMetadata is true, only some streams
        // are encrypted. The rest are written unencrypted.
        if (security != null && security.RequiresPassword() && security.GetEncryptMetadata())
        {
            bool encrypted = false;

            if (ContainsKey2(StringResolver.Decode(-75527449)))
            {
                PdfName type = GetValue(StringResolver.Decode(-75527449)) as PdfName;
                // Streams whose Decode(-75527449) entry is the name Decode(-75527438) are
                // encrypted under a crypt filter, unless the crypt name is already in the filter
                // array.
                if (type != null && type.GetName() == StringResolver.Decode(-75527438))
                {
                    ObjectArray2 filterArray = GetValue(FilterKey) as ObjectArray2;
                    PdfName filterName = GetValue(FilterKey) as PdfName;

                    if (filterArray == null || !filterArray.Contains(new PdfName(CryptName)))
                    {
                        if (_isNew || !ContainsKey2(FilterKey) ||
                            (filterArray != null && !filterArray.Contains(new PdfName(FlateName))) ||
                            (filterName != null && filterName.GetName() != FlateName))
                        {
                            // Recompresses the stored bytes at the best level, replacing what
                            // CompressForWrite produced, clearing the new flag and discarding the
                            // earlier filters.
                            data = CompressContent();
                        }

                        encrypted = true;
                        data = EncryptForWrite(data, writer);
                        SetFilterName(CryptName);
                    }

                    // Identity parameters are added only when no decode parameters exist, so
                    // existing ones are kept.
                    if (!ContainsKey2(DecodeParmsKey))
                    {
                        SetEntry(DecodeParmsKey, CreateIdentityParameters());
                    }
                }
            }

            // Other streams are encrypted only when the first decode parameter dictionary holds
            // the identity pair, or when the key Decode(-75592036) is present.
            if (!encrypted)
            {
                if (ContainsKey2(DecodeParmsKey))
                {
                    ObjectArray2 parameters = GetValue(DecodeParmsKey) as ObjectArray2;
                    PropertyBag3 first = parameters != null ? parameters[0] as PropertyBag3 : null;
                    PdfName name = first != null ? first.GetValue(StringResolver.Decode(-75528125)) as PdfName : null;

                    if (name != null && name.GetName() == StringResolver.Decode(-75582384))
                    {
                        ObjectArray2 filterArray = GetValue(FilterKey) as ObjectArray2;
                        if (filterArray == null || !filterArray.Contains(new PdfName(CryptName)))
                        {
                            if (_isNew)
                            {
                                data = CompressContent();
                            }
                            data = EncryptForWrite(data, writer);
                            SetFilterName(CryptName);
                        }
                    }
                }
                else if (ContainsKey2(StringResolver.Decode(-75592036)))
                {
                    if (_isNew)
                    {
                        data = CompressContent();
                    }
                    data = EncryptForWrite(data, writer);
                    SetFilterName(CryptName);

                    if (!ContainsKey2(DecodeParmsKey))
                    {
                        SetEntry(DecodeParmsKey, CreateIdentityParameters());
                    }
                }
            }
        }
        else if (security != null && !security.GetEncryptStrings() && ContainsKey2(StringResolver.Decode(-75527449)))
        {
            PdfName type = GetValue(StringResolver.Decode(-75527449)) as PdfName;
            if (type == null || type.GetName() != StringResolver.Decode(-75624401))
            {
                data = EncryptForWrite(data, writer);
            }
        }
        else
        {
            // EncryptForWrite itself leaves the data as it is unless the handler requires a
            // password.
            data = EncryptForWrite(data, writer);
        }

        // Set after compression and encryption, so the length matches the bytes actually written.
        SetValue(LengthKey, new NumericValue(data.Length));

        if (ContainsKey2(StringResolver.Decode(-75600133)) && ContainsKey2(FilterKey) &&
            GetValue(StringResolver.Decode(-75600133)) is ValueReference && GetValue(FilterKey) is ObjectArray2)
        {
            SetValue(StringResolver.Decode(-75600133), new NumericValue(data.Length));
        }

        // Skipped once this stream has been encrypted, because MeasureSections inflates the bytes
        // directly. _wasEncrypted stays set for later writes too.
        if (ContainsKey2(StringResolver.Decode(-75582214)) && ContainsKey2(FilterKey) && !_wasEncrypted &&
            GetValue(StringResolver.Decode(-75582214)) is ValueReference)
        {
            int headerLength;
            int bodyLength;
            int trailerLength;
            if (MeasureSections(data, out headerLength, out bodyLength, out trailerLength))
            {
                SetValue(StringResolver.Decode(-75600133), new NumericValue(headerLength));
                SetValue(StringResolver.Decode(-75582220), new NumericValue(bodyLength));
                SetValue(StringResolver.Decode(-75582214), new NumericValue(trailerLength));
            }
        }

        // The dictionary is written only now, after the length entries are final; empty content
        // writes no bytes and only the labels around it.
        ApplyRequest(writer, false);
        writer.SetLabel(StringResolver.Decode(-75618527));
        writer.SetLabel(StringResolver.Decode(-75751888));
        if (data.Length != 0)
        {
            writer.SetBytes(data);
            writer.SetLabel(StringResolver.Decode(-75751888));
        }
        writer.SetLabel(StringResolver.Decode(-75572208));
        writer.SetLabel(StringResolver.Decode(-75751888));

        OnChanged(new ContextEventArgs2(writer));

        // CompressForWrite never changed the stored bytes of a new stream, so the deflate filter
        // it added is taken away again. That keeps the dictionary matching the uncompressed
        // content held in memory.
        if (_isNew)
        {
            if (removeFilterOnSave)
            {
                RemoveFlateFilter();
                return;
            }
            Remove(FilterKey);
        }
    }

    /// <summary>
    /// An array loses only the deflate name; a single name removes the entry, whatever that name
    /// is.
    /// </summary>
    private void RemoveFlateFilter()
    {
        PdfObject2 filter = ResolveFilter();

        if (filter is ObjectArray2)
        {
            PdfName flate = new PdfName(FlateName);
            ObjectArray2 filters = (ObjectArray2)filter;
            if (filters.Contains(flate))
            {
                filters.Remove(flate);
            }
        }
        else if (filter is PdfName)
        {
            Remove(FilterKey);
        }
    }

    /// <summary>
    /// ClearContent removes the filter entry before the deflated bytes are written back, so the
    /// resulting filter is the deflate name alone.
    /// </summary>
    private byte[] CompressContent()
    {
        bool compressed = false;
        byte[] data = GetBytes();
        if (data != null)
        {
            FlateCodec codec = new FlateCodec(CompressionLevel2.Best);
            data = codec.Encode(data);
            compressed = true;
        }

        ClearContent();
        SetNew(false);

        if (data != null)
        {
            GetStream().Write(data, 0, data.Length);
            if (compressed)
            {
                SetFilterName(FlateName);
            }
        }

        return data;
    }

    /// <summary>
    /// Reuses the cached copy while it belongs to the same writer; otherwise it builds a new one
    /// from a copied dictionary and a snapshot of the bytes.
    /// </summary>
    public override PdfObject2 CreateCopy(DocumentWriter2 writer)
    {
        // reuse the last copy for the same writer
        if (_cachedCopy != null && object.ReferenceEquals(_cachedCopy.GetSource(), writer))
        {
            return _cachedCopy;
        }
        _cachedCopy = null;

        PdfStream2 copy = new PdfStream2(base.CreateCopy(writer) as PropertyBag3, _stream.ToArray());
        // The copy constructor marks the copy not new, so the original flag is restored here;
        // copying _isDecrypted stops Write2 from transforming the copy twice.
        copy.SetNew(_isNew);
        copy._isDecrypted = _isDecrypted;

        _cachedCopy = copy;
        return copy;
    }

    public bool IsOpen
    {
        get
        {
            throw new Exception(StringResolver.Decode(-75758606));
        }
    }

    /// <summary>
    /// Reports whether Write2 has already transformed the content.
    /// </summary>
    public bool IsClosed
    {
        get
        {
            return _isDecrypted;
        }
    }

    /// <summary>
    /// Transforms the content at most once, with a false final argument; a null handler leaves the
    /// content as it is.
    /// </summary>
    public void Write2(StandardSecurityHandler security, long objectNumber)
    {
        if (security != null && !_isDecrypted)
        {
            _isDecrypted = true;
            SetBytes(security.TransformObjectData(objectNumber, GetBytes(), false));
        }
    }

    private byte[] DecodeWithFilter(byte[] data, string filterName)
    {
        if (data == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75582356));
        }

        if (filterName == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75582341));
        }

        // Empty data and the crypt name pass through unchanged.
        if (data.Length == 0)
        {
            return data;
        }

        if (filterName == CryptName)
        {
            return data;
        }

        if (filterName.Equals(StringResolver.Decode(-75518874)))
        {
            Stream input = new MemoryStream(data);
            MemoryStream output = new MemoryStream();
            byte[] buffer = new byte[128];
            int length;

            // Run-length decoding: a length byte of 0–127 copies the next length+1 bytes, 129–255
            // repeats the next byte 257−length times, and 128 or end of input stops. For example,
            // 02 41 42 43 FE 5A 80 decodes to ABCZZZ.
            while ((length = input.ReadByte()) != -1 && length != 128)
            {
                if (length <= 127)
                {
                    int remaining = length + 1;
                    while (remaining > 0)
                    {
                        int read = input.Read(buffer, 0, remaining);
                        if (read <= 0)
                        {
                            break;
                        }
                        output.Write(buffer, 0, read);
                        remaining -= read;
                    }
                }
                else
                {
                    int value = input.ReadByte();
                    for (int i = 0; i < 257 - length; i++)
                    {
                        output.WriteByte((byte)value);
                    }
                }
            }

            output.Position = 0L;
            return output.ToArray();
        }

        // Every other name is decoded by its codec and then passed through ApplyPredictor.
        IBlobStore codec = GetCodec(filterName);
        return ApplyPredictor(codec.Decode(data), filterName);
    }

    /// <summary>
    /// Each codec is reachable under two names; any other name throws a LayoutException whose
    /// message includes the name.
    /// </summary>
    private IBlobStore GetCodec(string filterName)
    {
        if (filterName == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75582346));
        }

        if (filterName == StringResolver.Decode(-75582451) || filterName == FlateName)
        {
            return new FlateCodec();
        }

        if (filterName == StringResolver.Decode(-75573535) || filterName == StringResolver.Decode(-75522974))
        {
            return new LzwCodec2();
        }

        if (filterName == StringResolver.Decode(-75518807) || filterName == StringResolver.Decode(-75518809))
        {
            return new Ascii85Codec();
        }

        throw new LayoutException(StringResolver.Decode(-75581054) + filterName + StringResolver.Decode(-75727644));
    }

    /// <summary>
    /// Prediction is applied only for the name FlateName. The other name GetCodec maps to the same
    /// codec skips it.
    /// </summary>
    private byte[] ApplyPredictor(byte[] data, string filterName)
    {
        if (filterName != FlateName)
        {
            return data;
        }

        PdfObject2 value = GetValue(DecodeParmsKey);
        if (value == null)
        {
            return data;
        }

        PropertyBag3 dictionary = value as PropertyBag3;
        ObjectArray2 array = value as ObjectArray2;

        // A ParameterSlot, or an array whose first dictionary holds the identity pair, means no
        // prediction.
        if (value is ParameterSlot)
        {
            return data;
        }

        if (dictionary == null && array == null)
        {
            throw new LayoutException(StringResolver.Decode(-75618656));
        }

        if (array != null)
        {
            PropertyBag3 first = array[0] as PropertyBag3;
            if (first != null)
            {
                PdfName name = first.GetValue(StringResolver.Decode(-75528125)) as PdfName;
                if (name != null && name.GetName() == StringResolver.Decode(-75582384))
                {
                    return data;
                }
            }
        }

        // The predictor value is taken from the dictionary or from the array's first dictionary,
        // and defaults to 1 when missing.
        int predictor = 1;
        if (dictionary != null)
        {
            NumericValue number = dictionary.GetValue(StringResolver.Decode(-75502442)) as NumericValue;
            if (number != null)
            {
                predictor = number.IntValue();
            }
        }
        else if (array != null && array.GetCount() > 0)
        {
            PropertyBag3 first = array[0] as PropertyBag3;
            if (first != null && first.ContainsKey2(StringResolver.Decode(-75502442)))
            {
                predictor = first.GetInt(StringResolver.Decode(-75502442));
            }
            else
            {
                predictor = 1;
            }
        }

        if (predictor == 1)
        {
            return data;
        }

        if (predictor == 2)
        {
            throw new LayoutException(StringResolver.Decode(-75581120));
        }

        // Values 3–15 go to PngFilter.Decode with colors times columns, both defaulting to 1; 3
        // colors and 100 columns pass 300.
        if (predictor < 16 && predictor > 2)
        {
            PropertyBag3 parameters = dictionary ?? (array[0] as PropertyBag3);
            int colors = 1;
            int columns = 1;

            value = parameters.GetValue(StringResolver.Decode(-75601709));
            if (value != null)
            {
                colors = (value as NumericValue).IntValue();
            }

            value = parameters.GetValue(StringResolver.Decode(-75601060));
            if (value != null)
            {
                columns = (value as NumericValue).IntValue();
            }

            return PngFilter.Decode(data, colors * columns);
        }

        throw new LayoutException(StringResolver.Decode(-75581083) + predictor.ToString());
    }

    /// <summary>
    /// Uses the payload's level, forced to Best while the payload is loading. Only new content is
    /// compressed, and the result is a separate array, so the stored bytes stay uncompressed.
    /// </summary>
    private byte[] CompressForWrite(IValueAccessor writer)
    {
        CompressionLevel2 level = writer.GetPayload().GetRecalcMode();
        if (writer.GetPayload().isLoading)
        {
            level = CompressionLevel2.Best;
        }

        byte[] data = GetBytes();
        if (level != CompressionLevel2.None && _isNew)
        {
            FlateCodec codec = new FlateCodec(level);
            data = codec.Encode(data);
            SetFilterName(FlateName);
        }

        return data;
    }

    /// <summary>
    /// Puts a filter name in front of the existing filters.
    /// </summary>
    internal void SetFilterName(string filterName)
    {
        // An indirect filter array is changed in place, because ResolveFilter returns its target.
        PdfObject2 filter = ResolveFilter();

        ObjectArray2 filters = filter as ObjectArray2;
        PdfName existing = filter as PdfName;
        // A single existing name is wrapped in an array so the new name goes first: filter X
        // becomes [new, X]; with no filter, the entry becomes the plain name.
        if (existing != null)
        {
            filters = new ObjectArray2();
            filters.Insert(0, existing);
            this[FilterKey] = filters;
        }

        PdfName name = new PdfName(filterName);
        if (filters == null)
        {
            this[FilterKey] = name;
            return;
        }

        filters.Insert(0, name);
    }

    /// <summary>
    /// Encrypts using the document's current object number, and only when the handler requires a
    /// password and filters are not disabled.
    /// </summary>
    private byte[] EncryptForWrite(byte[] data, IValueAccessor writer)
    {
        Document3 document = writer.GetPayload();
        EncryptionSettings settings = document.GetEncryptionSettings();
        StandardSecurityHandler security = settings != null ? settings.GetDictionary() : null;
        if (security != null && security.RequiresPassword())
        {
            if (!_filtersDisabled)
            {
                _wasEncrypted = true;
                data = security.TransformObjectData(document.GetCurrentObject().ObjectNumber, data, true);
            }
        }
        return data;
    }

    #endregion
}
