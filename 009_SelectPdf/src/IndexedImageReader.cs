/*
 * Wraps a frame image that must be 8-bit or 1-bit indexed and records which of the two it is; any
 * other pixel format makes the constructor throw ArgumentException.
 */
using System;
using System.Drawing.Imaging;

internal sealed class IndexedImageReader : ContainerState
{
    private FrameImage _image;

    private bool _isEightBit;

    public IndexedImageReader(FrameImage image)
    {
        if (image == null)
            throw new System.ArgumentNullException(StringResolver.Decode(-75624059));

        // IsEightBit is false only for 1-bit indexed images.
        PixelFormat pixelFormat = image.GetNativeImage().PixelFormat;
        if (pixelFormat == PixelFormat.Format8bppIndexed)
            _isEightBit = true;
        else if (pixelFormat == PixelFormat.Format1bppIndexed)
            _isEightBit = false;
        else
            throw new System.ArgumentException(StringResolver.Decode(-75624048), StringResolver.Decode(-75624032));

        _image = image;
    }

    #region public methods

    /// <summary>
    /// Gets the indexed image.
    /// </summary>
    /// <returns></returns>
    public FrameImage Image()
    {
        return _image;
    }

    public bool IsEightBit()
    {
        return _isEightBit;
    }

    #endregion
}
