/*
 * Provides helper types for laying out converted content on PDF pages. NamedItemCollection is a
 * PdfArray that adds three ObjectUri entries when it is built, each only if no entry with the same
 * path is already there. PageLayoutHelper reads metrics from a page's child tables. It uses them
 * to choose the page and offset where output resumes (FindAnchorPosition), to crop a
 * DrawingElement to a vertical band (ClipSectionToPage), and to test visibility against the run
 * metrics that PathBuilder.xjw returns. EntryComparer orders LineItem objects, and ColumnSpec
 * holds a height, a format and a text. CodePageTables builds three fixed ushort tables once in its
 * static constructor and returns them by index 0 to 2.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;

/// <summary>
/// A PdfArray of ObjectUri entries that always holds the three default paths after construction;
/// the Ensure methods can be called again at any time without adding duplicates.
/// </summary>
internal sealed class NamedItemCollection : PdfArray
{
    /// <summary>
    /// The defaults are added here, so a new collection already holds three entries, in first,
    /// second, third order.
    /// </summary>
    public NamedItemCollection()
    {
        AddDefaults();
    }

    /// <summary>
    /// Adds the first default path only if no ObjectUri in the array already reports that path, so
    /// repeated calls leave the count unchanged; EnsureSecondItem and EnsureThirdItem follow the
    /// same pattern with their own paths.
    /// </summary>
    public void EnsureFirstItem()
    {
        if (!ContainsPath(StringResolver.Decode(-75622656)))
        {
            AddPath(StringResolver.Decode(-75622656));
        }
    }

    public void EnsureSecondItem()
    {
        if (!ContainsPath(StringResolver.Decode(-75623356)))
        {
            AddPath(StringResolver.Decode(-75623356));
        }
    }

    public void EnsureThirdItem()
    {
        if (!ContainsPath(StringResolver.Decode(-75623234)))
        {
            AddPath(StringResolver.Decode(-75623234));
        }
    }

    /// <summary>
    /// Wraps the path in a new ObjectUri and appends it through AddItem, so it lands at the end of
    /// the array; a null path throws before any entry is created.
    /// </summary>
    private void AddPath(string propValue)
    {
        if (propValue == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        ObjectUri uri = new ObjectUri(propValue);
        this.AddItem(uri);
    }

    /// <summary>
    /// Scans linearly and stops at the first match; entries that are not ObjectUri are skipped
    /// rather than failing the scan. The comparison uses string ==, which is ordinal and
    /// case-sensitive, so paths that differ only in case count as different. A null path throws.
    /// </summary>
    private bool ContainsPath(string path)
    {
        if (path == null)
        {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        bool found = false;
        // The count is read once before the loop; nothing inside the loop changes the array.
        int count = this.Count;
        for (int i = 0; i < count; i++)
        {
            ObjectUri uri = this[i] as ObjectUri;
            if (uri != null && uri.GetPath() == path)
            {
                found = true;
                break;
            }
        }
        return found;
    }

    /// <summary>
    /// Called only from the constructor; on an empty array each Ensure call appends, so the three
    /// defaults always end up at indexes 0, 1 and 2.
    /// </summary>
    private void AddDefaults()
    {
        EnsureFirstItem();
        EnsureSecondItem();
        EnsureThirdItem();
    }
}

/// <summary>
/// Holds a width and height as whole numbers; both default to 0 when the struct is left unset.
/// </summary>
internal struct IntegerSize
{
    public int Width;
    public int Height;

    /// <summary>
    /// Lets an IntegerSize be used wherever a SizeF is expected. Each int is converted to float, so
    /// values above 16777216 can round; for example, a Width of 16777217 becomes 16777216.
    /// </summary>
    public static implicit operator SizeF(IntegerSize sc)
    {
        return new SizeF(sc.Width, sc.Height);
    }
}


/// <summary>
/// Stateless page helpers. TryGetLineMetrics is the shared source of page metrics, and
/// FindAnchorPosition, IsSectionVisible and the two narrower TryGet overloads all build on it.
/// </summary>
internal static class PageLayoutHelper
{
    /// <summary>
    /// Returns false for null instead of throwing. Otherwise it tests the decoded prefix with an
    /// ordinal, case-insensitive comparison, so culture settings do not affect the result.
    /// </summary>
    public static bool StartsWithIgnoreCase(string property)
    {
        if (property == null) return false;
        return property.StartsWith(StringResolver.Decode(-75903774), StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>
    /// Same test as TryGetLineMetrics, but it keeps only the first metric and discards the other
    /// two.
    /// </summary>
    public static bool TryGetRange(PdfPage2 term, out float pageWidth)
    {
        return TryGetSpan(term, out pageWidth, out float pageHeight);
    }

    /// <summary>
    /// Same test as TryGetLineMetrics, but it keeps the first two metrics and discards the margin.
    /// </summary>
    public static bool TryGetSpan(PdfPage2 term, out float pageWidth, out float pageHeight)
    {
        return TryGetLineMetrics(term, out pageWidth, out pageHeight, out float pageMargin);
    }

    /// <summary>
    /// Returns true when at least one child table of the page passes every check. The loop does not
    /// stop at a match, so when several children qualify, the values from the last one are
    /// returned. On false, all three outputs stay 0.
    /// </summary>
    public static bool TryGetLineMetrics(PdfPage2 term, out float pageWidth, out float pageHeight, out float pageMargin)
    {
        pageWidth = 0f;
        pageHeight = 0f;
        pageMargin = 0f;

        // Pages that are not PdfPage5, or that report no child array, give false straight away.
        PdfPage5 page = term as PdfPage5;
        PdfArray func = page != null ? page.GetChildElements() : null;
        if (func == null) return false;

        // Every lookup below goes through PdfWriter.ResolveIndirect before the type test, so both
        // direct and indirectly referenced objects are accepted.
        bool found = false;
        for (int i = 0; i < func.Count; i++)
        {
            NamedObjectTable expr = PdfWriter.ResolveIndirect(func[i]) as NamedObjectTable;
            if (expr == null) continue;

            NamedObjectTable operand = PdfWriter.ResolveIndirect(expr.GetItem(StringResolver.Decode(-75685348))) as NamedObjectTable;
            TextString pageSize = operand != null ? PdfWriter.ResolveIndirect(operand.GetItem(StringResolver.Decode(-75563713))) as TextString : null;
            // The child counts only when its nested table has a text value that begins with the
            // prefix checked by StartsWithIgnoreCase; otherwise the loop moves on to the next
            // child.
            if (pageSize == null || !PageLayoutHelper.StartsWithIgnoreCase(pageSize.xoq())) continue;

            PdfArray marginExpr = PdfWriter.ResolveIndirect(expr.GetItem(StringResolver.Decode(-75575781))) as PdfArray;
            // The array needs at least four entries, because elements 1 and 3 are read below.
            if (marginExpr == null || marginExpr.Count < 4) continue;

            // Takes the smaller of elements 1 and 3 as the first output and the larger as the
            // second, so the order in the array does not matter. Example: [0, 700, 595, 650] gives
            // 650 and 700.
            pageWidth = (float)Math.Min(PdfWriter.GetNumericValue(marginExpr[1]), PdfWriter.GetNumericValue(marginExpr[3]));
            pageHeight = (float)Math.Max(PdfWriter.GetNumericValue(marginExpr[1]), PdfWriter.GetNumericValue(marginExpr[3]));
            // The margin comes from the same text value that passed the prefix test, parsed by
            // ParseNumericSuffix; it is 0 when no positive number follows the marker.
            pageMargin = PageLayoutHelper.ParseNumericSuffix(pageSize.xoq());
            found = true;
        }
        return found;
    }

    /// <summary>
    /// Compares with a tolerance of half a unit, so small rounding differences still count as a
    /// match. Example: 791.6 against 792 gives true, because 791.6 &gt;= 791.5.
    /// </summary>
    public static bool IsWithinTolerance(float availableHeight, float pageHeight)
    {
        return availableHeight >= (pageHeight - 0.5f);
    }

    /// <summary>
    /// Subtracts a margin that is clamped to zero or more, then clamps the result to zero or more.
    /// Examples: (100, 30) gives 70, (100, -5) gives 100, and (20, 30) gives 0.
    /// </summary>
    public static float ComputeRemainder(float totalHeight, float pageMargin)
    {
        return Math.Max(0f, totalHeight - Math.Max(0f, pageMargin));
    }

    /// <summary>
    /// Returns the positive number found after a marker in the text, or 0 when the text is null,
    /// the marker is missing, or the value does not parse to a positive number.
    /// </summary>
    public static float ParseNumericSuffix(string sizeDecl)
    {
        if (sizeDecl == null) return 0f;

        // The marker search ignores case and is ordinal.
        int loc = sizeDecl.IndexOf(StringResolver.Decode(-75903859), StringComparison.OrdinalIgnoreCase);
        if (loc < 0) return 0f;

        // Reading starts six characters after the start of the match. For example, a match at
        // index 3 starts the number at index 9.
        int start = loc + 6;
        int end = start;
        // Collects digits and dots only, so the number stops at the first other character; for
        // example, "12.5pt" yields "12.5".
        while (end < sizeDecl.Length && (char.IsDigit(sizeDecl[end]) || sizeDecl[end] == '.'))
        {
            end++;
        }

        float result;
        // Parsing uses the invariant culture, so a dot is always the decimal separator. An empty
        // run, text such as "1.2.3", zero, and NaN (which fails the > 0 test) all give 0.
        if (!float.TryParse(
            sizeDecl.Substring(start, end - start),
            NumberStyles.Float,
            CultureInfo.InvariantCulture,
            out result) || !(result > 0f))
        {
            return 0f;
        }

        return result;
    }

    /// <summary>
    /// Crops a DrawingElement to the vertical band from cropTop to pageHeight, in the element's own
    /// coordinates. Content blocks of any other type are left unchanged.
    /// </summary>
    public static void ClipSectionToPage(ContentBlock cbb, float cropTop, float pageHeight)
    {
        DrawingElement element = cbb as DrawingElement;

        if (element == null)
            return;

        // Negative crop offsets are treated as 0, so the band never starts above the element.
        if (cropTop < 0f)
            cropTop = 0f;

        // The band's lower edge is clamped to the element's height.
        if (pageHeight > element.GetSize().Height)
            pageHeight = element.GetSize().Height;

        // Keeps the band at least one unit tall. Example: cropTop 500 with pageHeight 500.4 moves
        // cropTop to 499.4.
        if (pageHeight - cropTop < 1f)
            cropTop = Math.Max(0f, pageHeight - 1f);

        // When the band covers the whole element, no clip or transform is applied.
        if (cropTop <= 0f && pageHeight >= element.GetSize().Height)
            return;

        // Builds a rectangle that keeps the element's current X and full width, starts at cropTop,
        // and spans pageHeight - cropTop. Example: element height 1000, cropTop 200, pageHeight
        // 1200 gives a clamped pageHeight of 1000 and a rectangle from Y 200 with height 800.
        element.__n4cec917d49e61c81cde69de9(new RectangleF(
            element.__n23382ed8e68c3547805f77ad().X,
            cropTop,
            element.GetSize().Width,
            pageHeight - cropTop));

        // Only an offset band needs the vertical translation by -cropTop, which matches the top of
        // the rectangle just set, passed to asde. For a band that starts at 0, no transform is
        // added.
        if (cropTop > 0f)
        {
            Transform2D tt = new Transform2D();
            tt.Translate(0f, -cropTop);
            element.asde(tt);
        }
    }

    /// <summary>
    /// Returns the ColorSpace that records where output resumes. A supplied continuationResult is
    /// returned, adjusted in place rather than copied. Without one, the first page that has metrics
    /// decides the position, and only when useAutoCrop is set. Null means no position.
    /// </summary>
    public static ColorSpace FindAnchorPosition(Document2 pdfPage, ColorSpace continuationResult, bool useAutoCrop, float pageMargin)
    {
        if (pdfPage == null || pdfPage.GetPageTree().Count == 0)
            return null;

        // The caller's object is changed directly, so these corrections stay on it after the call.
        if (continuationResult != null)
        {
            // A page index past the end is pulled back to the last page, and ovl is reset to 0 at
            // the same time. Example: ovk 5 with three pages becomes ovk 2 with ovl 0.
            if (continuationResult.ovk >= pdfPage.GetPageTree().Count)
            {
                continuationResult.ovk = pdfPage.GetPageTree().Count - 1;
                continuationResult.ovl = 0f;
            }
            // A negative index is not corrected; it makes the method return null.
            if (continuationResult.ovk < 0)
                return null;
            // A value of ovm that is not positive is filled with the height of the page that ovk
            // selects.
            if (continuationResult.ovm <= 0f)
                continuationResult.ovm = pdfPage.GetPageTree()[continuationResult.ovk].GetSize().Height;
            return continuationResult;
        }

        // Without auto-crop there is no supplied position to fall back on, so nothing is returned.
        if (!useAutoCrop) return null;

        // Scans pages in order and returns at the first page where TryGetLineMetrics succeeds;
        // later pages are never examined.
        for (int i = 0; i < pdfPage.GetPageTree().Count; i++)
        {
            float pageWidth, termPageMargin;
            float pageHeight;
            if (TryGetLineMetrics(pdfPage.GetPageTree()[i], out pageWidth, out pageHeight, out termPageMargin))
            {
                ColorSpace cc = new ColorSpace();
                cc.ovo = false;
                // ovn always receives the caller's pageMargin, not the margin parsed from the
                // page, and ovm always receives the height of page i, even when ovk is set to i -
                // 1 below.
                cc.ovn = pageMargin;
                cc.ovm = pdfPage.GetPageTree()[i].GetSize().Height;

                // Only the first page has the caller's margin subtracted. Example: page 0 with
                // height 842 and margin 40 gives 802; a later page of height 842 gives 842.
                float totalHeight = (i == 0) ?
                    pdfPage.GetPageTree()[i].GetSize().Height - pageMargin :
                    pdfPage.GetPageTree()[i].GetSize().Height;

                // On a later page whose larger metric reaches the available height (within 0.5),
                // the position moves to the start of the previous page.
                if (i > 0 && PageLayoutHelper.IsWithinTolerance(pageHeight, totalHeight))
                {
                    cc.ovk = i - 1;
                    cc.ovl = 0f;
                }
                else
                {
                    cc.ovk = i;
                    // Otherwise the position is page i, with ovl set to the first metric minus the
                    // parsed margin and capped at the available height. Example: metrics 300 and
                    // margin 20 on page 0 of height 842 with caller margin 40 give min(280, 802) =
                    // 280.
                    cc.ovl = Math.Min(PageLayoutHelper.ComputeRemainder(pageWidth, termPageMargin), totalHeight);
                }
                return cc;
            }
        }
        return null;
    }

    /// <summary>
    /// Decides whether the position in continuationResult is visible, using the run metrics from
    /// PathBuilder.xjw. It returns false on missing input, and true when xjw reports no metrics.
    /// </summary>
    public static bool IsPositionVisible(Document2 pdfPage, ColorSpace continuationResult, double contentHeight, double sentinel, double pageMargin, IList<int> allowedGap)
    {
        if (pdfPage == null || pdfPage.GetPageTree().Count == 0 || continuationResult == null)
            return false;

        // Works on a copy, so the caller's list is never trimmed. A null list becomes an empty
        // one, and extra entries beyond the page count are dropped from the end. Example: five
        // entries with three pages keeps the first three.
        List<int> termAllowedGap = new List<int>(allowedGap ?? new List<int>());
        while (termAllowedGap.Count > pdfPage.GetPageTree().Count)
            termAllowedGap.RemoveAt(termAllowedGap.Count - 1);

        // The height of page 0 is the only page height passed to xjw.
        double baseHeight = pdfPage.GetPageTree()[0].GetSize().Height;
        PathBuilder.RunMetrics result;
        // When xjw returns false, the position is treated as visible without further checks.
        if (!PathBuilder.xjw(contentHeight, baseHeight, sentinel, pageMargin, termAllowedGap, out result))
            return true;

        // A page index past result.row, or past the last page, is not visible.
        if (continuationResult.ovk > result.row || continuationResult.ovk >= pdfPage.GetPageTree().Count)
            return false;

        // On any other page up to result.row, the position is visible without a height check.
        if (continuationResult.ovk != result.column)
            return true;

        // On the page equal to result.column, the position is visible when the page height minus
        // ovl is at most result.xlj plus a tolerance of 0.5.
        return (pdfPage.GetPageTree()[continuationResult.ovk].GetSize().Height - continuationResult.ovl <= result.xlj + 0.5);
    }

    /// <summary>
    /// Same flow as IsPositionVisible, but the position comes from the first page that has metrics
    /// instead of from a ColorSpace. It returns false on missing pages, or when no page up to
    /// result.row has metrics.
    /// </summary>
    public static bool IsSectionVisible(Document2 pdfPage, double startY, double endY, double sentinel, IList<int> allowedGap)
    {
        if (pdfPage == null || pdfPage.GetPageTree().Count == 0)
            return false;

        List<int> termAllowedGap = new List<int>(allowedGap ?? new List<int>());
        while (termAllowedGap.Count > pdfPage.GetPageTree().Count)
            termAllowedGap.RemoveAt(termAllowedGap.Count - 1);

        double baseHeight = pdfPage.GetPageTree()[0].GetSize().Height;
        PathBuilder.RunMetrics result;
        // The arguments go to xjw in a different order from IsPositionVisible: endY takes the
        // place of sentinel, and sentinel takes the place of the margin.
        if (!PathBuilder.xjw(startY, baseHeight, endY, sentinel, termAllowedGap, out result))
            return true;

        // Only pages 0 through result.row are searched, and the loop is also bounded by the page
        // count. The first page that has metrics decides the result.
        for (int i = 0; i <= result.row && i < pdfPage.GetPageTree().Count; i++)
        {
            float pageWidth, termPageMargin;
            float pageHeight;
            if (PageLayoutHelper.TryGetLineMetrics(pdfPage.GetPageTree()[i], out pageWidth, out pageHeight, out termPageMargin))
            {
                // When the first page with metrics is not result.column, the answer is true.
                if (i != result.column)
                    return true;

                // On result.column, the offset is page height minus ComputeRemainder of the
                // metrics, with the same 0.5 tolerance. Example: height 842, metrics 300 and
                // margin 20 give 562, which is visible when xlj is at least 561.5.
                return (pdfPage.GetPageTree()[i].GetSize().Height - PageLayoutHelper.ComputeRemainder(pageWidth, termPageMargin) <= result.xlj + 0.5);
            }
        }
        return false;
    }
}


/// <summary>
/// Sort order for LineItem objects used through the non-generic IComparer. Any argument that is not
/// a LineItem throws instead of being placed in the order.
/// </summary>
internal sealed class EntryComparer : IComparer
{
    public int Compare(object x, object y)
    {
        if (!(x is LineItem) || !(y is LineItem))
        {
            throw new Exception(StringResolver.Decode(-75728715));
        }
        LineItem left = (LineItem)x;
        LineItem right = (LineItem)y;
        // Items with a lower angle come first.
        if (left.GetAngle() != right.GetAngle())
        {
            return left.GetAngle().CompareTo(right.GetAngle());
        }
        // When the angles match, Shape items sort ahead of items that are not Shape.
        if (x is Shape && !(y is Shape))
        {
            return -1;
        }
        if (y is Shape && !(x is Shape))
        {
            return 1;
        }
        // Two Shape items with equal angles always return -1, and weight is never compared for
        // them.
        if (x is Shape && y is Shape)
        {
            return -1;
        }
        // Between two items that are not Shape, the heavier one comes first, because the weights
        // are compared in reverse.
        if (left.GetWeight() != right.GetWeight())
        {
            return right.GetWeight().CompareTo(left.GetWeight());
        }
        return -1;
    }
}

/// <summary>
/// Holds a line height, a format and a text. Setting the height through SetLineHeight can flag that
/// a rebuild is needed.
/// </summary>
internal sealed class ColumnSpec
{
    float _height;
    Paragraph2 _format;
    string _text;
    /// <summary>
    /// Set by SetLineHeight except in TableDirect mode; nothing in this class clears it.
    /// </summary>
    internal bool requiresRebuild;
    internal LayoutMode layoutMode;

    /// <summary>
    /// Sets only the height; text and format stay null.
    /// </summary>
    internal ColumnSpec(float height)
    {
        _height = height;
    }

    /// <summary>
    /// Text-based entries start with a height of 10, and the format stays null.
    /// </summary>
    public ColumnSpec(string text)
    {
        _text = text;
        _height = 10f; // initial height
    }

    public Paragraph2 GetFormat()
    {
        ColumnSpec x = this;
        return x._format;
    }

    public void SetFormat(Paragraph2 value)
    {
        _format = value;
    }

    public float GetLineHeight()
    {
        ColumnSpec x = this;
        return x._height;
    }

    /// <summary>
    /// Rejects negative heights with ArgumentException, before any state changes; 0 is accepted.
    /// </summary>
    public void SetLineHeight(float value)
    {
        if (value < 0f)
        {
            throw new ArgumentException(
                StringResolver.Decode(-75948458),
                StringResolver.Decode(-75600934));
        }
        // A height change flags requiresRebuild in every layout mode except TableDirect, even when
        // the new value equals the old one.
        if (layoutMode != LayoutMode.TableDirect)
        { 
            requiresRebuild = true;
        }
        _height = value;
    }

    public string GetText()
    {
        ColumnSpec x = this;
        return x._text;
    }

    public void SetText(string value)
    {
        _text = value;
    }
}

sealed partial class CodePageTables
{
    /// <summary>
    /// All three tables are filled by the static constructor before any member of the class is
    /// first used, so they are never null when GetTable reads them.
    /// </summary>
    public static CodePageTables Table0;
    public static CodePageTables Table1;
    public static CodePageTables Table2;
    /// <summary>
    /// The fixed ushort values of one table, filled once by the matching Build method.
    /// </summary>
    ushort[] glyphIds;

    /// <summary>
    /// Each Build method replaces its static field with a new instance, so the three tables are
    /// independent objects.
    /// </summary>
    static CodePageTables()
    {
        BuildTable0(); BuildTable1(); BuildTable2();
    }

    /// <summary>
    /// Maps index 0, 1 or 2 to the matching table through asit. Any other index returns null
    /// instead of throwing, so callers can check first with IsValidTableIndex.
    /// </summary>
    public static ushort[] GetTable(int pageSize)
    {
        switch (pageSize)
        {
            case 0: return Table0.asit();
            case 1: return Table1.asit();
            case 2: return Table2.asit();
        }
        return null;
    }

    /// <summary>
    /// Accepts exactly the indexes for which GetTable returns a table.
    /// </summary>
    public static bool IsValidTableIndex(int pageSize)
    {
        return (pageSize == 0 || pageSize == 1 || pageSize == 2);
    }

    /// <summary>
    /// Holds 86 values. Each one also appears in Table1, in the same relative order.
    /// </summary>
    static void BuildTable2()
    {
        Table2 = new CodePageTables();
        Table2.glyphIds = new ushort[86];
        Table2.glyphIds[0] = 1;
        Table2.glyphIds[1] = 231;
        Table2.glyphIds[2] = 232;
        Table2.glyphIds[3] = 235;
        Table2.glyphIds[4] = 236;
        Table2.glyphIds[5] = 237;
        Table2.glyphIds[6] = 238;
        Table2.glyphIds[7] = 13;
        Table2.glyphIds[8] = 14;
        Table2.glyphIds[9] = 15;
        Table2.glyphIds[10] = 99;
        Table2.glyphIds[11] = 239;
        Table2.glyphIds[12] = 240;
        Table2.glyphIds[13] = 241;
        Table2.glyphIds[14] = 242;
        Table2.glyphIds[15] = 243;
        Table2.glyphIds[16] = 244;
        Table2.glyphIds[17] = 245;
        Table2.glyphIds[18] = 246;
        Table2.glyphIds[19] = 247;
        Table2.glyphIds[20] = 248;
        Table2.glyphIds[21] = 27;
        Table2.glyphIds[22] = 28;
        Table2.glyphIds[23] = 249;
        Table2.glyphIds[24] = 250;
        Table2.glyphIds[25] = 251;
        Table2.glyphIds[26] = 253;
        Table2.glyphIds[27] = 254;
        Table2.glyphIds[28] = 255;
        Table2.glyphIds[29] = 256;
        Table2.glyphIds[30] = 257;
        Table2.glyphIds[31] = 258;
        Table2.glyphIds[32] = 259;
        Table2.glyphIds[33] = 260;
        Table2.glyphIds[34] = 261;
        Table2.glyphIds[35] = 262;
        Table2.glyphIds[36] = 263;
        Table2.glyphIds[37] = 264;
        Table2.glyphIds[38] = 265;
        Table2.glyphIds[39] = 266;
        Table2.glyphIds[40] = 109;
        Table2.glyphIds[41] = 110;
        Table2.glyphIds[42] = 267;
        Table2.glyphIds[43] = 268;
        Table2.glyphIds[44] = 269;
        Table2.glyphIds[45] = 270;
        Table2.glyphIds[46] = 272;
        Table2.glyphIds[47] = 300;
        Table2.glyphIds[48] = 301;
        Table2.glyphIds[49] = 302;
        Table2.glyphIds[50] = 305;
        Table2.glyphIds[51] = 314;
        Table2.glyphIds[52] = 315;
        Table2.glyphIds[53] = 158;
        Table2.glyphIds[54] = 155;
        Table2.glyphIds[55] = 163;
        Table2.glyphIds[56] = 320;
        Table2.glyphIds[57] = 321;
        Table2.glyphIds[58] = 322;
        Table2.glyphIds[59] = 323;
        Table2.glyphIds[60] = 324;
        Table2.glyphIds[61] = 325;
        Table2.glyphIds[62] = 326;
        Table2.glyphIds[63] = 150;
        Table2.glyphIds[64] = 164;
        Table2.glyphIds[65] = 169;
        Table2.glyphIds[66] = 327;
        Table2.glyphIds[67] = 328;
        Table2.glyphIds[68] = 329;
        Table2.glyphIds[69] = 330;
        Table2.glyphIds[70] = 331;
        Table2.glyphIds[71] = 332;
        Table2.glyphIds[72] = 333;
        Table2.glyphIds[73] = 334;
        Table2.glyphIds[74] = 335;
        Table2.glyphIds[75] = 336;
        Table2.glyphIds[76] = 337;
        Table2.glyphIds[77] = 338;
        Table2.glyphIds[78] = 339;
        Table2.glyphIds[79] = 340;
        Table2.glyphIds[80] = 341;
        Table2.glyphIds[81] = 342;
        Table2.glyphIds[82] = 343;
        Table2.glyphIds[83] = 344;
        Table2.glyphIds[84] = 345;
        Table2.glyphIds[85] = 346;
    }

    /// <summary>
    /// Holds 165 values; from index 113 on, the values rise by one each step, from 327 to 378.
    /// </summary>
    static void BuildTable1()
    {
        Table1 = new CodePageTables();
        Table1.glyphIds = new ushort[165];
        Table1.glyphIds[0] = 1;
        Table1.glyphIds[1] = 229;
        Table1.glyphIds[2] = 230;
        Table1.glyphIds[3] = 231;
        Table1.glyphIds[4] = 232;
        Table1.glyphIds[5] = 233;
        Table1.glyphIds[6] = 234;
        Table1.glyphIds[7] = 235;
        Table1.glyphIds[8] = 236;
        Table1.glyphIds[9] = 237;
        Table1.glyphIds[10] = 238;
        Table1.glyphIds[11] = 13;
        Table1.glyphIds[12] = 14;
        Table1.glyphIds[13] = 15;
        Table1.glyphIds[14] = 99;
        Table1.glyphIds[15] = 239;
        Table1.glyphIds[16] = 240;
        Table1.glyphIds[17] = 241;
        Table1.glyphIds[18] = 242;
        Table1.glyphIds[19] = 243;
        Table1.glyphIds[20] = 244;
        Table1.glyphIds[21] = 245;
        Table1.glyphIds[22] = 246;
        Table1.glyphIds[23] = 247;
        Table1.glyphIds[24] = 248;
        Table1.glyphIds[25] = 27;
        Table1.glyphIds[26] = 28;
        Table1.glyphIds[27] = 249;
        Table1.glyphIds[28] = 250;
        Table1.glyphIds[29] = 251;
        Table1.glyphIds[30] = 252;
        Table1.glyphIds[31] = 253;
        Table1.glyphIds[32] = 254;
        Table1.glyphIds[33] = 255;
        Table1.glyphIds[34] = 256;
        Table1.glyphIds[35] = 257;
        Table1.glyphIds[36] = 258;
        Table1.glyphIds[37] = 259;
        Table1.glyphIds[38] = 260;
        Table1.glyphIds[39] = 261;
        Table1.glyphIds[40] = 262;
        Table1.glyphIds[41] = 263;
        Table1.glyphIds[42] = 264;
        Table1.glyphIds[43] = 265;
        Table1.glyphIds[44] = 266;
        Table1.glyphIds[45] = 109;
        Table1.glyphIds[46] = 110;
        Table1.glyphIds[47] = 267;
        Table1.glyphIds[48] = 268;
        Table1.glyphIds[49] = 269;
        Table1.glyphIds[50] = 270;
        Table1.glyphIds[51] = 271;
        Table1.glyphIds[52] = 272;
        Table1.glyphIds[53] = 273;
        Table1.glyphIds[54] = 274;
        Table1.glyphIds[55] = 275;
        Table1.glyphIds[56] = 276;
        Table1.glyphIds[57] = 277;
        Table1.glyphIds[58] = 278;
        Table1.glyphIds[59] = 279;
        Table1.glyphIds[60] = 280;
        Table1.glyphIds[61] = 281;
        Table1.glyphIds[62] = 282;
        Table1.glyphIds[63] = 283;
        Table1.glyphIds[64] = 284;
        Table1.glyphIds[65] = 285;
        Table1.glyphIds[66] = 286;
        Table1.glyphIds[67] = 287;
        Table1.glyphIds[68] = 288;
        Table1.glyphIds[69] = 289;
        Table1.glyphIds[70] = 290;
        Table1.glyphIds[71] = 291;
        Table1.glyphIds[72] = 292;
        Table1.glyphIds[73] = 293;
        Table1.glyphIds[74] = 294;
        Table1.glyphIds[75] = 295;
        Table1.glyphIds[76] = 296;
        Table1.glyphIds[77] = 297;
        Table1.glyphIds[78] = 298;
        Table1.glyphIds[79] = 299;
        Table1.glyphIds[80] = 300;
        Table1.glyphIds[81] = 301;
        Table1.glyphIds[82] = 302;
        Table1.glyphIds[83] = 303;
        Table1.glyphIds[84] = 304;
        Table1.glyphIds[85] = 305;
        Table1.glyphIds[86] = 306;
        Table1.glyphIds[87] = 307;
        Table1.glyphIds[88] = 308;
        Table1.glyphIds[89] = 309;
        Table1.glyphIds[90] = 310;
        Table1.glyphIds[91] = 311;
        Table1.glyphIds[92] = 312;
        Table1.glyphIds[93] = 313;
        Table1.glyphIds[94] = 314;
        Table1.glyphIds[95] = 315;
        Table1.glyphIds[96] = 316;
        Table1.glyphIds[97] = 317;
        Table1.glyphIds[98] = 318;
        Table1.glyphIds[99] = 158;
        Table1.glyphIds[100] = 155;
        Table1.glyphIds[101] = 163;
        Table1.glyphIds[102] = 319;
        Table1.glyphIds[103] = 320;
        Table1.glyphIds[104] = 321;
        Table1.glyphIds[105] = 322;
        Table1.glyphIds[106] = 323;
        Table1.glyphIds[107] = 324;
        Table1.glyphIds[108] = 325;
        Table1.glyphIds[109] = 326;
        Table1.glyphIds[110] = 150;
        Table1.glyphIds[111] = 164;
        Table1.glyphIds[112] = 169;
        Table1.glyphIds[113] = 327;
        Table1.glyphIds[114] = 328;
        Table1.glyphIds[115] = 329;
        Table1.glyphIds[116] = 330;
        Table1.glyphIds[117] = 331;
        Table1.glyphIds[118] = 332;
        Table1.glyphIds[119] = 333;
        Table1.glyphIds[120] = 334;
        Table1.glyphIds[121] = 335;
        Table1.glyphIds[122] = 336;
        Table1.glyphIds[123] = 337;
        Table1.glyphIds[124] = 338;
        Table1.glyphIds[125] = 339;
        Table1.glyphIds[126] = 340;
        Table1.glyphIds[127] = 341;
        Table1.glyphIds[128] = 342;
        Table1.glyphIds[129] = 343;
        Table1.glyphIds[130] = 344;
        Table1.glyphIds[131] = 345;
        Table1.glyphIds[132] = 346;
        Table1.glyphIds[133] = 347;
        Table1.glyphIds[134] = 348;
        Table1.glyphIds[135] = 349;
        Table1.glyphIds[136] = 350;
        Table1.glyphIds[137] = 351;
        Table1.glyphIds[138] = 352;
        Table1.glyphIds[139] = 353;
        Table1.glyphIds[140] = 354;
        Table1.glyphIds[141] = 355;
        Table1.glyphIds[142] = 356;
        Table1.glyphIds[143] = 357;
        Table1.glyphIds[144] = 358;
        Table1.glyphIds[145] = 359;
        Table1.glyphIds[146] = 360;
        Table1.glyphIds[147] = 361;
        Table1.glyphIds[148] = 362;
        Table1.glyphIds[149] = 363;
        Table1.glyphIds[150] = 364;
        Table1.glyphIds[151] = 365;
        Table1.glyphIds[152] = 366;
        Table1.glyphIds[153] = 367;
        Table1.glyphIds[154] = 368;
        Table1.glyphIds[155] = 369;
        Table1.glyphIds[156] = 370;
        Table1.glyphIds[157] = 371;
        Table1.glyphIds[158] = 372;
        Table1.glyphIds[159] = 373;
        Table1.glyphIds[160] = 374;
        Table1.glyphIds[161] = 375;
        Table1.glyphIds[162] = 376;
        Table1.glyphIds[163] = 377;
        Table1.glyphIds[164] = 378;
    }

    /// <summary>
    /// Allocates 229 slots and fills indexes 0 through 227.
    /// </summary>
    static void BuildTable0()
    {
        Table0 = new CodePageTables();
        Table0.glyphIds = new ushort[229];
        // Each filled index i holds i + 1; for example, index 98 holds 99.
        Table0.glyphIds[0] = 1;
        Table0.glyphIds[1] = 2;
        Table0.glyphIds[2] = 3;
        Table0.glyphIds[3] = 4;
        Table0.glyphIds[4] = 5;
        Table0.glyphIds[5] = 6;
        Table0.glyphIds[6] = 7;
        Table0.glyphIds[7] = 8;
        Table0.glyphIds[8] = 9;
        Table0.glyphIds[9] = 10;
        Table0.glyphIds[10] = 11;
        Table0.glyphIds[11] = 12;
        Table0.glyphIds[12] = 13;
        Table0.glyphIds[13] = 14;
        Table0.glyphIds[14] = 15;
        Table0.glyphIds[15] = 16;
        Table0.glyphIds[16] = 17;
        Table0.glyphIds[17] = 18;
        Table0.glyphIds[18] = 19;
        Table0.glyphIds[19] = 20;
        Table0.glyphIds[20] = 21;
        Table0.glyphIds[21] = 22;
        Table0.glyphIds[22] = 23;
        Table0.glyphIds[23] = 24;
        Table0.glyphIds[24] = 25;
        Table0.glyphIds[25] = 26;
        Table0.glyphIds[26] = 27;
        Table0.glyphIds[27] = 28;
        Table0.glyphIds[28] = 29;
        Table0.glyphIds[29] = 30;
        Table0.glyphIds[30] = 31;
        Table0.glyphIds[31] = 32;
        Table0.glyphIds[32] = 33;
        Table0.glyphIds[33] = 34;
        Table0.glyphIds[34] = 35;
        Table0.glyphIds[35] = 36;
        Table0.glyphIds[36] = 37;
        Table0.glyphIds[37] = 38;
        Table0.glyphIds[38] = 39;
        Table0.glyphIds[39] = 40;
        Table0.glyphIds[40] = 41;
        Table0.glyphIds[41] = 42;
        Table0.glyphIds[42] = 43;
        Table0.glyphIds[43] = 44;
        Table0.glyphIds[44] = 45;
        Table0.glyphIds[45] = 46;
        Table0.glyphIds[46] = 47;
        Table0.glyphIds[47] = 48;
        Table0.glyphIds[48] = 49;
        Table0.glyphIds[49] = 50;
        Table0.glyphIds[50] = 51;
        Table0.glyphIds[51] = 52;
        Table0.glyphIds[52] = 53;
        Table0.glyphIds[53] = 54;
        Table0.glyphIds[54] = 55;
        Table0.glyphIds[55] = 56;
        Table0.glyphIds[56] = 57;
        Table0.glyphIds[57] = 58;
        Table0.glyphIds[58] = 59;
        Table0.glyphIds[59] = 60;
        Table0.glyphIds[60] = 61;
        Table0.glyphIds[61] = 62;
        Table0.glyphIds[62] = 63;
        Table0.glyphIds[63] = 64;
        Table0.glyphIds[64] = 65;
        Table0.glyphIds[65] = 66;
        Table0.glyphIds[66] = 67;
        Table0.glyphIds[67] = 68;
        Table0.glyphIds[68] = 69;
        Table0.glyphIds[69] = 70;
        Table0.glyphIds[70] = 71;
        Table0.glyphIds[71] = 72;
        Table0.glyphIds[72] = 73;
        Table0.glyphIds[73] = 74;
        Table0.glyphIds[74] = 75;
        Table0.glyphIds[75] = 76;
        Table0.glyphIds[76] = 77;
        Table0.glyphIds[77] = 78;
        Table0.glyphIds[78] = 79;
        Table0.glyphIds[79] = 80;
        Table0.glyphIds[80] = 81;
        Table0.glyphIds[81] = 82;
        Table0.glyphIds[82] = 83;
        Table0.glyphIds[83] = 84;
        Table0.glyphIds[84] = 85;
        Table0.glyphIds[85] = 86;
        Table0.glyphIds[86] = 87;
        Table0.glyphIds[87] = 88;
        Table0.glyphIds[88] = 89;
        Table0.glyphIds[89] = 90;
        Table0.glyphIds[90] = 91;
        Table0.glyphIds[91] = 92;
        Table0.glyphIds[92] = 93;
        Table0.glyphIds[93] = 94;
        Table0.glyphIds[94] = 95;
        Table0.glyphIds[95] = 96;
        Table0.glyphIds[96] = 97;
        Table0.glyphIds[97] = 98;
        Table0.glyphIds[98] = 99;
        Table0.glyphIds[99] = 100;
        Table0.glyphIds[100] = 101;
        Table0.glyphIds[101] = 102;
        Table0.glyphIds[102] = 103;
        Table0.glyphIds[103] = 104;
        Table0.glyphIds[104] = 105;
        Table0.glyphIds[105] = 106;
        Table0.glyphIds[106] = 107;
        Table0.glyphIds[107] = 108;
        Table0.glyphIds[108] = 109;
        Table0.glyphIds[109] = 110;
        Table0.glyphIds[110] = 111;
        Table0.glyphIds[111] = 112;
        Table0.glyphIds[112] = 113;
        Table0.glyphIds[113] = 114;
        Table0.glyphIds[114] = 115;
        Table0.glyphIds[115] = 116;
        Table0.glyphIds[116] = 117;
        Table0.glyphIds[117] = 118;
        Table0.glyphIds[118] = 119;
        Table0.glyphIds[119] = 120;
        Table0.glyphIds[120] = 121;
        Table0.glyphIds[121] = 122;
        Table0.glyphIds[122] = 123;
        Table0.glyphIds[123] = 124;
        Table0.glyphIds[124] = 125;
        Table0.glyphIds[125] = 126;
        Table0.glyphIds[126] = 127;
        Table0.glyphIds[127] = 128;
        Table0.glyphIds[128] = 129;
        Table0.glyphIds[129] = 130;
        Table0.glyphIds[130] = 131;
        Table0.glyphIds[131] = 132;
        Table0.glyphIds[132] = 133;
        Table0.glyphIds[133] = 134;
        Table0.glyphIds[134] = 135;
        Table0.glyphIds[135] = 136;
        Table0.glyphIds[136] = 137;
        Table0.glyphIds[137] = 138;
        Table0.glyphIds[138] = 139;
        Table0.glyphIds[139] = 140;
        Table0.glyphIds[140] = 141;
        Table0.glyphIds[141] = 142;
        Table0.glyphIds[142] = 143;
        Table0.glyphIds[143] = 144;
        Table0.glyphIds[144] = 145;
        Table0.glyphIds[145] = 146;
        Table0.glyphIds[146] = 147;
        Table0.glyphIds[147] = 148;
        Table0.glyphIds[148] = 149;
        Table0.glyphIds[149] = 150;
        Table0.glyphIds[150] = 151;
        Table0.glyphIds[151] = 152;
        Table0.glyphIds[152] = 153;
        Table0.glyphIds[153] = 154;
        Table0.glyphIds[154] = 155;
        Table0.glyphIds[155] = 156;
        Table0.glyphIds[156] = 157;
        Table0.glyphIds[157] = 158;
        Table0.glyphIds[158] = 159;
        Table0.glyphIds[159] = 160;
        Table0.glyphIds[160] = 161;
        Table0.glyphIds[161] = 162;
        Table0.glyphIds[162] = 163;
        Table0.glyphIds[163] = 164;
        Table0.glyphIds[164] = 165;
        Table0.glyphIds[165] = 166;
        Table0.glyphIds[166] = 167;
        Table0.glyphIds[167] = 168;
        Table0.glyphIds[168] = 169;
        Table0.glyphIds[169] = 170;
        Table0.glyphIds[170] = 171;
        Table0.glyphIds[171] = 172;
        Table0.glyphIds[172] = 173;
        Table0.glyphIds[173] = 174;
        Table0.glyphIds[174] = 175;
        Table0.glyphIds[175] = 176;
        Table0.glyphIds[176] = 177;
        Table0.glyphIds[177] = 178;
        Table0.glyphIds[178] = 179;
        Table0.glyphIds[179] = 180;
        Table0.glyphIds[180] = 181;
        Table0.glyphIds[181] = 182;
        Table0.glyphIds[182] = 183;
        Table0.glyphIds[183] = 184;
        Table0.glyphIds[184] = 185;
        Table0.glyphIds[185] = 186;
        Table0.glyphIds[186] = 187;
        Table0.glyphIds[187] = 188;
        Table0.glyphIds[188] = 189;
        Table0.glyphIds[189] = 190;
        Table0.glyphIds[190] = 191;
        Table0.glyphIds[191] = 192;
        Table0.glyphIds[192] = 193;
        Table0.glyphIds[193] = 194;
        Table0.glyphIds[194] = 195;
        Table0.glyphIds[195] = 196;
        Table0.glyphIds[196] = 197;
        Table0.glyphIds[197] = 198;
        Table0.glyphIds[198] = 199;
        Table0.glyphIds[199] = 200;
        Table0.glyphIds[200] = 201;
        Table0.glyphIds[201] = 202;
        Table0.glyphIds[202] = 203;
        Table0.glyphIds[203] = 204;
        Table0.glyphIds[204] = 205;
        Table0.glyphIds[205] = 206;
        Table0.glyphIds[206] = 207;
        Table0.glyphIds[207] = 208;
        Table0.glyphIds[208] = 209;
        Table0.glyphIds[209] = 210;
        Table0.glyphIds[210] = 211;
        Table0.glyphIds[211] = 212;
        Table0.glyphIds[212] = 213;
        Table0.glyphIds[213] = 214;
        Table0.glyphIds[214] = 215;
        Table0.glyphIds[215] = 216;
        Table0.glyphIds[216] = 217;
        Table0.glyphIds[217] = 218;
        Table0.glyphIds[218] = 219;
        Table0.glyphIds[219] = 220;
        Table0.glyphIds[220] = 221;
        Table0.glyphIds[221] = 222;
        Table0.glyphIds[222] = 223;
        Table0.glyphIds[223] = 224;
        Table0.glyphIds[224] = 225;
        Table0.glyphIds[225] = 226;
        Table0.glyphIds[226] = 227;
        Table0.glyphIds[227] = 228;
    }
}
