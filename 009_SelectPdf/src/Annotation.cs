/*
 * Holds a titled, described piece of PDF content with a PdfConformance2 formatting, a ColorMode2
 * value and a visibility flag, and writes it out as text. WriteTo emits title, content and
 * description with separators between them. Dispose clears the text and disposes the content.
 * Close is only another way to call it.
 */
using System;
using System.Diagnostics;

[Serializable]
internal sealed class Annotation : PdfObject, IDisposable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfObject content;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool disposed;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfConformance2 formatting;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ColorMode2 extra;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string title = string.Empty;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string description = string.Empty;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool visible = true;

    public Annotation()
    {
    }

    /// <summary>
    /// Values pass through the setters, so a null title or description is stored as given.
    /// </summary>
    public Annotation(string title, PdfObject content, string description) : this()
    {
        SetTitle(title);
        SetContent(content);
        SetDescription(description);
    }

    public PdfConformance2 GetFormatting()
    {
        return formatting;
    }

    public void SetFormatting(PdfConformance2 value)
    {
        formatting = value;
    }

    public bool GetVisible()
    {
        return visible;
    }

    public void SetVisible(bool value)
    {
        visible = value;
    }

    public ColorMode2 GetExtra()
    {
        return extra;
    }

    public void SetExtra(ColorMode2 value)
    {
        extra = value;
    }

    public PdfObject GetContent()
    {
        return content;
    }

    public void SetContent(PdfObject value)
    {
        // Setters assign only on a change and have no other side effect either way.
        if (content != value)
        {
            content = value;
        }
    }

    public string GetDescription()
    {
        return description;
    }

    public void SetDescription(string value)
    {
        if (description != value)
        {
            description = value;
        }
    }

    public string GetTitle()
    {
        return title;
    }

    public void SetTitle(string value)
    {
        if (title != value)
        {
            title = value;
        }
    }

    public void Dispose()
    {
        if (!disposed)
        {
            if (title != null)
            {
                title = null;
            }
            if (description != null)
            {
                description = null;
            }
            // Content is disposed and cleared only when it implements IDisposable; other content
            // stays referenced after disposal.
            if (content is IDisposable)
            {
                (content as IDisposable).Dispose();
                content = null;
            }
            // The flag makes later calls do nothing and leaves title and description null, which
            // WriteTo tolerates.
            disposed = true;
        }
    }

    public void WriteTo(CompressingWriter writer)
    {
        if (writer == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        // A separator follows a non-empty title and comes before a non-empty description: title T,
        // content C and an empty description write T, separator, C.
        if (GetTitle() != null && GetTitle().Length > 0)
        {
            writer.WriteString(GetTitle());
            writer.WriteString(StringResolver.Decode(-75665965));
        }
        if (GetContent() != null)
        {
            GetContent().WriteTo(writer);
        }
        if (GetDescription() != null && GetDescription().Length > 0)
        {
            writer.WriteString(StringResolver.Decode(-75665965));
            writer.WriteString(GetDescription());
        }
    }

    public void Close()
    {
        Dispose();
    }
}
