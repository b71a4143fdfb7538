/*
 * Pairs either a System.Drawing Font or a FontSettings object with a LOGFONT-style description.
 * The Font-based constructors keep bold and italic in fields, while the settings-based constructor
 * takes both from the settings object. Dispose releases the Font and drops the settings reference.
 */
using System;
using System.Diagnostics;
using System.Drawing;

/// <summary>
/// Wraps a font together with its logical font description.
/// </summary>
internal sealed class FontHandle : IDisposable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Font _font;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private LogFont2 _logFont;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private FontSettings _settings;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _bold;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool _italic;

    /// <summary>
    /// Leaves bold and italic at false; the four-argument overload sets them.
    /// </summary>
    public FontHandle(Font font, LogFont2 logFont)
    {
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75891144));
        }
        _font = font;
        _logFont = logFont;
        _settings = null;
    }

    public FontHandle(Font font, LogFont2 logFont, bool bold, bool italic)
    {
        if (font == null)
        {
            throw new Exception(StringResolver.Decode(-75891144));
        }
        _font = font;
        _logFont = logFont;
        _settings = null;
        _bold = bold;
        _italic = italic;
    }

    public FontHandle(FontSettings settings, LogFont2 logFont)
    {
        if (settings == null)
        {
            throw new Exception(StringResolver.Decode(-75891144));
        }
        _font = null;
        _logFont = logFont;
        _settings = settings;
    }

    public Font GetFont()
    {
        return _font;
    }

    public float GetAngle()
    {
        // lfEscapement is given in tenths of a degree and is negated here, so an escapement of 900
        // gives -90.
        return -(_logFont.lfEscapement / 10f);
    }

    public LogFont2 GetLogFont()
    {
        return _logFont;
    }

    public FontSettings GetNativeFont()
    {
        return _settings;
    }

    public bool GetBold()
    {
        // When settings are present, bold comes from IsAntialiased and the stored flag is ignored.
        if (_settings != null)
        {
            return _settings.IsAntialiased();
        }
        return _bold;
    }

    public bool GetItalic()
    {
        if (_settings != null)
        {
            // In the same way, italic comes from IsEmbedded when settings are present.
            return _settings.IsEmbedded();
        }
        return _italic;
    }

    public void Dispose()
    {
        // The fields are set to null after release, so a second Dispose does nothing.
        if (_font != null)
        {
            _font.Dispose();
            _font = null;
        }
        if (_settings != null)
        {
            // The settings reference is dropped, not disposed.
            _settings = null;
        }
    }
}
