/*
 * Base for image readers. TryCreate tests the stream first as a bitmap and then as a JPEG, and
 * wraps it in the matching decoder. Subclasses implement Decode and DecodeImage, the latter
 * returning a PdfStream2. The base only stores shared state through plain getters and setters: the
 * source stream, pixel size, a byte buffer with a read position, a header, horizontal and vertical
 * DPI, a scale and a memory stream.
 */
using System.Drawing;
using System.IO;

internal abstract class ImageDecoder
{
    #region Fields

    private Stream _stream;
    private int _width;
    private int _height;
    private byte[] _buffer;
    private int _readPosition;
    private ImageHeader2 _header;
    private float _dpiX;
    private float _dpiY;
    private float _scale;

    private MemoryStream _memoryStream;

    #endregion

    #region Methods

    protected abstract void Decode();

    internal abstract PdfStream2 DecodeImage();
    #endregion

    #region Properties

    public Stream GetStream()
    {
        return _stream;
    }

    public void SetStream(Stream value)
    {
        _stream = value;
    }

    public int GetWidth()
    {
        return _width;
    }

    public void SetWidth(int value)
    {
        _width = value;
    }

    public int GetHeight()
    {
        return _height;
    }

    public void SetHeight(int value)
    {
        _height = value;
    }

    public byte[] GetBuffer()
    {
        return _buffer;
    }

    public void SetBuffer(byte[] value)
    {
        _buffer = value;
    }

    public int GetReadPosition()
    {
        return _readPosition;
    }

    public void SetReadPosition(int value)
    {
        _readPosition = value;
    }

    public ImageHeader2 GetHeader()
    {
        return _header;
    }

    public void SetHeader(ImageHeader2 value)
    {
        _header = value;
    }

    public float GetDpiX()
    {
        return _dpiX;
    }

    public void SetDpiX(float value)
    {
        _dpiX = value;
    }

    public float GetDpiY()
    {
        return _dpiY;
    }

    public void SetDpiY(float value)
    {
        _dpiY = value;
    }

    internal float GetScale()
    {
        return _scale;
    }

    internal void SetScale(float value)
    {
        _scale = value;
    }

    internal MemoryStream GetMemoryStream()
    {
        return _memoryStream;
    }

    internal void SetMemoryStream(MemoryStream value)
    {
        _memoryStream = value;
    }

    public Size GetSize()
    {
        // This is built from the stored width and height, so it reads zero by zero until a
        // subclass sets them.
        return new Size(GetWidth(), GetHeight());
    }

    /// <summary>
    /// Creates a decoder suited to the content of the stream.
    /// </summary>
    /// <param name="value">The stream.</param>
    /// <param name="dispose">Passed on to the created decoder.</param>
    /// <param name="result">The created decoder, or null when the stream is not supported.</param>
    public static bool TryCreate(Stream value, bool dispose, out ImageDecoder result)
    {
        result = null;

        // Bitmap is checked before JPEG, so a stream that passes both tests gets a bitmap decoder.
        // A stream that passes neither leaves result null, and the method returns false.
        if (StreamSniffer.IsBitmap(value))
        {
            result = new BitmapStreamDecoder(value, dispose);
        }
        else if (StreamSniffer.IsJpeg(value))
        {
            result = new JpegExifReader(value, dispose);
        }

        return result != null;
    }
    #endregion
}
