/*
 * Owns a MemoryStream and reads its whole contents back as UTF-8 text, as a byte array or as a
 * System.Drawing image. Disposing closes the stream and drops the reference.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;

internal sealed class MemoryStreamHolder : IDisposable
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private MemoryStream _stream;

    public MemoryStreamHolder(MemoryStream _ms)
    {
        _stream = _ms;
    }

    public string ReadText()
    {
        try
        {
            // ToArray copies all contents whatever the Position is. Any failure here gives an
            // empty string.
            var byteImage = _stream.ToArray();
            var base64Image = Encoding.UTF8.GetString(byteImage, 0, byteImage.Length);
            return base64Image;
        }
        catch
        {
            return String.Empty;
        }
    }

    public byte[] ToBytes()
    {
        if (_stream == null)
        {
            return new byte[]{};
        }

        return _stream.ToArray();
    }

    public System.Drawing.Image ToImage()
    {
        // Reads from the stream's current Position. GDI+ needs the stream kept open while the
        // image is in use, so dispose the holder only after the image.
        return Image.FromStream(_stream);
    }

    public void Dispose()
    {
        Release(true);
        GC.SuppressFinalize(this);
    }

    protected void Release(bool disposing)
    {
        if (disposing && _stream != null)
        {
            try
            {
                _stream.Close();
            }
            catch
            {
            }
            // From here on, ToBytes returns an empty array.
            _stream = null;
        }
    }
}
