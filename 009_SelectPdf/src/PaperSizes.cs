/// <summary>
/// Named page sizes as width by height, all in one unit. Each A, B and poster size is the previous
/// one halved along its long side, with odd halves rounded down. For example, A3 at 842 by 1190
/// gives A4 at 1190 / 2 = 595 by 842, and A5 595 / 2 = 297.5 gives A6 297. SizeF is a struct, so a
/// caller that edits its own copy leaves the shared static value unchanged.
/// </summary>
internal sealed class PaperSizes {
    public static readonly System.Drawing.SizeF Letter = new System.Drawing.SizeF(612f, 792f);
    public static readonly System.Drawing.SizeF Monarch = new System.Drawing.SizeF(540f, 720f);
    public static readonly System.Drawing.SizeF Legal = new System.Drawing.SizeF(612f, 1008f);
    public static readonly System.Drawing.SizeF A0 = new System.Drawing.SizeF(2380f, 3368f);
    public static readonly System.Drawing.SizeF A1 = new System.Drawing.SizeF(1684f, 2380f);
    public static readonly System.Drawing.SizeF A2 = new System.Drawing.SizeF(1190f, 1684f);
    public static readonly System.Drawing.SizeF A3 = new System.Drawing.SizeF(842f, 1190f);
    public static readonly System.Drawing.SizeF A4 = new System.Drawing.SizeF(595f, 842f);
    public static readonly System.Drawing.SizeF A5 = new System.Drawing.SizeF(421f, 595f);
    public static readonly System.Drawing.SizeF A6 = new System.Drawing.SizeF(297f, 421f);
    public static readonly System.Drawing.SizeF A7 = new System.Drawing.SizeF(210f, 297f);
    public static readonly System.Drawing.SizeF A8 = new System.Drawing.SizeF(148f, 210f);
    public static readonly System.Drawing.SizeF A9 = new System.Drawing.SizeF(105f, 148f);
    public static readonly System.Drawing.SizeF A10 = new System.Drawing.SizeF(74f, 105f);
    public static readonly System.Drawing.SizeF B0 = new System.Drawing.SizeF(2836f, 4008f);
    public static readonly System.Drawing.SizeF B1 = new System.Drawing.SizeF(2004f, 2836f);
    public static readonly System.Drawing.SizeF B2 = new System.Drawing.SizeF(1418f, 2004f);
    public static readonly System.Drawing.SizeF B3 = new System.Drawing.SizeF(1002f, 1418f);
    public static readonly System.Drawing.SizeF B4 = new System.Drawing.SizeF(709f, 1002f);
    public static readonly System.Drawing.SizeF B5 = new System.Drawing.SizeF(501f, 709f);
    public static readonly System.Drawing.SizeF Poster1 = new System.Drawing.SizeF(2592f, 3456f);
    public static readonly System.Drawing.SizeF Poster2 = new System.Drawing.SizeF(1728f, 2592f);
    public static readonly System.Drawing.SizeF Poster3 = new System.Drawing.SizeF(1296f, 1728f);
    public static readonly System.Drawing.SizeF Poster4 = new System.Drawing.SizeF(864f, 1296f);
    public static readonly System.Drawing.SizeF Poster5 = new System.Drawing.SizeF(648f, 864f);
    public static readonly System.Drawing.SizeF Folio = new System.Drawing.SizeF(612f, 936f);
    /// <summary>
    /// This is Letter halved along its long side: 792 / 2 = 396 by 612.
    /// </summary>
    public static readonly System.Drawing.SizeF Statement = new System.Drawing.SizeF(396f, 612f);
    public static readonly System.Drawing.SizeF Tabloid = new System.Drawing.SizeF(792f, 1224f);
    /// <summary>
    /// Same numbers as Tabloid in the other order; it is the only entry whose width exceeds its
    /// height.
    /// </summary>
    public static readonly System.Drawing.SizeF Ledger = new System.Drawing.SizeF(1224f, 792f);
}
