/*
 * Draws a number followed by a suffix on a page canvas, using the inherited pen and border. The
 * number is repeatCount plus offset, formatted by NumberingFormatter in the style given by the
 * FontData. Null or empty prefix and suffix read back as a fixed StringResolver value instead.
 */
using System;
using System.Drawing;

internal sealed class TextRun2 : Formatting2
{
    private FontData font;
    private int repeatCount = 1;
    private string primaryText;
    private string secondaryText;
    private int offset = 0;

    public TextRun2(FontData renderer, string prefix, string postfix, MeasuredText font)
    {
        this.font = renderer;
        primaryText = prefix;
        secondaryText = postfix;
        idr(font);
    }

    public FontData GetFont()
    {
        var r = this;
        return r.font;
    }
    public void SetFont(FontData value) => font = value;

    public int GetRepeatCount()
    {
        var r = this;
        return r.repeatCount;
    }
    /// <summary>
    /// A count of zero or less throws, so the formatted number starts from at least 1 plus the
    /// offset.
    /// </summary>
    public void SetRepeatCount(int value) => repeatCount = value <= 0 ? throw new ArgumentException(StringResolver.Decode(-75566447)) : value;

    public string GetPrimaryText()
    {
        var r = this;
        return r.primaryText is null || r.primaryText == string.Empty ? StringResolver.Decode(-75678977) : r.primaryText;
    }
    public void SetPrimaryText(string value) => primaryText = value;

    public string GetSecondaryText()
    {
        var r = this;
        return r.secondaryText is null || r.secondaryText == string.Empty ? StringResolver.Decode(-75678977) : r.secondaryText;
    }
    public void SetSecondaryText(string value) => secondaryText = value;

    internal int GetOffset()
    {
        var r = this;
        return r.offset;
    }
    internal void SetOffset(int value) => offset = value;

    /// <summary>
    /// Only the formatted number and the secondary text are drawn, at loc.
    /// </summary>
    internal void Draw(PageCanvas g, PointF loc) =>
        // Draw number string
        g.aonl(BuildText() + GetSecondaryText(), this.GetPen(), this.GetBorder(), loc);

    /// <summary>
    /// Draws onto the page's current record.
    /// </summary>
    internal void DrawWithContext(PdfPage4 f, PointF loc) => Draw(f.GetCurrentRecord(), loc);

    /// <summary>
    /// For example, repeatCount 3 with offset 2 formats the number 5.
    /// </summary>
    internal string BuildText()
    {
        var r = this;
        return NumberingFormatter.FormatNumber(r.repeatCount + r.offset, r.font);
    }
}
