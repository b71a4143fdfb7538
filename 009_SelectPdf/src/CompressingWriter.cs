/*
 * Writes PDF objects as encoded bytes onto a file or a caller's stream, and keeps a list of
 * compression codecs keyed by CompressionFormat. Output that cannot seek is buffered in a
 * MemoryStream and copied to the real target only in Dispose, so Dispose must run for that target
 * to receive anything. The Write methods put bytes directly on the base stream and return how many
 * were written, and MeasureWrite uses the change in position to size one object's output. The
 * codec list starts with one default codec and, through AddFilter and AddFilterKind, keeps at most
 * one codec per format.
 */
using System;

internal sealed class CompressingWriter : global::System.IO.TextWriter, global::System.IDisposable
{
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private global::System.IO.Stream stream;
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private global::System.Collections.ArrayList filters;
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool autoFlush;
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool isFinished;
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private global::System.Text.Encoding encoding;
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool isExternalStream;
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Int64 position;
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private Document2 currentSink;
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private global::System.IO.Stream targetStream;

    /// <summary>
    /// Both public constructors chain here, so the list always begins with one ResourceLoader codec
    /// before any other codec is added.
    /// </summary>
    private CompressingWriter()
    {
        this.filters = new global::System.Collections.ArrayList();

        CodecBase defaultCodec = new ResourceLoader();
        this.filters.Add(defaultCodec);
    }

    /// <summary>
    /// File.Create creates or truncates the file. isExternalStream stays false, so Dispose closes
    /// this stream. A null or empty path, or a null encoding, throws.
    /// </summary>
    public CompressingWriter(string path, global::System.Text.Encoding textEncoding)
        : this()
    {
        if (path == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (path.Length == 0)
        {
            throw new Exception(StringResolver.Decode(-75891585));
        }
        if (textEncoding == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.stream = global::System.IO.File.Create(path);
        this.encoding = textEncoding;
    }

    public CompressingWriter(global::System.IO.Stream output, global::System.Text.Encoding textEncoding)
        : this()
    {
        if (output == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (textEncoding == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // A seekable stream is written in place. Otherwise writes go to a memory buffer that
        // Dispose later copies out.
        if (output.CanSeek)
        {
            this.stream = output;
        }
        else
        {
            this.targetStream = output;
            this.stream = new global::System.IO.MemoryStream();
        }
        this.encoding = textEncoding;
        // Set in both branches, so a seekable caller stream is never closed here.
        this.isExternalStream = true;
    }

    public Document2 GetCurrentSink()
    {
        return this.currentSink;
    }

    public void SetCurrentSink(Document2 sink)
    {
        if (sink == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.currentSink = sink;
    }

    public byte[] ToByteArray()
    {
        return DrawingHelpers.ReadStreamBytes(this.GetBaseStream());
    }

    [global::System.Runtime.CompilerServices.IndexerName("Codec")]
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    public CodecBase this[CompressionFormat format]
    {
        // Get-or-create: the first request for Zlib builds a FlateCompressor and stores it, and
        // later requests return that same instance.
        get
        {
            var codec = this.FindFilter(format);
            if (codec == null)
            {
                codec = this.CreateFilter(format);
                this.AddFilter(codec);
            }
            return codec;
        }
    }

    public long GetPosition()
    {
        if (!this.stream.CanSeek)
        {
            return this.position;
        }
        return this.stream.Position;
    }

    public void SetPosition(long value)
    {
        if (this.stream.CanSeek)
        {
            this.stream.Position = value;
            return;
        }
        this.position = value;
    }

    public global::System.IO.Stream GetBaseStream()
    {
        return this.stream;
    }

    public CodecBase[] GetFilters()
    {
        return (CodecBase[])this.filters.ToArray(typeof(CodecBase));
    }

    public bool GetAutoFlush()
    {
        return this.autoFlush;
    }

    public void SetAutoFlush(bool value)
    {
        if (this.autoFlush != value)
        {
            this.autoFlush = value;
        }
    }

    public bool GetIsFinished()
    {
        return this.isFinished;
    }

    public void SetIsFinished(bool value)
    {
        if (this.isFinished != value)
        {
            this.isFinished = value;
        }
    }

    public long GetLength()
    {
        return this.GetBaseStream().Length;
    }

    public override global::System.Text.Encoding Encoding
    {
        get { return this.encoding; }
    }

    /// <summary>
    /// Because the class lists IDisposable again, a using block calls this method. A call through a
    /// TextWriter reference runs the base Dispose instead.
    /// </summary>
    public new void Dispose()
    {
        if (this.stream != null && !this.isExternalStream)
        {
            this.stream.Close();
            this.stream = null;
        }
        // Copies the whole buffer to the caller's non-seekable stream and then closes only the
        // buffer. The target itself stays open.
        if (this.targetStream != null && this.isExternalStream && this.stream != null)
        {
            ((global::System.IO.MemoryStream)this.stream).WriteTo(this.targetStream);
            this.stream.Close();
            this.stream = null;
        }
        System.GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Relies on obj.WriteTo writing through this writer. If the position is 100 before and 142
    /// after, the result is 42.
    /// </summary>
    public long MeasureWrite(PdfObject obj)
    {
        long num = GetPosition();
        obj.WriteTo(this);
        return this.GetPosition() - num;
    }

    /// <summary>
    /// The result counts encoded bytes, not characters. With UTF-8, "é" returns 2.
    /// </summary>
    public long WriteString(string value)
    {
        return this.WriteBytes(this.encoding.GetBytes(value));
    }

    public long WriteBytes(byte[] value)
    {
        var output = this.GetBaseStream();
        output.Write(value, 0, value.Length);
        return value.Length;
    }

    /// <summary>
    /// Writes the decimal digits given by ToString, so 1234 writes four characters.
    /// </summary>
    public long WriteLong(long value)
    {
        return this.WriteString(value.ToString());
    }

    public long WriteFloat(float value)
    {
        return WriteString(DrawingHelpers.FloatToInvariantString(value));
    }

    /// <summary>
    /// Sums the per-object sizes in array order. An empty array returns 0.
    /// </summary>
    public long MeasureWrites(PdfObject[] array)
    {
        long num = 0L;
        for (int i = 0, length = array.Length; i < length; i++)
        {
            num += this.MeasureWrite(array[i]);
        }
        return num;
    }

    /// <summary>
    /// A codec whose format is already present is silently ignored, so the first codec of each
    /// format is the one that stays.
    /// </summary>
    public void AddFilter(CodecBase filter)
    {
        CodecBase codec = filter;
        if (codec == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        if (!this.HasFilter(filter.CompressionFormat()))
        {
            this.filters.Add(filter);
        }
    }

    /// <summary>
    /// Undefined is ignored, and an existing format is not duplicated.
    /// </summary>
    public void AddFilterKind(CompressionFormat format)
    {
        if (format == CompressionFormat.Undefined)
        {
            return;
        }
        if (!this.HasFilter(format))
        {
            CodecBase codec = this.CreateFilter(format);
            this.filters.Add(codec);
        }
    }

    /// <summary>
    /// Removes every codec that shares the given codec's format, not only this instance.
    /// </summary>
    public void RemoveFilter(CodecBase filter)
    {
        if (filter == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.RemoveFiltersOfKind(filter.CompressionFormat());
    }

    public void RemoveFilterKind(CompressionFormat format)
    {
        if (format == CompressionFormat.Undefined)
        {
            return;
        }
        this.RemoveFiltersOfKind(format);
    }

    /// <summary>
    /// Undefined counts as present, which makes AddFilter skip any codec that reports Undefined.
    /// </summary>
    public bool HasFilter(CompressionFormat format)
    {
        if (format == CompressionFormat.Undefined)
        {
            return true;
        }
        CodecBase codec = null;
        for (int i = 0, length = this.filters.Count; i < length; i++)
        {
            codec = this.filters[i] as CodecBase;
            if (codec != null && codec.CompressionFormat() == format)
            {
                return true;
            }
        }
        return false;
    }

    private CodecBase CreateFilter(CompressionFormat format)
    {
        // Only Zlib maps to a dedicated codec. Every other format yields a ResourceLoader.
        switch (format)
        {
            case CompressionFormat.Zlib:
                return new FlateCompressor();
            default:
                return new ResourceLoader();
        }
    }

    private CodecBase FindFilter(CompressionFormat format)
    {
        CodecBase codec = null;
        for (int i = 0, length = this.filters.Count; i < length; i++)
        {
            codec = this.filters[i] as CodecBase;
            if (codec != null && codec.CompressionFormat() == format)
            {
                return codec;
            }
        }
        return null;
    }

    private void RemoveFiltersOfKind(CompressionFormat format)
    {
        if (format == CompressionFormat.Undefined)
        {
            return;
        }
        CodecBase codec = null;
        // Walks backwards so that removing an entry doesn't shift the entries still to be visited.
        for (int i = this.filters.Count - 1; i >= 0; i--)
        {
            codec = this.filters[i] as CodecBase;
            if (codec != null && codec.CompressionFormat() == format)
            {
                this.filters.Remove(codec);
            }
        }
    }
}
