/*
 * Places source pages two per landscape sheet, pairing the first remaining page with the last
 * remaining one. Impose builds the new document in memory, and GetPageIndexes picks the pair for
 * each sheet. ImposeFile loads, imposes, saves and disposes in that order.
 */
using System;
using System.Drawing;

internal sealed class BookletImposer
{
    public static Document2 Impose(Document2 source, SizeF pageSize, bool alternate)
    {
        if (source == null)
        {
            throw new Exception(StringResolver.Decode(-75902752));
        }
        // Only an all-zero size is rejected; negative or partly zero sizes pass.
        if (pageSize == SizeF.Empty)
        {
            throw new Exception(StringResolver.Decode(-75902845));
        }
        Document2 result = new Document2();
        // Each half is pageSize.Height / 2 wide and pageSize.Width high, and the right half starts
        // at that width.
        SizeF halfSize = new SizeF(pageSize.Height / 2f, pageSize.Width);
        PointF leftOrigin = PointF.Empty;
        PointF rightOrigin = new PointF(halfSize.Width, 0);
        result.SetPageSize(Margins2.Zero());

        int pageCount = source.GetPageTree().Count;
        IItemCollection pages = source.GetPageTree();
        // Rounds up, so 5 pages need 3 sheets.
        int sheetCount = (pageCount / 2) + (pageCount % 2);

        bool swap = false;
        if (alternate)
        {
            // With alternate, every sheet swaps its halves when the sheet count is even.
            swap = (sheetCount & 1) == 0;
        }

        for (int sheet = 0; sheet < sheetCount; sheet++)
        {
            PdfPage2 page = result.AddPageWithOrientation(pageSize, LocalPageOrientation.Landscape);
            int[] indexes = GetPageIndexes(sheet, pageCount, alternate);
            // Example with 4 pages and alternate: sheet 0 gets [0,3] and places 3 left and 0
            // right. Sheet 1 gets [2,1] and places 1 left and 2 right.
            int index = alternate & swap ? 1 : 0;
            index = indexes[index];
            // A negative index leaves that half of the sheet empty.
            if (index >= 0)
            {
                ContentBlock block = pages[index].__nd31995c62ec709222ddb3d8f();
                page.__n4cec917d49e61c81cde69de9().__n3c28d4ef52a55f4aa04ac360(leftOrigin, halfSize, block);
            }
            index = !swap ? 1 : 0;
            index = indexes[index];
            if (index >= 0)
            {
                ContentBlock block = pages[index].__nd31995c62ec709222ddb3d8f();
                page.__n4cec917d49e61c81cde69de9().__n3c28d4ef52a55f4aa04ac360(rightOrigin, halfSize, block);
            }
        }

        return result;
    }

    public static Document2 Impose(Document2 source, SizeF pageSize)
    {
        return Impose(source, pageSize, false);
    }

    public static void ImposeFile(string sourcePath, string targetPath, SizeF pageSize, bool alternate)
    {
        if (sourcePath == null)
        {
            throw new Exception(StringResolver.Decode(-75902805));
        }
        if (sourcePath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75902788));
        }
        if (targetPath == null)
        {
            throw new Exception(StringResolver.Decode(-75902805));
        }
        if (targetPath == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75902788));
        }
        if (pageSize == SizeF.Empty)
        {
            throw new Exception(StringResolver.Decode(-75902788));
        }
        Document2 source = new Document2(sourcePath);
        try
        {
            Document2 result = Impose(source, pageSize, alternate);
            try
            {
                result.Save(targetPath);
            }
            finally
            {
                result.Dispose3();
            }
        }
        finally
        {
            source.Dispose3();
        }
    }

    public static void ImposeFile(string sourcePath, string targetPath, SizeF pageSize)
    {
        ImposeFile(sourcePath, targetPath, pageSize, false);
    }

    private static int[] GetPageIndexes(int sheet, int pageCount, bool alternate)
    {
        int[] indexes = new int[2];
        // Pairs each sheet with a page counted back from the end. For 4 pages that gives 3, then
        // 2. For 5 pages it gives 5, 4, then 3, and 5 equals pageCount, so it becomes -1, a blank.
        int opposite = pageCount - sheet - (pageCount + 1) % 2;
        if (opposite == pageCount)
        {
            opposite = -1;
        }
        // With alternate, odd sheets list the back page first.
        if (alternate && sheet % 2 > 0)
        {
            indexes[1] = sheet;
            indexes[0] = opposite;
        }
        else
        {
            indexes[0] = sheet;
            indexes[1] = opposite;
        }
        return indexes;
    }
}
