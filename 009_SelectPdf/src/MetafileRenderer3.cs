/*
 * Base for walking a Windows metafile. A subclass supplies the metafile type and the callback for
 * GDI+ metafile enumeration, which GetEnumerateProc creates once and caches. The renderer holds
 * the EmfRecordingGraphics source it works for, the metafile, a scale factor and a graphics unit,
 * plus two free-form objects, Tag and UserData. Reset drops the cached callback and the source, so
 * GetSource returns null until a new source is set through SetSource. ReadNumber reads short or
 * float values out of raw record bytes.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

/// <summary>
/// Base for metafile processing.
/// </summary>
internal abstract class MetafileRenderer3
{
    #region Fields

    /// <summary>
    /// Marshal.SizeOf gives 4 for int and float and 2 for short, so IntSize and FloatSize are
    /// equal.
    /// </summary>
    protected static readonly int IntSize = Marshal.SizeOf(typeof(int));
    protected static readonly int ShortSize = Marshal.SizeOf(typeof(short));
    protected static readonly int FloatSize = Marshal.SizeOf(typeof(float));

    private Graphics.EnumerateMetafileProc _enumerateProc;
    private EmfRecordingGraphics _source;
    private object _tag;
    private object _userData;

    private Metafile _metafile;
    private float _scaleFactor;
    private GraphicsUnit _unit;

    #endregion
    
    #region Methods

    public abstract MetafileType GetMetafileType();

    protected abstract Graphics.EnumerateMetafileProc CreateEnumerateProc();

    public MetafileRenderer3(EmfRecordingGraphics source)
    {
        if (source == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603264));
        }

        _source = source;
    }

    public virtual void Reset()
    {
        _enumerateProc = null;
        _source = null;
    }
    #endregion

    #region Properties

    public Graphics.EnumerateMetafileProc GetEnumerateProc()
    {
        // The callback is created lazily; after Reset, the next call asks the subclass for a new
        // one.
        if (_enumerateProc == null)
        {
            _enumerateProc = CreateEnumerateProc();
        }

        return _enumerateProc;
    }

    public EmfRecordingGraphics GetSource()
    {
        return _source;
    }

    public void SetSource(EmfRecordingGraphics value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75602641));
        }

        // This setter can swap the source but never clear it; only Reset sets it to null.
        if ((object)_source != (object)value)
        {
            _source = value;
        }
    }

    public object GetTag()
    {
        return _tag;
    }

    public void SetTag(object value)
    {
        if (_tag != value)
        {
            _tag = value;
        }
    }

    public object GetUserData()
    {
        return _userData;
    }

    public void SetUserData(object value)
    {
        if (_userData != value)
        {
            _userData = value;
        }
    }

    public Metafile GetMetafile()
    {
        return _metafile;
    }

    public void SetMetafile(Metafile value)
    {
        // The metafile starts out null, but once set it cannot be set back to null.
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603233));
        }

        if ((object)_metafile != (object)value)
        {
            _metafile = value;
        }
    }

    public float GetScaleFactor()
    {
        return _scaleFactor;
    }

    public void SetScaleFactor(float value)
    {
        _scaleFactor = value;
    }

    public GraphicsUnit GetUnit()
    {
        return _unit;
    }

    public void SetUnit(GraphicsUnit value)
    {
        _unit = value;
    }

    #endregion

    #region Utilities

    protected internal static void Require(bool success)
    {
        if (!success)
        {
            KernelNativeMethods.GetLastError();
        }
    }

    protected float ReadNumber(byte[] buffer, int startIndex, int typeSize)
    {
        if (buffer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75603218));
        }

        // Any typeSize other than the short or float size leaves the result at 0. Because IntSize
        // equals FloatSize, passing IntSize reads the bytes as a float.
        var result = 0f;
        if (typeSize == ShortSize)
        {
            result = BitConverter.ToInt16(buffer, startIndex);
        }
        else if (typeSize == FloatSize)
        {
            result = BitConverter.ToSingle(buffer, startIndex);

            if (result != result)
            {
                Array.Reverse(buffer, startIndex, 4);
                result = BitConverter.ToSingle(buffer, startIndex);
            }
        }

        return result;
    }
    #endregion
}
