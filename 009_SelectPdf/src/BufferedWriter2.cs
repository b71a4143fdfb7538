/*
 * Writes bytes to a caller-supplied stream and reports position and size for it. Strings and
 * character arrays are UTF-8 encoded, and numbers and document objects write themselves through
 * their WriteTo. Every path ends in SetBytes or WriteSegment, which add the byte count to both
 * running counters. When the stream cannot both read and seek, those counters stand in for the
 * stream's own Position and Length. Dispose only flushes the stream and drops the reference; it
 * never closes it.
 */
using System;
using System.IO;
using System.Text;

/// <summary>
/// Provides a stream based output mechanism.
/// </summary>
public sealed class BufferedWriter2
: IValueAccessor
, System.IDisposable
{

    #region internal_fields

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal System.IO.Stream BaseStream = null;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Document3 document;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool usesCounters;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private long position;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private long length;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    internal bool isFlushing;

    #endregion //internal_fields

    #region Constructors

    /// <summary>
    /// Initializes a new instance of the <see cref="BufferedWriter2"/> class.
    /// </summary>
    internal BufferedWriter2(System.IO.Stream a)
    {
        // The stream must exist and accept writes; being readable or seekable is optional.
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75573152));
        }
        else if (!a.CanWrite)
        {
            throw new System.ArgumentException(
              StringResolver.Decode(-75573121),
              StringResolver.Decode(-75573227));
        }

        BaseStream = a;

        // Both counters start at zero, so on such a stream position and size count only bytes
        // written through this writer: writing 10 bytes and then 5 reports 15 for both.
        if (!a.CanRead || !a.CanSeek)
        {
            usesCounters = true;
        }
    }
    #endregion Constructors

    private System.IO.Stream GetStream()
    {
        return GetUnderlyingStream();
    }

    #region IDisposable implementation

    public void Dispose()
    {
        FlushStream();
    }

    /// <summary>
    ///     Flushes and removes references to the associated stream.
    /// </summary>
    internal void FlushStream()
    {
        // Calling this again after the reference is dropped does nothing.
        if (BaseStream != null)
        {
            BaseStream.Flush();
            BaseStream = null;
        }
    }
    #endregion IDisposable implementation

    #region properties

    public Document3 GetPayload()
    {
        return document;
    }

    public void SetPayload(Document3 a)
    {
        if (a == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75758848));
        }
        document = a;
    }

    public long GetPosition()
    {
        if (usesCounters)
        {
            return position;
        }
        else
        {
            return BaseStream.Position;
        }
    }

    public void SetPosition(long a)
    {
        // Negative positions are rejected before the stream is touched.
        if (a < 0)
        {
            throw new ArgumentOutOfRangeException(
              StringResolver.Decode(-75573216),
              StringResolver.Decode(-75573197));
        }

        BaseStream.Position = a;
    }

    public long GetSize()
    {
        if (usesCounters)
        {
            return length;
        }
        else
        {
            return BaseStream.Length;
        }

    }
    #endregion properties

    #region methods

    public void SetDescriptor(PdfObject2 a)
    {
        a.WriteTo(this);
    }

    /// <summary>
    /// Despite its name, this writes a as a numeric value at the current position; it does not
    /// change the stream length.
    /// </summary>
    public void SetSize(long a)
    {
        new NumericValue(a).WriteTo(this);
    }

    public void SetScale(float a)
    {
        new NumericValue(a).WriteTo(this);
    }

    /// <summary>
    /// Encodes a string as UTF-8 and writes it.
    /// </summary>
    public void SetLabel(string a)
    {
        byte[] b = System.Text.Encoding.UTF8.GetBytes(a);
        SetBytes(b);
    }

    /// <summary>
    /// Encodes a character array as UTF-8 and writes it.
    /// </summary>
    public void SetChars(char[] a)
    {
        byte[] b = System.Text.Encoding.UTF8.GetBytes(a);
        SetBytes(b);
    }

    /// <summary>
    /// Writes a binary array to the output stream.
    /// </summary>
    public void SetBytes(byte[] a)
    {
        // The counters grow before the write, so if Write throws they already include these n
        // bytes.
        System.IO.Stream output = GetUnderlyingStream();
        int n = a.Length;
        length += n;
        position += n;
        output.Write(a, 0, n);
    }

    /// <summary>
    /// Writes a binary array to the output stream.
    /// </summary>
    internal void WriteSegment(byte[] a, int c)
    {
        // Only the first c bytes of a are written and counted, so c must not exceed a.Length.
        System.IO.Stream output = GetUnderlyingStream();
        length += c;
        position += c;
        output.Write(a, 0, c);
    }

    #endregion methods

    #region private_methods

    internal System.IO.Stream GetUnderlyingStream()
    {
        return BaseStream;
    }
    #endregion //private_methods
}
