/*
 * Holds shared, read-only page dimensions as width-by-height pairs in points, at 72 points per
 * inch. All sizes are portrait except Ledger, which swaps Tabloid's width and height.
 */
using System.Drawing;

/// <summary>
/// Standard page sizes, in points.
/// </summary>
internal sealed class PageSizes
{
    /// <summary>
    /// Letter at 612 by 792 points is 8.5 by 11 inches.
    /// </summary>
    public static readonly SizeF LetterSize = new SizeF(612f, 792f);
    public static readonly SizeF MonarchSize = new SizeF(540f, 720f);
    public static readonly SizeF LegalSize = new SizeF(612f, 1008f);
    /// <summary>
    /// The A series values are whole points, and each size's width is the next larger size's
    /// height.
    /// </summary>
    public static readonly SizeF A0Size = new SizeF(2380f, 3368f);
    public static readonly SizeF A1Size = new SizeF(1684f, 2380f);
    public static readonly SizeF A2Size = new SizeF(1190f, 1684f);
    public static readonly SizeF A3Size = new SizeF(842f, 1190f);
    public static readonly SizeF A4Size = new SizeF(595f, 842f);
    public static readonly SizeF A5Size = new SizeF(421f, 595f);
    public static readonly SizeF A6Size = new SizeF(297f, 421f);
    public static readonly SizeF A7Size = new SizeF(210f, 297f);
    public static readonly SizeF A8Size = new SizeF(148f, 210f);
    public static readonly SizeF A9Size = new SizeF(105f, 148f);
    public static readonly SizeF A10Size = new SizeF(74f, 105f);
    public static readonly SizeF B0Size = new SizeF(2836f, 4008f);
    public static readonly SizeF B1Size = new SizeF(2004f, 2836f);
    public static readonly SizeF B2Size = new SizeF(1418f, 2004f);
    public static readonly SizeF B3Size = new SizeF(1002f, 1418f);
    public static readonly SizeF B4Size = new SizeF(709f, 1002f);
    public static readonly SizeF B5Size = new SizeF(501f, 709f);
    /// <summary>
    /// Sizes named in inches multiply each side by 72; 24x36 gives 1728 by 2592.
    /// </summary>
    public static readonly SizeF Size36x48 = new SizeF(2592f, 3456f);
    public static readonly SizeF Size24x36 = new SizeF(1728f, 2592f);
    public static readonly SizeF Size18x24 = new SizeF(1296f, 1728f);
    public static readonly SizeF Size12x18 = new SizeF(864f, 1296f);
    public static readonly SizeF Size9x12 = new SizeF(648f, 864f);
    public static readonly SizeF Size8_5x13 = new SizeF(612f, 936f);
    public static readonly SizeF Size5_5x8_5 = new SizeF(396f, 612f);
    public static readonly SizeF TabloidSize = new SizeF(792f, 1224f);
    public static readonly SizeF LedgerSize = new SizeF(1224f, 792f);
}
