/*
 * Owns a System.Drawing Font together with its LogFont metrics, so callers get both from one
 * object and a single Dispose releases the font.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;

internal sealed class FontHolder : IDisposable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Font font;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private LogFont metrics;
    public FontHolder(Font font, LogFont metrics)
    {
        if (font == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75602905));
        }
        this.font = font;
        this.metrics = metrics;
    }
    public Font GetFont()
    {
        return font;
    }
    public float GetBaselineOffset()
    {
        // The escapement is divided by ten and negated, so an escapement of 150 gives -15.
        return -(metrics.Escapement / 10f);
    }
    public LogFont GetMetrics()
    {
        return metrics;
    }
    public void Dispose()
    {
        // Nulling the field makes a second Dispose do nothing, and GetFont returns null
        // afterwards.
        if (font != null)
        {
            font.Dispose();
            font = null;
        }
    }
}
