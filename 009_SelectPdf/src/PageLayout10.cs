/*
 * Lays out the pages of a PdfDocument3 two to a sheet in a new PdfDocument2. Each sheet is split
 * into equal left and right halves, and GetPagePair decides which source pages go on each half, in
 * plain or booklet order. CreateLayout and CreateLayoutWithOptions run the same loop and differ
 * only in how they prepare the page settings. CreateDefaultLayout and ExportLayoutSimple fix
 * booklet to false, and ExportLayout opens the source file by path first.
 */
using System;
using System.Drawing;

internal sealed class PageLayout10
{
    public static PdfDocument2 CreateDefaultLayout(PdfDocument3 document, SizeF sizeF)
    {
        return PageLayout10.CreateLayout(document, sizeF, false);
    }

    /// <summary>
    /// Rejects a null or empty path for either file and a size equal to SizeF.Empty; only exactly
    /// zero by zero counts as empty, so a size with one zero side passes.
    /// </summary>
    public static void ExportLayout(string sourceFile, string targetFile, SizeF sizeF, bool booklet)
    {
        if (sourceFile == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75592667));
        }
        if (sourceFile == string.Empty)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75592656), StringResolver.Decode(-75600608));
        }
        if (targetFile == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75592241));
        }
        if (targetFile == string.Empty)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75592230), StringResolver.Decode(-75600608));
        }
        if (sizeF == SizeF.Empty)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75592239), StringResolver.Decode(-75600608));
        }
        PdfDocument2 layout = PageLayout10.CreateLayout(new PdfDocument3(sourceFile), sizeF, booklet);
        // The target path goes to apns, and then apns is called again with no argument.
        layout.apns(targetFile);
        layout.apns();
    }
    public static void ExportLayoutSimple(string sourceFile, string targetFile, SizeF sizeF)
    {
        PageLayout10.ExportLayout(sourceFile, targetFile, sizeF, false);
    }
    public static PdfDocument2 CreateLayout(PdfDocument3 document, SizeF sizeF, bool booklet)
    {
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75592212));
        }
        if (sizeF == SizeF.Empty)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75592197), StringResolver.Decode(-75600608));
        }
        // Each half is half the sheet wide and full height; an 842 by 595 sheet gives halves of
        // 421 by 595, and the right half starts at x = 421.
        SizeF halfSize = new SizeF(sizeF.Width / 2f, sizeF.Height);
        PointF leftLocation = PointF.Empty;
        PointF rightLocation = new PointF(halfSize.Width, 0f);
        PdfDocument2 layout = new PdfDocument2();
        layout.GetPageSize().rvk().SetUniform(0f);
        int pageCount = document.GetPages().GetRootDepth();
        ItemCollection pages = document.GetPages();
        // Rounds up to whole sheets: 5 pages give 5 / 2 + 1 = 3 sheets and 4 pages give 2, while
        // zero pages give no sheets and an empty document.
        int sheetCount = pageCount / 2 + pageCount % 2;
        bool swapped = false;
        // In booklet mode with an even sheet count the halves swap, so pair[1] goes left and
        // pair[0] right; 4 pages then give sheet 0 the indexes 3 | 0 and sheet 1 the indexes 1 |
        // 2.
        if (booklet)
        {
            swapped = ((sheetCount & 1) == 0);
        }
        for (int sheet = 0; sheet < sheetCount; sheet++)
        {
            // The size, and Landscape for a sheet wider than tall, are applied to the page
            // settings on every pass before apqn is called for that sheet.
            layout.GetPageSize().rvg(sizeF);
            if (sizeF.Width > sizeF.Height)
            {
                layout.GetPageSize().rvg(Orientation.Landscape);
            }
            PdfPage4 page = layout.GetPdfaContext().apqn();
            int[] pair = PageLayout10.GetPagePair(sheet, pageCount, booklet);
            int side = (booklet & swapped) ? 1 : 0;
            int pageIndex = pair[side];
            // A negative index leaves that half blank; otherwise the source page becomes a form
            // through BuildDocumentNode and is drawn scaled into the half.
            if (pageIndex >= 0)
            {
                PdfPage3 form = pages[pageIndex].BuildDocumentNode();
                page.GetCurrentRecord().DrawFormCore(form, leftLocation, halfSize);
            }
            side = !swapped ? 1 : 0;
            pageIndex = pair[side];
            if (pageIndex >= 0)
            {
                PdfPage3 form = pages[pageIndex].BuildDocumentNode();
                page.GetCurrentRecord().DrawFormCore(form, rightLocation, halfSize);
            }
        }
        return layout;
    }
    public static PdfDocument2 CreateLayoutWithOptions(PdfDocument3 document, SizeF sizeF, bool booklet, Margins margins)
    {
        if (document == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75592202));
        }
        if (sizeF == SizeF.Empty)
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75592307), StringResolver.Decode(-75600608));
        }
        SizeF halfSize = new SizeF(sizeF.Width / 2f, sizeF.Height);
        PointF leftLocation = PointF.Empty;
        PointF rightLocation = new PointF(halfSize.Width, 0f);
        PdfDocument2 layout = new PdfDocument2();
        // The margins go to the page settings here instead of the SetUniform(0f) call, and this
        // variant never switches to Landscape.
        layout.GetPageSize().rvg(margins);
        int pageCount = document.GetPages().GetRootDepth();
        ItemCollection pages = document.GetPages();
        int sheetCount = pageCount / 2 + pageCount % 2;
        bool swapped = false;
        if (booklet)
        {
            swapped = ((sheetCount & 1) == 0);
        }
        for (int sheet = 0; sheet < sheetCount; sheet++)
        {
            layout.GetPageSize().rvg(sizeF);
            PdfPage4 page = layout.GetPdfaContext().apqn();
            int[] pair = PageLayout10.GetPagePair(sheet, pageCount, booklet);
            int side = (booklet & swapped) ? 1 : 0;
            int pageIndex = pair[side];
            if (pageIndex >= 0)
            {
                PdfPage3 form = pages[pageIndex].BuildDocumentNode();
                page.GetCurrentRecord().DrawFormCore(form, leftLocation, halfSize);
            }
            side = !swapped ? 1 : 0;
            pageIndex = pair[side];
            if (pageIndex >= 0)
            {
                PdfPage3 form = pages[pageIndex].BuildDocumentNode();
                page.GetCurrentRecord().DrawFormCore(form, rightLocation, halfSize);
            }
        }
        return layout;
    }

    /// <summary>
    /// Pairs a sheet with the page counted back from the end; with an odd count, sheet 0's partner
    /// would be pageCount itself and becomes -1. For 5 pages this gives (0, -1), (1, 4) and (2, 3),
    /// and for 4 pages (0, 3) and (1, 2).
    /// </summary>
    private static int[] GetPagePair(int sheet, int pageCount, bool booklet)
    {
        int[] pair = new int[2];
        int opposite = pageCount - sheet - (pageCount + 1) % 2;
        if (opposite == pageCount)
        {
            opposite = -1;
        }
        // Odd sheets in booklet mode put the back-counted page first, so with 4 pages sheet 1 gets
        // (2, 1).
        if (booklet && sheet % 2 > 0)
        {
            pair[1] = sheet;
            pair[0] = opposite;
        }
        else
        {
            pair[0] = sheet;
            pair[1] = opposite;
        }
        return pair;
    }
}
