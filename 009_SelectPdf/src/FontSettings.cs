/*
 * Holds font settings that cannot change after construction: name, raw font data, FontFamily2,
 * size, FontStyle, and the antialias and embed flags. The constructor sets them all, and the
 * getters only read them. Clone goes through Duplicate.
 */
using System;
using System.Diagnostics;
using System.Drawing;

internal sealed class FontSettings : ICloneable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string name;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private byte[] data;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private FontFamily2 family;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private float size = 10f;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private FontStyle style;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool antialiased;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool embedded;

    public FontSettings(string name, byte[] data, FontFamily2 family, float size, FontStyle style, bool antialiased, bool embedded)
    {
        this.name = name;
        this.data = data;
        this.family = family;
        this.size = size;
        this.style = style;
        this.antialiased = antialiased;
        this.embedded = embedded;
    }
    public string GetName()
    {
        return this.name;
    }
    /// <summary>
    /// Returns the stored array itself, so a caller that writes to it changes these settings' data.
    /// </summary>
    public byte[] GetData()
    {
        return this.data;
    }
    public FontFamily2 GetFamily()
    {
        return this.family;
    }
    public float GetSize()
    {
        return this.size;
    }
    public FontStyle GetStyle()
    {
        return this.style;
    }
    public bool IsAntialiased()
    {
        return this.antialiased;
    }
    public bool IsEmbedded()
    {
        return this.embedded;
    }

    object ICloneable.Clone()
    {
        return this.Duplicate();
    }

    /// <summary>
    /// Copies the data array into a new one, while the name and family are shared with the copy; a
    /// null data array makes data.Length throw NullReferenceException.
    /// </summary>
    public FontSettings Duplicate()
    {
        byte[] array = new byte[this.data.Length];
        this.data.CopyTo(array, 0);
        return new FontSettings(this.name, array, this.family, this.size, this.style, this.antialiased, this.embedded);
    }
}
