/*
 * Wraps another font and keeps its own width plus the autoSize, wordWrap, italic and underline
 * flags, copied from that font when constructed with one. Every size, metric or measurement read
 * locks the wrapped font and first pushes this wrapper's width into it through SyncWidth. Several
 * wrappers can therefore share one underlying font, and each still gets results for its own width.
 * Metric and encoding members cast the wrapped font to FontBase. CreateDerived builds a new
 * wrapper for a document, reusing a matching font-library entry when one exists.
 */
using System;
using System.Drawing;

internal sealed class TextMetricsProxy : PdfObject, Font2, IResourceProvider2
{
    /// <summary>
    /// Also the lock object, so the parameterless constructor leaves it null and any locking member
    /// throws until SetSource or SetDrawingSource assigns a font.
    /// </summary>
    private Font2 source;
    private bool locked;

    /// <summary>
    /// Value pushed into source before each read; callers change it here, not on the shared source.
    /// </summary>
    private float width;

    private bool autoSize;
    private bool wordWrap;

    private PdfConformance2 style;

    private bool italic;

    private bool underline;
    private ColorMode2 layout;
    private bool enabled = true;

    public TextMetricsProxy()
    {
    }

    public TextMetricsProxy(Font2 a)
    {
        if (a == null) throw new Exception(StringResolver.Decode(-75901179));
        source = a;
        // The flags are value copies, so later changes on a are not reflected in this wrapper.
        width = source.Width();
        autoSize = a.AutoSize();
        wordWrap = a.WordWrap();
        italic = a.Italic();
        underline = a.Underline();
    }

    public PdfConformance2 Style()
    {
        return style;
    }

    public void Style(PdfConformance2 a)
    {
        style = a;
    }

    public ColorMode2 Layout()
    {
        return layout;
    }

    public void Layout(ColorMode2 a)
    {
        layout = a;
    }

    public bool Enabled()
    {
        return enabled;
    }

    public void Enabled(bool a)
    {
        enabled = a;
    }

    public bool IsLocked()
    {
        return locked;
    }

    public void SetLocked(bool a)
    {
        if (locked != a)
            locked = a;
    }

    internal Font2 GetSource()
    {
        // Syncing and reading under one lock stops another wrapper on the same source from
        // changing its width between the two steps.
        lock (source)
        {
            SyncWidth();
            return source;
        }
    }

    internal void SetSource(Font2 a)
    {
        if (source != a)
            source = a;
    }

    public FontBase GetDrawingSource()
    {
        // Yields null when source is not a FontBase, and GetTextLayout, GetDisplayText and the
        // palette members dereference the result directly.
        return source as FontBase;
    }

    public void SetDrawingSource(FontBase a)
    {
        if (source != a)
            source = a;
    }

    public PdfObject AsControl()
    {
        return source as PdfObject;
    }

    protected internal float GetLineSpacing()
    {
        lock (source)
        {
            SyncWidth();
            return (source as FontBase).Ascent();
        }
    }

    protected internal float GetBaseline()
    {
        lock (source)
        {
            SyncWidth();
            return (source as FontBase).Descent();
        }
    }

    protected internal float GetCapHeight()
    {
        lock (source)
        {
            SyncWidth();
            return (source as FontBase).Spacing();
        }
    }

    internal FontDescriptor2 GetTextLayout()
    {
        return GetDrawingSource().GetDescriptor();
    }

    public string Name()
    {
        return source.Name();
    }

    public string GetDisplayText()
    {
        return GetDrawingSource().GetFontNameText();
    }

    public float Size()
    {
        lock (source)
        {
            SyncWidth();
            return source.Size();
        }
    }

    public float Width()
    {
        return width;
    }

    public void Width(float a)
    {
        // Taking the lock makes the write wait until any in-progress sync and measurement on the
        // source finishes.
        lock (source)
        {
            if (width != a)
                width = a;
        }
    }

    public bool AutoSize()
    {
        return autoSize;
    }

    public void AutoSize(bool a)
    {
        if (autoSize != a)
            autoSize = a;
    }

    public bool WordWrap()
    {
        return wordWrap;
    }

    public void WordWrap(bool a)
    {
        if (wordWrap != a)
            wordWrap = a;
    }

    public bool Italic()
    {
        return italic;
    }

    public void Italic(bool a)
    {
        if (italic != a)
            italic = a;
    }

    public bool Underline()
    {
        return underline;
    }

    public void Underline(bool a)
    {
        if (underline != a)
            underline = a;
    }

    public StandardFontFace Handle()
    {
        return source.Handle();
    }

    public FontFileFormat GetOptions()
    {
        return GetDrawingSource().GetFontSubtype();
    }

    public CMapEncoding GetPalette()
    {
        return GetDrawingSource().GetEncoding();
    }

    public void SetPalette(CMapEncoding a)
    {
        GetDrawingSource().SetEncoding(a);
    }

    public float MeasureChar(char a)
    {
        lock (source)
        {
            SyncWidth();
            return source.MeasureChar(a);
        }
    }

    public float MeasureText(string a)
    {
        // The argument is checked before locking, so a null argument never touches the source.
        if (a == null) throw new Exception(StringResolver.Decode(-75901179));
        lock (source)
        {
            SyncWidth();
            return source.MeasureText(a);
        }
    }

    public float MeasureGlyphs(ushort[] a)
    {
        if (a == null) throw new Exception(StringResolver.Decode(-75901179));
        lock (source)
        {
            SyncWidth();
            return source.MeasureGlyphs(a);
        }
    }

    public SizeF MeasureString(string a)
    {
        if (a == null) throw new Exception(StringResolver.Decode(-75901179));
        lock (source)
        {
            SyncWidth();
            return source.MeasureString(a);
        }
    }

    public Font GetGdiFont()
    {
        lock (source)
        {
            SyncWidth();
            return source.GetGdiFont();
        }
    }

    public Font2 CreateDerived(Document2 a)
    {
        if (a == null) throw new Exception(StringResolver.Decode(-75901179));
        Font2 c = null;
        var e = false;
        // An entry counts as a match when IndexOf finds this wrapper in the library, for example
        // at index 2; the new wrapper then wraps that entry's drawing source and does not derive
        // again.
        if (a.GetFontLibrary() != null)
            if (a.GetFontLibrary().Count > 0)
            {
                var i = a.GetFontLibrary().IndexOf(this);
                if (i != -1)
                {
                    c = new TextMetricsProxy((a.GetFontLibrary()[i] as TextMetricsProxy).GetDrawingSource());
                    e = true;
                }
            }

        // With no library, an empty one or no match, the source derives a font for the document
        // and a new wrapper is built around it.
        if (!e) c = new TextMetricsProxy(source.CreateDerived(a));

        // A derived wrapper takes its flags from the font it wraps, but its width always comes
        // from this wrapper.
        c.Width(Width());
        return c;
    }

    public void ApplyOptions(CompressingWriter a)
    {
        if (a == null) throw new Exception(StringResolver.Decode(-75901179));
        GetDrawingSource().WriteTo(a);
    }

    private void SyncWidth()
    {
        // Every caller already holds the lock on source when this runs.
        source.Width(Width());
    }
}
