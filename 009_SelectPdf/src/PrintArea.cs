/*
 * Computes the printable rectangle of a page in whole units after taking off margins, header and
 * footer.
 */
using System.Drawing;

internal struct PrintArea
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Width;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Height;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Left;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public int Top;

    /// <summary>
    /// Example: size 600 by 800, rotated, keepOrientation false swaps to 800 by 600; margins 10,
    /// 20, 30, 40 leave 760 by 540; header 15.7 truncates to 15 and footer 12 gives height 513,
    /// Left 10, Top 52.
    /// </summary>
    public static PrintArea FromSizeWithMargins(SizeF size, bool keepOrientation, bool rotated, int leftMargin, int topMargin, int rightMargin, int bottomMargin, float headerHeight, float footerHeight)
    {
        PrintArea area = default(PrintArea);
        if (keepOrientation || !rotated)
        {
            area.Width = (int)size.Width;
            area.Height = (int)size.Height;
        }
        else
        {
            area.Width = (int)size.Height;
            area.Height = (int)size.Width;
        }
        area.Width -= leftMargin + rightMargin;
        area.Height -= topMargin + bottomMargin;
        area.Height -= (int)headerHeight;
        area.Height -= (int)footerHeight;
        area.Left = leftMargin;
        // Top counts up from the bottom edge, past the bottom margin and the footer.
        area.Top = bottomMargin + (int)footerHeight;
        return area;
    }
}
