using System;

/// <summary>
/// Carries the values of one layout step to event handlers: the page canvas, two page numbers, a
/// rectangle, a string and a flag, all fixed at construction. Only the canvas is checked for null;
/// the string may be null.
/// </summary>
internal abstract class LayoutEventArgs : EventArgs
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int _pageCount;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int _pageIndex;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private string _url;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.Drawing.RectangleF _rectangle;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private PageCanvas _graphics;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool _hasMoreText;

    internal LayoutEventArgs(PageCanvas g, int pageCount, int pageIndex, System.Drawing.RectangleF rectangle, string url, bool hasMoreText)
    {
        if (g == null)
        {
            throw new ArgumentNullException("g");
        }

        _pageCount = pageCount;
        _pageIndex = pageIndex;
        _url = url;
        _rectangle = rectangle;
        _graphics = g;
        _hasMoreText = hasMoreText;
    }

    /// <summary>
    /// Returns the constructor's pageCount argument.
    /// </summary>
    public int GetIndex()
    {
        return _pageCount;
    }

    /// <summary>
    /// Returns the constructor's pageIndex argument.
    /// </summary>
    public int GetLength()
    {
        return _pageIndex;
    }

    /// <summary>
    /// Returns the url argument, which may be null.
    /// </summary>
    public string GetText()
    {
        return _url;
    }

    public System.Drawing.RectangleF GetBounds()
    {
        return _rectangle;
    }

    public PageCanvas GetOwner()
    {
        return _graphics;
    }

    public bool IsFlagged()
    {
        // Returns the hasMoreText argument.
        return _hasMoreText;
    }
}
