/*
 * Mutable set of rendering options, read and written through plain get/set pairs. Only the outline
 * and image-quality setters validate; every other setter stores what it is given. A new instance
 * starts with an empty ComponentHost outline, compression on and Overlap blending. The remaining
 * fields keep their defaults of null, 0 and false.
 */
using System;

internal sealed class RenderSettings
{
    #region Fields

    ComponentHost _outline;
    ComponentHost _viewport;
    OptionSet _options;
    int _imageQuality;
    ComponentHost _watermark;
    bool _compressed;
    bool _flattened;
    float _lineWidth;
    /// <summary>
    /// Opacity starts at 0 until it is set.
    /// </summary>
    float _opacity;
    BlendMode2 _blendMode;
    Pen2 _transform;

    #endregion Fields

    #region Constructors

    public RenderSettings()
    {
        // The outline is never null, because it is created here and SetOutline rejects null.
        _outline = new ComponentHost();
        _compressed = true;
        _blendMode = BlendMode2.Overlap;
    }

    #endregion Constructors

    #region Properties

    public ComponentHost GetOutline()
    {
        return _outline;
    }

    public void SetOutline(ComponentHost value)
    {
        if (value == null)
            throw new ArgumentNullException(StringResolver.Decode(-75949195));

        _outline = value;
    }

    public ComponentHost GetViewport()
    {
        return _viewport;
    }

    public void SetViewport(ComponentHost value)
    {
        _viewport = value;
    }

    public OptionSet GetOptions()
    {
        return _options;
    }

    public void SetOptions(OptionSet value)
    {
        _options = value;
    }

    public int GetImageQuality()
    {
        return _imageQuality;
    }

    public void SetImageQuality(int value)
    {
        // Zero and any positive value are accepted; there is no upper bound here.
        if (value < 0)
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75949288), StringResolver.Decode(-75949278));

        _imageQuality = value;
    }

    public ComponentHost GetWatermark()
    {
        return _watermark;
    }

    public void SetWatermark(ComponentHost value)
    {
        _watermark = value;
    }

    public bool GetCompressed()
    {
        return _compressed;
    }

    public void SetCompressed(bool value)
    {
        _compressed = value;
    }

    public bool GetFlattened()
    {
        return _flattened;
    }

    public void SetFlattened(bool value)
    {
        _flattened = value;
    }

    public float GetLineWidth()
    {
        return _lineWidth;
    }

    public void SetLineWidth(float value)
    {
        _lineWidth = value;
    }

    public float GetOpacity()
    {
        return _opacity;
    }

    public void SetOpacity(float value)
    {
        _opacity = value;
    }

    public BlendMode2 GetBlendMode()
    {
        return _blendMode;
    }

    public void SetBlendMode(BlendMode2 value)
    {
        _blendMode = value;
    }

    public Pen2 GetTransform()
    {
        return _transform;
    }

    public void SetTransform(Pen2 value)
    {
        _transform = value;
    }

    #endregion Properties

}
