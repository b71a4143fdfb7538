/*
 * Lays out a BindableGrid's rows on pages and draws them as it goes. PlaceAtPoint and
 * PlaceInRectangle, or the base measuring path, enter MeasureCore. It checks the column range,
 * sizes the columns once, then calls LayoutRows page by page until the rows run out, an event
 * handler stops it, or one-page mode ends it. LayoutRows draws any repeated header rows and then
 * data rows through LayoutRow, which measures cells with MeasureRow and paints them with DrawCell.
 * Cell text that overflows is kept in pendingTexts so the next page continues the same row, and
 * the other fields carry page, size and style position between these calls, so one instance cannot
 * lay out two tables at the same time. For built-in table styles, ApplyTableStyle rebuilds the
 * owner's outline style for each cell right before that cell is drawn.
 */
using System;
using System.Drawing;
using System.Linq;

/// <summary>
/// Measurer bound to one BindableGrid. Its layout state lives in the fields below. MeasureCore
/// resets most of them when it starts, but lastEncodedRow, canvas and, when the layout carries no
/// SizeInfo, the column range keep their values from an earlier call.
/// </summary>
internal sealed class TableLayout : ShapeMeasurerBase
{
    /// <summary>
    /// Cell texts of a row that did not fit on the previous page, already cut down to what is still
    /// undrawn. While this is non-null, GetRowTexts returns it instead of fetching a row, so the
    /// next page resumes the same row. LayoutRow clears it once a row completes, and LayoutRows
    /// parks it while header rows are drawn.
    /// </summary>
    private string[] pendingTexts;
    /// <summary>
    /// Layouts of the most recently measured row; CreateResult passes this array to the ItemGroup2
    /// result.
    /// </summary>
    private TextLayout3[] cellLayouts;
    /// <summary>
    /// Widths of the drawn columns from startColumn to endColumn, computed once per MeasureCore by
    /// ComputeColumnWidths and reused on every page; its length is the number of cells LayoutRow
    /// draws per row.
    /// </summary>
    private float[] columnWidths;
    /// <summary>
    /// Page being filled. When it is null, rows go onto canvas, and the page-height checks in
    /// LayoutRows, LayoutRow and MeasureRow are skipped.
    /// </summary>
    private PdfPage4 currentPage;
    /// <summary>
    /// Size that bounds row placement: the display size of currentPage, or the clip size of canvas
    /// when there is no page. Row bottoms and the outer border are compared against its height.
    /// </summary>
    private System.Drawing.SizeF pageSize;
    /// <summary>
    /// Canvas given to PlaceInRectangle; it is the drawing target and size source whenever
    /// currentPage is null.
    /// </summary>
    private PageCanvas canvas;
    /// <summary>
    /// Area available on the current page. MeasureCore fills a zero width from the page width; a
    /// zero height makes LayoutRows use the space down to the page bottom.
    /// </summary>
    private System.Drawing.RectangleF layoutBounds;
    /// <summary>
    /// Gap taken from the options' line width. LayoutRows adds it above every row and LayoutRow
    /// before every non-covered cell, and ComputeColumnWidths reserves one per column plus one.
    /// </summary>
    private float cellSpacing;
    /// <summary>
    /// Column spans for the row being laid out, as returned by the row-style event. An entry above
    /// 1 starts a merged cell; ApplyColumnSpans and GetColumnWidth set the entries it covers to -1,
    /// and those columns are not measured, spaced or drawn.
    /// </summary>
    private int[] columnSpans;
    /// <summary>
    /// Row that MeasureRow last pushed whole to the next page because a cell overflowed. A row is
    /// pushed only while it differs from this value, so on its next attempt that row is split
    /// across the break instead of being pushed again.
    /// </summary>
    private int lastSplitRow;
    /// <summary>
    /// First drawn column index, inclusive, read from the layout's SizeInfo.
    /// </summary>
    private int startColumn;
    /// <summary>
    /// Last drawn column index, inclusive; after reading SizeInfo a value of 0 is replaced by the
    /// grid's last column.
    /// </summary>
    private int endColumn;
    /// <summary>
    /// Row of the cell being styled, read by the style builders; LayoutRow sets it just before
    /// ApplyTableStyle. The column-name header row is -1.
    /// </summary>
    private int styleRow;
    /// <summary>
    /// Column of the cell being styled, counted from the first drawn cell of the row.
    /// </summary>
    private int styleColumn;
    /// <summary>
    /// Row whose texts last went through PageCanvas.EncodeText. MeasureRow encodes only when the
    /// row differs, so a continued row, whose pending texts were encoded on the earlier page, is
    /// not encoded twice. The column-name header sets this to -2 so that header row -1 is encoded.
    /// </summary>
    private int lastEncodedRow = -1;

    /// <summary>
    /// Hands the grid to the base class; GetOwner reads it back from Source().
    /// </summary>
    internal TableLayout(BindableGrid grid) : base(grid)
    {
    }

    /// <summary>
    /// Grid being drawn; the as cast yields null if Source() holds some other object.
    /// </summary>
    public BindableGrid GetOwner()
    {
        return this.Source() as BindableGrid;
    }

    /// <summary>
    /// Lays out the table from a point. The empty size makes MeasureCore take the width from the
    /// point to the right edge of the page or canvas, and makes LayoutRows take the height down to
    /// the page bottom when a page is present.
    /// </summary>
    public void PlaceAtPoint(PageCanvas target, System.Drawing.PointF location)
    {
        System.Drawing.RectangleF bounds = new System.Drawing.RectangleF(location, System.Drawing.SizeF.Empty);
        this.PlaceInRectangle(target, bounds);
    }

    /// <summary>
    /// Lays out and draws the table straight onto target inside bounds; a null target throws before
    /// any state is changed.
    /// </summary>
    public void PlaceInRectangle(PageCanvas target, System.Drawing.RectangleF bounds)
    {
        if (target == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75931258));
        }
        // A negative clip height shifts the start Y by that height, moving the rectangle up by its
        // magnitude; e.g. a clip height of -792 and Y 10 give Y -782.
        System.Drawing.SizeF clipSize = target.GetClipSize();
        if (clipSize.Height < 0f)
        {
            clipSize = target.GetClipSize();
            bounds.Y = bounds.Y + clipSize.Height;
        }
        // The canvas is stored before MeasureCore runs because MeasureCore falls back to it for
        // size and drawing when the layout carries no page.
        ElementLayout layout = new ElementLayout();
        layout.SetBounds(bounds);
        this.canvas = target;
        this.MeasureCore(layout);
    }

    /// <summary>
    /// Lays the table out over as many pages as needed. Returns the last page, the area used on it,
    /// the next undrawn row and the last row's cell layouts. Throws when the column range is
    /// reversed or outside the grid, when the start X lies beyond the page width, or when
    /// LayoutRows meets a row it cannot place.
    /// </summary>
    protected override PlacedItem MeasureCore(ElementLayout layout)
    {
        if (layout == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75931235));
        }
        // The column range comes from the layout's descriptor; without one, the range already held
        // in startColumn and endColumn is used.
        SizeInfo sizeInfo = this.ToSizeInfo(layout.GetTransform());
        if (sizeInfo != null)
        {
            this.startColumn = sizeInfo.abjm();
            this.endColumn = sizeInfo.abjn();
        }
        // An end column of 0 means through the last column; with 5 columns it becomes 4, and with
        // a start of 2 the range becomes 2 to 4.
        if (this.endColumn == 0)
        {
            this.endColumn = this.GetOwner().GetColumns().GetCount() - 1;
        }
        // A reversed range is rejected before the bounds check.
        if (this.endColumn < this.startColumn)
        {
            throw new InvalidCountException(StringResolver.Decode(-75931224));
        }
        int columnCount = this.GetOwner().GetColumns().GetCount();
        // Both ends must be valid column indexes; e.g. with 5 columns, start 1 and end 5 fail
        // because 5 is not below 5.
        if (this.startColumn < 0 || (this.startColumn >= columnCount || this.endColumn >= columnCount || this.endColumn - this.startColumn > columnCount))
        {
            throw new InvalidCountException(StringResolver.Decode(-75931312));
        }
        // Per-call state is cleared so an earlier layout's overflow text, split row or cell
        // layouts do not carry into this one.
        this.lastSplitRow = 0;
        this.pendingTexts = null;
        this.cellLayouts = null;
        this.currentPage = layout.GetPaint();
        // Without a page the canvas clip size bounds the layout; canvas is set only by
        // PlaceInRectangle.
        this.pageSize = this.currentPage != null ? this.currentPage.GetDisplaySize() : this.canvas.GetClipSize();
        this.layoutBounds = layout.GetBounds();
        ItemGroup2 result = null;
        TableLayout.LayoutResult layoutResult = null;
        // A zero or negative width means up to the right edge: a page width of 612 and X of 36
        // give 576. An X beyond the page width would leave a negative width, so it throws.
        if (this.layoutBounds.Width <= 0f)
        {
            float width = this.pageSize.Width - this.layoutBounds.X;
            if (width < 0f)
            {
                throw new InvalidCountException(StringResolver.Decode(-75931362));
            }
            this.layoutBounds.Width = width;
        }
        // The filled-in width is written back to the layout before column widths are computed from
        // it.
        layout.SetBounds(this.layoutBounds);
        RenderSettings settings = this.GetOwner().GetOptions();
        // Spacing between rows and cells, cached for LayoutRows, LayoutRow and MeasureRow.
        this.cellSpacing = settings.GetLineWidth();
        // In OptionSet.Rows mode the first GetImageQuality() data rows form the header, so data
        // starts right after them; e.g. 2 header rows make row 2 the first data row. Otherwise
        // data starts at row 0.
        int row = settings.GetOptions() == OptionSet.Rows ? settings.GetImageQuality() : 0;
        // Column widths come from the first page's bounds and are reused on every later page.
        this.columnWidths = this.ComputeColumnWidths(layout.GetBounds());
        bool firstPage = true;
        // One pass per page. The row-starting event may stop the layout or move this page's bounds
        // and first row; otherwise LayoutRows fills the page, and the rows-laid-out event may stop
        // further pages.
        while (true)
        {
            bool stop = this.RaiseRowStarting(this.currentPage, ref this.layoutBounds, ref row);
            if (!stop)
            {
                layoutResult = this.LayoutRows(row, layout, firstPage);
                ValueRange range = this.RaiseRowsLaidOut(layoutResult);
                stop = range != null && range.IsHandled;
            }
            // Stops when a handler asked to, or when LayoutRows reported the end, which includes
            // one-page mode. If the first row-starting event stops, layoutResult is still null and
            // CreateResult builds an empty result.
            if (stop || layoutResult.endOfPage)
            {
                result = this.CreateResult(layoutResult);
                break;
            }
            // Moves on to the next page; its size replaces pageSize, and a null page switches to
            // the canvas clip size.
            this.currentPage = this.NextSibling(this.currentPage);
            this.pageSize = this.currentPage != null ? this.currentPage.GetDisplaySize() : this.canvas.GetClipSize();
            firstPage = false;
            // The next page resumes at the row this page stopped at, including a row split across
            // the break.
            row = layoutResult.nextRow;
            // Bounds for continuation pages come from the base class; when they have no height,
            // the continuation starts at the top edge, Y 0.
            this.layoutBounds = this.GetBounds(layout);
            if (this.layoutBounds.Height == 0f)
            {
                this.layoutBounds.Y = 0f;
            }
        }
        return result;
    }

    /// <summary>
    /// Returns the descriptor as a SizeInfo, wrapping any other descriptor type; null stays null,
    /// so MeasureCore keeps the current column range.
    /// </summary>
    private SizeInfo ToSizeInfo(ImageDescriptor descriptor)
    {
        SizeInfo sizeInfo = descriptor as SizeInfo;
        if (descriptor != null && sizeInfo == null)
        {
            sizeInfo = new SizeInfo(descriptor);
        }
        return sizeInfo;
    }

    /// <summary>
    /// Builds the outward result. Without a layout result it reports the current page, empty bounds
    /// and row 0, the default nextRow of a fresh LayoutResult. The cellLayouts array itself is
    /// passed, so it holds the last measured row.
    /// </summary>
    private ItemGroup2 CreateResult(TableLayout.LayoutResult result)
    {
        PdfPage4 page = result != null ? result.container : this.currentPage;
        System.Drawing.RectangleF bounds = result != null ? result.bounds : System.Drawing.RectangleF.Empty;
        if (result == null)
        {
            result = new TableLayout.LayoutResult();
        }
        return new ItemGroup2(page, bounds, result.nextRow, this.cellLayouts);
    }

    /// <summary>
    /// Draws as many rows as fit on the current page, starting at startRow and preceded by header
    /// rows when this page needs them. Returns the page, the area used from the top of layoutBounds
    /// down to the last row plus spacing and border, the first and next rows, and whether the table
    /// ended. Throws when a row cannot be placed at all.
    /// </summary>
    private TableLayout.LayoutResult LayoutRows(int startRow, ElementLayout layout, bool firstPage)
    {
        int row = startRow;
        System.Drawing.RectangleF area = this.layoutBounds;
        // Zero height means down to the page bottom; e.g. page height 792 and Y 100 give 692. On a
        // bare canvas the height stays 0.
        if (area.Height == 0f)
        {
            if (this.currentPage != null)
            {
                area.Height = this.pageSize.Height - area.Y;
            }
        }
        // The original area is kept for the result bounds and for the split-row spacing test.
        System.Drawing.RectangleF startArea = area;
        RenderSettings settings = this.GetOwner().GetOptions();
        // With an outer table border the working area is inset by it: half a border per side in
        // Overlap mode, a full border per side in Inside mode.
        Pen2 border = settings.GetTransform();
        if (border != null)
        {
            area = DeflateByBorder(area, border, settings.GetBlendMode());
        }
        // Each row and each cell adds cellSpacing before itself, so one spacing is reserved here
        // for the gap after the last row and after the last cell.
        area.Height -= this.cellSpacing;
        area.Width -= this.cellSpacing;
        float rowHeight = 0f;
        TableLayout.LayoutResult result = new TableLayout.LayoutResult();
        bool nothingFits = false;
        // Header rows are drawn when GetFlattened() is set: on the first page always, and on later
        // pages only when GetCompressed() is also set.
        bool header = settings.GetFlattened() && (firstPage || settings.GetCompressed());
        // Outside Rows mode the header row is built from the data column names; in Rows mode the
        // first headerRows data rows serve as the header.
        bool columnNames = !(settings.GetOptions() == OptionSet.Rows);
        int headerRows = settings.GetImageQuality();
        // In Rows mode the header is redrawn by starting again at row 0; with no header rows
        // configured there is nothing to repeat, so the header is turned off.
        if (header && !columnNames)
        {
            if (headerRows > 0)
            {
                row = 0;
            }
            else
            {
                header = false;
            }
        }
        // Overflow text of a split data row is parked while header rows are drawn, because
        // GetRowTexts would otherwise return it for the header; it is restored once the header
        // ends.
        string[] savedTexts = this.pendingTexts;
        if (header)
        {
            this.pendingTexts = null;
        }
        // Draws onto the canvas from the page's hyf(), or onto the stored canvas when there is no
        // page.
        PageCanvas target = this.currentPage != null ? this.currentPage.hyf() : this.canvas;
        while (true)
        {
            string[] texts = null;
            bool done;
            // Column-name header row. For a source that is not enumerable it is numbered -1, and
            // lastEncodedRow is set to -2 so MeasureRow still encodes it.
            if (header & columnNames)
            {
                if (!this.GetOwner().isEnumerable)
                {
                    row = -1;
                    this.lastEncodedRow = -2;
                }
                texts = this.GetOwner().GetDataColumnNames();
                // No column names: skip the header, go back to the data row, restore the parked
                // overflow text and run the loop again for data.
                if (texts == null)
                {
                    header = false;
                    row = startRow;
                    this.pendingTexts = savedTexts;
                    continue;
                }
                // Names are cut to the drawn column range the same way data rows are.
                texts = this.SliceColumns(texts);
            }
            else
            {
                // Data row, or a Rows-mode header row; parked overflow text takes precedence over
                // fetching the row from the grid.
                texts = this.GetRowTexts(row, layout);
            }
            // Null texts mean there are no more rows, which ends the table on this page.
            done = texts == null;
            if (texts != null)
            {
                // Gap above this row.
                area.Y += this.cellSpacing;
                area.Height -= this.cellSpacing;
                // LayoutRow measures and draws the row, advances row once the row completes, and
                // returns true when the row continues on the next page because text is left over
                // or it does not fit.
                bool split = this.LayoutRow(layout, ref row, texts, area, out rowHeight, header, out done);
                // A completed row moves the cursor down by its height. A split row does not; in
                // the cases tested here the gap added above it is taken back as well, so the page
                // ends after the previous row.
                if (!split)
                {
                    area.Y += rowHeight;
                    area.Height -= rowHeight;
                }
                else if (area.Height < rowHeight || area.Y + this.cellSpacing < startArea.Height)
                {
                    area.Y -= this.cellSpacing;
                    area.Height += this.cellSpacing;
                }
                // A split, a requested page break or an unplaceable row ends the page.
                done |= split;
                // A row is unplaceable when it got no height while being this page's first row or
                // a header row; the method throws for it further down. Operator precedence groups
                // this as rowHeight <= 0 && ((startRow == row) | header).
                nothingFits |= rowHeight <= 0f && startRow == row | header;
                done |= nothingFits;
            }
            else
            {
                // All rows are drawn; MeasureCore stops after this page.
                result.endOfPage = true;
            }
            // Closes the page: works out the used area, fills the result and strokes the outer
            // border.
            if (done)
            {
                // The gap below the last row counts only if some row actually got height.
                if (rowHeight > 0f)
                {
                    area.Y += this.cellSpacing;
                }
                // The bottom border width is counted into the used height.
                if (border != null)
                {
                    area.Y += border.DashScale;
                }
                // If the page ends while header rows are being drawn, the next page starts again
                // at startRow.
                if (header)
                {
                    row = startRow;
                }
                result.container = this.currentPage;
                result.startRow = startRow;
                result.nextRow = row;
                // The result height runs from the original top to the cursor; e.g. top 100 and
                // cursor 400 give 300.
                result.bounds = startArea;
                result.bounds.Height = area.Y - startArea.Y;
                // The border rectangle follows the used area. In Overlap mode half a border is
                // first trimmed from its height, then it is inset by half a border on each side.
                System.Drawing.RectangleF borderArea = result.bounds;
                if (border != null)
                {
                    if (settings.GetBlendMode() == BlendMode2.Overlap)
                    {
                        borderArea.Height -= border.DashScale / 2f;
                    }
                    borderArea = DeflateByBorder(borderArea, border, BlendMode2.Overlap);
                }
                // The loop ends without stroking when there is no border or when the border
                // rectangle's bottom is not above pageSize.Height.
                if (border == null || !(borderArea.Bottom < this.pageSize.Height))
                {
                    break;
                }
                // Border alpha 0-255 is scaled to 0-1 (128 gives about 0.50) and applied inside a
                // pushed state, so it does not affect later drawing.
                float alpha = border.Color.GetAlphaByte() / 255f;
                target.PushState();
                target.WriteFontSize(alpha);
                target.StrokeRectangle(border, borderArea);
                target.PopState();
                break;
            }
            // After a header row: in Rows mode the loop continues until row reaches headerRows.
            // Then data begins, back at startRow for a source that is not enumerable, and the
            // parked overflow text is restored.
            if (header)
            {
                if (!columnNames)
                {
                    if (row < headerRows)
                    {
                        continue;
                    }
                }
                header = false;
                if (!this.GetOwner().isEnumerable)
                {
                    row = startRow;
                }
                this.pendingTexts = savedTexts;
            }
        }
        // Without a transform the layout counts as one page, so endOfPage makes MeasureCore stop
        // after this page whatever rows remain.
        bool onePage = layout.GetTransform() != null ? layout.GetTransform().GetPrimaryLayer() == PageMode.OnePage : true;
        result.endOfPage |= onePage;
        // If the cursor is still at the layout's top while header is set, the header flag is
        // cleared before the final check.
        if (layout.GetBounds().Y == area.Y & header)
        {
            header = false;
        }
        // Throws when a row could not be placed, or when the loop ended inside the header while
        // overflow text is pending.
        if (nothingFits || this.pendingTexts != null & header)
        {
            throw new InvalidCountException(StringResolver.Decode(-75948342));
        }
        return result;
    }

    /// <summary>
    /// Cuts a full row of column texts down to startColumn through endColumn; e.g. start 1 and end
    /// 3 copy three entries from index 1. When both are 0 the array is returned as is, and null
    /// stays null.
    /// </summary>
    private string[] SliceColumns(string[] pdfElement)
    {
        string[] pdfTable = pdfElement;
        if (pdfElement != null)
        {
            if (this.endColumn != 0 || this.startColumn != 0)
            {
                int i = this.endColumn - this.startColumn + 1;
                pdfTable = new string[i];
                Array.Copy(pdfElement, this.startColumn, pdfTable, 0, i);
            }
        }
        return (pdfTable);
    }

    /// <summary>
    /// Insets a rectangle by a pen's width. Overlap puts half the width on each side, so a 2-point
    /// pen moves X and Y by 1 and shrinks width and height by 2. Inside puts the full width on each
    /// side, so the same pen moves X and Y by 2 and shrinks them by 4. A null pen leaves the
    /// rectangle unchanged; any other mode throws.
    /// </summary>
    private static System.Drawing.RectangleF DeflateByBorder(System.Drawing.RectangleF pdfElement, Pen2 pdfTable, BlendMode2 sTable)
    {
        if (pdfTable != null)
        {
            float margin = pdfTable.DashScale;
            if (sTable == BlendMode2.Overlap)
            {
                float marginFit = margin / 2f;
                pdfElement.X += marginFit;
                pdfElement.Y += marginFit;
                pdfElement.Width -= margin;
                pdfElement.Height -= margin;
            }
            else if (sTable == BlendMode2.Inside)
            {
                float marginFit = margin * 2f;
                pdfElement.X += margin;
                pdfElement.Y += margin;
                pdfElement.Width -= marginFit;
                pdfElement.Height -= marginFit;
            }
            else
            {
                throw new ArgumentException(StringResolver.Decode(-75948408));
            }
        }
        return (pdfElement);
    }

    /// <summary>
    /// Returns a bold copy of a font. A StandardFontMetrics is copied at its base size; any other
    /// value is taken as a PdfFont2 and rebuilt from a System.Drawing.Font whose family name is
    /// GetText(), keeping its Unicode mode.
    /// </summary>
    private MeasuredText ToBold(MeasuredText pdfElement)
    {
        MeasuredText pdfTable;
        if (pdfElement is StandardFontMetrics)
        {
            pdfTable = new StandardFontMetrics(pdfElement as StandardFontMetrics, pdfElement.GetBaseSize(), FontStyle2.Bold);
        }
        else
        {
            PdfFont2 pdfFont = pdfElement as PdfFont2;
            pdfTable = new PdfFont2(new System.Drawing.Font(pdfElement.GetText(), pdfElement.GetBaseSize(), System.Drawing.FontStyle.Bold), pdfFont.IsUnicodeMode());
        }
        return pdfTable;
    }

    /// <summary>
    /// Regular-weight counterpart of ToBold, built in the same two ways.
    /// </summary>
    private MeasuredText ToRegular(MeasuredText sBorder)
    {
        MeasuredText sBorderClone;
        if (sBorder is StandardFontMetrics)
        {
            sBorderClone = new StandardFontMetrics(sBorder as StandardFontMetrics, sBorder.GetBaseSize(), FontStyle2.Regular);
        }
        else
        {
            PdfFont2 pdfFont = sBorder as PdfFont2;
            sBorderClone = new PdfFont2(new System.Drawing.Font(sBorder.GetText(), sBorder.GetBaseSize(), System.Drawing.FontStyle.Regular), pdfFont.IsUnicodeMode());
        }
        return (sBorderClone);
    }

    /// <summary>
    /// Italic counterpart of ToBold, built in the same two ways.
    /// </summary>
    private MeasuredText ToItalic(MeasuredText pdfElement)
    {
        MeasuredText pdfTable;
        if (pdfElement is StandardFontMetrics)
        {
            pdfTable = new StandardFontMetrics(pdfElement as StandardFontMetrics, pdfElement.GetBaseSize(), FontStyle2.Italic);
        }
        else
        {
            PdfFont2 pdfFont = pdfElement as PdfFont2;
            pdfTable = new PdfFont2(new System.Drawing.Font(pdfElement.GetText(), pdfElement.GetBaseSize(), System.Drawing.FontStyle.Italic), pdfFont.IsUnicodeMode());
        }
        return pdfTable;
    }

    /// <summary>
    /// Measures and draws one row at area.Y. Returns true when the row must continue on another
    /// page: text is left after drawing, the row is taller than the space below, or measuring gave
    /// no height. row advances by one only when the row completes; rowHeight gets the drawn height
    /// and pageBreak the page-break event's answer.
    /// </summary>
    private bool LayoutRow(ElementLayout layout, ref int row, string[] texts, System.Drawing.RectangleF area, out float rowHeight, bool header, out bool pageBreak)
    {
        int columnCount = this.columnWidths.Length;
        TextLayout3[] layouts = null;
        bool isHeaderStyle;
        // Style chosen by header flag and row parity; isHeaderStyle says whether the header style
        // was really used.
        ComponentHost style = this.GetRowStyle(row, header, out isHeaderStyle);
        // The row-style event may hide the row, request a page break, merge columns, swap the
        // style or set a minimum height.
        ItemStyleArgs args = this.RaiseRowStyle(row, style);
        bool hidden = false;
        // Spans apply to one row only, so they are cleared before the event can supply new ones.
        this.columnSpans = null;
        rowHeight = 0f;
        if (args != null)
        {
            // A selected row forces a break before measuring; the row is not drawn here and
            // continues on the next page.
            pageBreak = args.GetIsSelected();
            hidden = args.GetIsHidden();
            this.columnSpans = args.GetIndices();
            style = args.GetStyle();
            // Normalizes the spans so covered columns read -1 before measuring.
            this.ApplyColumnSpans();
            // The event's scale acts as a minimum row height.
            rowHeight = Math.Max(args.GetScale(), rowHeight);
        }
        else
        {
            pageBreak = false;
        }
        // The measured height beats the event minimum only when positive; zero from MeasureRow,
        // meaning the row was pushed to the next page, stays zero.
        if (!pageBreak)
        {
            float measured = this.MeasureRow(layout, row, texts, area, out layouts, style);
            if (measured > 0f)
            {
                rowHeight = Math.Max(measured, rowHeight);
            }
            else
            {
                rowHeight = measured;
            }
            this.cellLayouts = layouts;
        }
        // No height or a forced break: nothing is drawn. The row continues on the next page when
        // cells still hold text, which is always the case when measuring was skipped, or when the
        // cursor is at or below the page bottom.
        if (rowHeight <= 0f | pageBreak)
        {
            return this.HasRemainingText(layouts) | this.pageSize.Height - area.Y <= 0f;
        }
        // On a page, a row that would cross the bottom is left whole for the next page; e.g. Y 700
        // plus height 120 passes 792.
        area.Height = rowHeight;
        if (area.Y + area.Height > this.pageSize.Height && this.currentPage != null)
        {
            return true;
        }
        bool hasText = false;
        // The cell rectangle starts at the area's left edge and moves right cell by cell.
        System.Drawing.RectangleF cellArea = area;
        PageCanvas target = this.currentPage != null ? this.currentPage.hyf() : this.canvas;
        if (!hidden)
        {
            for (int column = 0; column < columnCount; column++)
            {
                // A merged cell gets the combined width of the columns it covers.
                cellArea.Width = this.GetColumnWidth(column);
                // Covered columns get no spacing, no cell events and no X advance.
                bool spanned = this.columnSpans != null && this.columnSpans[column] < 0;
                string text = texts[column];
                bool handled = false;
                // The cell-drawing event is raised only for cells with laid-out text; a handler
                // that sets Enabled takes over drawing that cell.
                if (!spanned)
                {
                    cellArea.X += this.cellSpacing;
                    if (!layouts[column].IsEmpty())
                    {
                        ToggleState state = this.RaiseCellDrawing(target, row, column, cellArea, text);
                        if (state != null)
                        {
                            handled = state.Enabled;
                        }
                    }
                }
                TextLayout3 cellLayout = layouts[column];
                if (!handled && !cellLayout.IsEmpty())
                {
                    // locked makes DrawCell use the style's paragraph format instead of the
                    // column's. It comes from the row event, and header cells set it when the
                    // header style has a formatter or the column has no format of its own.
                    bool locked = false;
                    if (args != null)
                    {
                        locked = args.GetIsLocked();
                    }
                    if (header & isHeaderStyle && this.GetOwner().GetColumns()[column] != null)
                    {
                        if (this.GetOwner().GetOptions().GetWatermark() != null && this.GetOwner().GetOptions().GetWatermark().GetFormatter() != null || this.GetOwner().GetColumns()[column].GetFormat() == null)
                        {
                            locked = true;
                        }
                    }
                    // With a built-in style other than TableGrid the style is rebuilt for this
                    // exact cell, replacing any style from the event; ApplyTableStyle stores the
                    // new style as the options' outline, which is read back here.
                    if (this.GetOwner().styleAssigned && this.GetOwner().style != CellStyle.TableGrid)
                    {
                        this.styleRow = row;
                        this.styleColumn = column;
                        this.ApplyTableStyle(this.GetOwner().style);
                        style = this.GetOwner().GetOptions().GetOutline();
                    }
                    // DrawCell returns the layout, whose remaining text is what did not fit in the
                    // cell.
                    cellLayout = this.DrawCell(cellLayout, cellArea, row, column, style, locked);
                    // After a header cell is drawn in a styled table with showBorder, the style's
                    // font flips between regular and bold; any other font style is left as it is.
                    if (this.GetOwner().styleAssigned)
                    {
                        if (header && this.GetOwner().showBorder)
                        {
                            if (style.GetTransport().GetFont() == FontStyle2.Regular)
                            {
                                style.SetTransport(this.ToBold(style.GetTransport()));
                            }
                            else if (style.GetTransport().GetFont() == FontStyle2.Bold)
                            {
                                style.SetTransport(this.ToRegular(style.GetTransport()));
                            }
                        }
                    }
                }
                // The cell-drawn event follows every non-covered cell, even when the drawing
                // handler took over.
                if (!spanned)
                {
                    this.RaiseCellDrawn(target, row, column, cellArea, text);
                }
                // What is left of each cell is written back into texts, so a continued row draws
                // only the rest; an empty rest means the cell finished.
                string remaining = cellLayout.GetText();
                if (remaining != null && remaining != string.Empty)
                {
                    hasText = true;
                }
                texts[column] = remaining;
                if (!spanned)
                {
                    cellArea.X += cellArea.Width;
                }
            }
        }
        else
        {
            rowHeight = 0f;
        }
        // Complete row: drop the parked texts and move to the next row. Split data row: keep its
        // leftovers for the next page. Header rows are not parked, because the header is drawn
        // from scratch.
        if (!hasText)
        {
            this.pendingTexts = null;
            row = row + 1;
        }
        else if (!header)
        {
            this.pendingTexts = texts;
        }
        // The page-break event sees the next row if this one completed, or the same row if not; a
        // handled event ends the page after this row.
        pageBreak = this.RaisePageBreak(row, !hasText, area);
        return hasText;
    }

    /// <summary>
    /// Draws the cell's four edges with separate pens from the style's brush set: the left edge
    /// uses the back brush, the right edge the fore brush, the top edge the line brush and the
    /// bottom edge the grid brush. Each line gets a square start cap and its own pushed alpha
    /// state.
    /// </summary>
    private void DrawCellBorders(System.Drawing.RectangleF area, PageCanvas target, ComponentHost style)
    {
        System.Drawing.PointF start = new System.Drawing.PointF(area.X, area.Y + area.Height);
        System.Drawing.PointF end = area.Location;
        Pen2 pen = style.GetCache().GetBackBrush();
        // A read-only pen is replaced by a new pen of the same color and width, so its StartCap
        // can be set.
        if (pen.IsReadOnly)
        {
            pen = new Pen2(style.GetCache().GetBackBrush().Color, style.GetCache().GetBackBrush().DashScale);
        }
        pen.StartCap = LineCapKind.Square;
        this.PushAlpha(ref target, pen);
        target.DrawLine(pen, start, end);
        target.PopState();

        start = new System.Drawing.PointF(area.X + area.Width, area.Y);
        end = new System.Drawing.PointF(area.X + area.Width, area.Y + area.Height);
        pen = style.GetCache().GetForeBrush();
        System.Drawing.SizeF clipSize = target.GetClipSize();
        // The right edge is pulled inside the clip by half its pen width when the cell reaches
        // past it; e.g. clip width 600 and a 2-point pen put the line at x 599.
        if (area.X + area.Width > clipSize.Width - pen.DashScale / 2f)
        {
            start = new System.Drawing.PointF(clipSize.Width - pen.DashScale / 2f, area.Y);
            end = new System.Drawing.PointF(clipSize.Width - pen.DashScale / 2f, area.Y + area.Height);
        }
        if (pen.IsReadOnly)
        {
            pen = new Pen2(style.GetCache().GetForeBrush().Color, style.GetCache().GetForeBrush().DashScale);
        }
        pen.StartCap = LineCapKind.Square;
        this.PushAlpha(ref target, pen);
        target.DrawLine(pen, start, end);
        target.PopState();

        start = area.Location;
        end = new System.Drawing.PointF(area.X + area.Width, area.Y);
        pen = style.GetCache().GetLineBrush();
        if (pen.IsReadOnly)
        {
            pen = new Pen2(style.GetCache().GetLineBrush().Color, style.GetCache().GetLineBrush().DashScale);
        }
        pen.StartCap = LineCapKind.Square;
        this.PushAlpha(ref target, pen);
        target.DrawLine(pen, start, end);
        target.PopState();

        start = new System.Drawing.PointF(area.X + area.Width, area.Y + area.Height);
        end = new System.Drawing.PointF(area.X, area.Y + area.Height);
        pen = style.GetCache().GetGridBrush();
        clipSize = target.GetClipSize();
        // The bottom edge is pulled inside the clip height in the same way.
        if (area.Y + area.Height > clipSize.Height - pen.DashScale / 2f)
        {
            start = new System.Drawing.PointF(area.X + area.Width, clipSize.Height - pen.DashScale / 2f);
            end = new System.Drawing.PointF(area.X, clipSize.Height - pen.DashScale / 2f);
        }
        if (pen.IsReadOnly)
        {
            pen = new Pen2(style.GetCache().GetGridBrush().Color, style.GetCache().GetGridBrush().DashScale);
        }
        pen.StartCap = LineCapKind.Square;
        this.PushAlpha(ref target, pen);
        target.DrawLine(pen, start, end);
        target.PopState();
    }

    /// <summary>
    /// Pushes a graphics state and applies the pen's alpha scaled to 0-1; each call must be matched
    /// by a PopState from the caller. target is never reassigned even though it is passed by ref.
    /// </summary>
    private void PushAlpha(ref PageCanvas target, Pen2 pen)
    {
        float alpha = pen.Color.GetAlphaByte() / 255f;
        target.PushState();
        target.WriteFontSize(alpha);
    }

    /// <summary>
    /// Marks the columns each span covers with -1. A span n above 1 at column c covers c+1 through
    /// c+n-1, clipped to the array; e.g. [3, 0, 0, 1] becomes [3, -1, -1, 1]. Values 0 and 1 are
    /// single cells. A negative value supplied by the event throws; columns marked here are skipped
    /// by the loop, so the marks themselves never do.
    /// </summary>
    private void ApplyColumnSpans()
    {
        if (this.columnSpans != null)
        {
            for (int length = this.columnSpans.Length, column = 0; column < length; column++)
            {
                int span = this.columnSpans[column];
                if (span > 1)
                {
                    int end = span + column;
                    column++;
                    for (; column < end && column < length; column++)
                    {
                        this.columnSpans[column] = -1;
                    }
                    column--;
                }
                else if (span < 0)
                {
                    throw new InvalidCountException(StringResolver.Decode(-75948375));
                }
            }
        }
    }

    /// <summary>
    /// True when any cell still holds text. A null array counts as unfinished, so a row whose
    /// measuring was skipped continues on the next page.
    /// </summary>
    private bool HasRemainingText(TextLayout3[] layouts)
    {
        bool result = false;
        if (layouts != null)
        {
            foreach (TextLayout3 layout in layouts)
            {
                if (layout.GetText() != null && layout.GetText() != string.Empty)
                {
                    result = true;
                    break;
                }
            }
        }
        else
        {
            result = true;
        }
        return result;
    }

    /// <summary>
    /// Lays out every cell's text and returns the row height including padding and cell border, or
    /// 0 when the row is pushed to the next page. On a page, cells may use at most the smaller of
    /// the area height and the space left down to the page bottom.
    /// </summary>
    private float MeasureRow(ElementLayout layout, int row, string[] texts, System.Drawing.RectangleF area, out TextLayout3[] layouts, ComponentHost style)
    {
        int count = texts.Length;
        float height = 0f;
        if (this.currentPage != null)
        {
            // e.g. page height 792, Y 700 and area height 300 allow 92.
            height = Math.Min(this.pageSize.Height - area.Y, area.Height);
        }
        System.Drawing.SizeF size = new System.Drawing.SizeF(this.columnWidths[0], height);
        // Cell border width from the style; it and the padding are taken off the cell box before
        // wrapping and added back to the row height.
        float borderWidth = style.GetFallbackResolver().DashScale;
        float padding = this.GetOwner().GetOptions().GetOpacity();
        bool overlap = this.GetOwner().GetOptions().GetBlendMode() == BlendMode2.Overlap;
        height = 0f;
        // e.g. 92 available with a 1-point border outside Overlap mode leaves 90; padding 2 then
        // leaves 86.
        size.Height = Shrink(size.Height, borderWidth, overlap);
        if (padding > 0f)
        {
            size.Height = Shrink(size.Height, padding, false);
        }
        layouts = new TextLayout3[count];
        ItemList5 columns = this.GetOwner().GetColumns();
        for (int column = 0; column < count; column++)
        {
            TextLayout3 cellLayout = null;
            // Covered columns get an empty layout so they add no height and no leftover text.
            if (this.columnSpans != null && this.columnSpans[column] < 0)
            {
                cellLayout = new TextLayout3();
                cellLayout.Size = System.Drawing.SizeF.Empty;
            }
            else
            {
                string text = texts[column];
                // Each cell wraps in its own column width, widened for a span, minus border and
                // padding.
                size.Width = this.GetColumnWidth(column);
                size.Width = Shrink(size.Width, borderWidth, overlap);
                if (padding > 0f)
                {
                    size.Width = Shrink(size.Width, padding, false);
                }
                // Null or empty text is replaced by a fixed string from StringResolver before
                // layout.
                if (text != null)
                {
                    if (text.Equals(string.Empty))
                    {
                        text = StringResolver.Decode(-75665965);
                    }
                    // Encoding runs only the first time a row is measured; continued texts were
                    // already encoded on the earlier page.
                    if (this.lastEncodedRow != row)
                    {
                        text = PageCanvas.EncodeText(style.GetTransport(), text);
                    }
                }
                else
                {
                    text = StringResolver.Decode(-75665965);
                }
                ParagraphLayout paragraphLayout = new ParagraphLayout();
                // The column's own paragraph format is preferred over the style's.
                Paragraph2 format = columns[column].GetFormat();
                if (format == null)
                {
                    format = style.GetFormatter();
                }
                // Text is uppercased when the style is PlainTable3 and the row is the header with
                // showBorder or the last row with showCaptions. It is also uppercased in any
                // non-header row for column 0 with wrapText or the last column with allowResize;
                // operator precedence makes this column part apply whatever the style.
                if (this.GetOwner().style == CellStyle.PlainTable3 && (row == -1 && this.GetOwner().showBorder || row == this.GetOwner().GetRows().GetCount() - 1 && this.GetOwner().showCaptions) || (column == 0 && this.GetOwner().wrapText || column == this.GetOwner().GetColumns().GetCount() - 1 && this.GetOwner().allowResize) && row != -1)
                {
                    text = text.ToUpper();
                }
                cellLayout = paragraphLayout.LayoutTextInSize(text, style.GetTransport(), format, size);
                // Push test: with GetAllowNew() the row moves only in FitElement mode and when its
                // text overflowed the cell; otherwise any overflow moves it.
                bool fit = layout.GetTransform() != null && layout.GetTransform().GetPixelSource() == FitMode.FitElement;
                string remaining = cellLayout.GetText();
                if (this.GetOwner().GetAllowNew())
                {
                    fit &= !string.IsNullOrEmpty(remaining);
                }
                else
                {
                    fit = !string.IsNullOrEmpty(remaining);
                }
                // First overflow of this row: every cell keeps its full text with an empty size,
                // the height becomes 0, and LayoutRow sends the row whole to the next page.
                // Recording the row makes its next attempt split across the break normally.
                if (fit && this.lastSplitRow != row)
                {
                    this.ResetLayouts(layouts, count, texts);
                    this.lastSplitRow = row;
                    this.lastEncodedRow = row;
                    return 0f;
                }
                // A cell adds to the height when space remains or there is no page; on a full page
                // it keeps all its text for the next page.
                if (size.Height > 0f || this.currentPage == null)
                {
                    height = Math.Max(cellLayout.GetSize().Height, height);
                }
                else
                {
                    cellLayout = new TextLayout3();
                    cellLayout.Text = text;
                    cellLayout.Size = System.Drawing.SizeF.Empty;
                }
            }
            layouts[column] = cellLayout;
        }
        this.lastEncodedRow = row;
        // On a page the row height is capped at the area height, then padding and border are added
        // back through negative Shrink; e.g. text height 20, padding 2 and a 1-point border
        // outside Overlap mode give 20 + 4 + 2 = 26.
        if (height >= 0f)
        {
            if (this.currentPage != null && area.Height > 0f)
            {
                height = Math.Min(area.Height, height);
            }
            if (padding > 0f)
            {
                height = Shrink(height, -padding, false);
            }
            height = Shrink(height, -borderWidth, overlap);
        }
        return height;
    }

    /// <summary>
    /// Gives every cell its full text and an empty size, so HasRemainingText finds text and nothing
    /// is drawn for the row.
    /// </summary>
    private void ResetLayouts(TextLayout3[] layouts, int count, string[] texts)
    {
        int i = 0;
        while (i < count)
        {
            TextLayout3 layout = new TextLayout3();
            layout.Text = texts[i];
            layout.Size = System.Drawing.SizeF.Empty;
            layouts[i] = layout;
            i++;
        }
    }

    /// <summary>
    /// Width of a cell, widened over the columns its span covers plus the spacing between them;
    /// e.g. widths [100, 80, 60], a span of 2 at column 0 and spacing 2 give 182. Spans count only
    /// when there is one per column, and covered columns are marked -1 as a side effect.
    /// </summary>
    private float GetColumnWidth(int column)
    {
        float width = this.columnWidths[column];
        if (this.columnSpans != null)
        {
            if (this.columnSpans.Length == this.columnWidths.Length)
            {
                int span = this.columnSpans[column];
                if (span > 1)
                {
                    int length = this.columnSpans.Length;
                    int end = span + column;
                    float spacing = this.GetOwner().GetOptions().GetLineWidth();
                    for (int next = column + 1; next < end && next < length; next++)
                    {
                        width += this.columnWidths[next] + spacing;
                        this.columnSpans[next] = -1;
                    }
                }
            }
        }
        return width;
    }

    /// <summary>
    /// Takes amount off once in Overlap mode and twice otherwise, never going below 0. A negative
    /// amount adds instead, which MeasureRow uses to put padding and border back; e.g. Shrink(10,
    /// -2, false) gives 14.
    /// </summary>
    private static float Shrink(float value, float amount, bool overlap)
    {
        if (overlap)
        {
            value -= amount;
        }
        else
        {
            value -= amount * 2f;
        }
        if (value < 0f)
        {
            value = 0f;
        }
        return value;
    }

    /// <summary>
    /// Paints one cell: background fill, then border, then the text inside border and padding.
    /// Returns the layout unchanged, or an empty layout for a covered column.
    /// </summary>
    private TextLayout3 DrawCell(TextLayout3 layout, System.Drawing.RectangleF area, int row, int column, ComponentHost style, bool useStyleFormat)
    {
        PageCanvas target = this.currentPage != null ? this.currentPage.hyf() : this.canvas;
        bool overlap = this.GetOwner().GetOptions().GetBlendMode() == BlendMode2.Overlap;
        float padding = this.GetOwner().GetOptions().GetOpacity();
        Pen2 border = style.GetFallbackResolver();
        CloneableNode fill = style.GetFallbackCodec();
        BrushSet borders = style.GetCache();
        if (this.columnSpans != null && this.columnSpans[column] == -1)
        {
            return new TextLayout3();
        }
        // Outside Overlap mode the fill and border sit inside the cell, inset by half the border
        // width; in Overlap mode they are centred on the cell edge.
        if (!overlap)
        {
            area = DeflateByBorder(area, border, BlendMode2.Overlap);
        }
        // Fill opacity comes from the brush, as worked out by GetBrushOpacity.
        if (fill != null)
        {
            float fillAlpha = this.GetBrushOpacity(fill);
            target.PushState();
            target.WriteFontSize(fillAlpha);
            target.PaintRectangle(null, fill, area);
            target.PopState();
        }
        // Without per-edge brushes the whole rectangle is stroked with the style's border pen;
        // otherwise DrawCellBorders draws each edge with its own pen.
        if (borders == null)
        {
            if (border != null)
            {
                float borderAlpha = border.Color.GetAlphaByte() / 255f;
                target.PushState();
                target.WriteFontSize(borderAlpha);
                target.PaintRectangle(border, null, area);
                target.PopState();
            }
        }
        else
        {
            this.DrawCellBorders(area, target, style);
        }
        // The text box is inset by another half border and then by padding on each side, matching
        // what MeasureRow took off before wrapping.
        area = DeflateByBorder(area, border, BlendMode2.Overlap);
        if (padding > 0f)
        {
            area.X += padding;
            area.Y += padding;
            area.Width -= padding * 2f;
            area.Height -= padding * 2f;
        }
        if (!layout.IsEmpty())
        {
            ColumnSpec columnSpec = this.GetOwner().GetColumns()[column];
            // useStyleFormat forces the style's paragraph format; a column with no format also
            // falls back to it.
            Paragraph2 format = useStyleFormat ? style.GetFormatter() : columnSpec.GetFormat();
            if (format == null)
            {
                format = style.GetFormatter();
            }
            System.Drawing.RectangleF textArea = area;
            System.Drawing.RectangleF textBounds = target.ComputeTextBounds(layout.GetSize(), textArea.X, textArea.Y, format);
            // A non-positive width or height is replaced by the text bounds the canvas computes
            // from the layout size and format.
            if (textArea.Width <= 0f)
            {
                textArea.X = textBounds.X;
                textArea.Width = textBounds.Width;
            }
            if (textArea.Height <= 0f)
            {
                textArea.Y = textBounds.Y;
                textArea.Height = textBounds.Height;
            }
            target.DrawLayout(layout, style.GetTransport(), style.GetResolver(), style.GetCodec(), textArea, format);
        }
        return layout;
    }

    /// <summary>
    /// Picks the row style: the header style for header rows, GetViewport for odd rows and
    /// GetOutline for even ones, e.g. row 3 gets GetViewport and row 4 GetOutline. A missing style
    /// falls back to GetOutline, and the row then no longer counts as a header row.
    /// </summary>
    private ComponentHost GetRowStyle(int pdfElementOffset, bool pdfElementContainer, out bool pdfElementHeaderRow)
    {
        ComponentHost pdfElement;
        RenderSettings pdfFormat = this.GetOwner().GetOptions();
        pdfElementHeaderRow = false;
        if (pdfElementContainer)
        {
            pdfElement = pdfFormat.GetWatermark();
            pdfElementHeaderRow = true;
        }
        else if ((pdfElementOffset & 1) > 0)
        {
            pdfElement = pdfFormat.GetViewport();
        }
        else
        {
            pdfElement = pdfFormat.GetOutline();
        }
        if (pdfElement == null)
        {
            pdfElement = pdfFormat.GetOutline();
            pdfElementHeaderRow = false;
        }
        return pdfElement;
    }

    /// <summary>
    /// Width left for columns after one spacing per column plus one and the table border, doubled
    /// in Inside mode; e.g. width 500, 4 columns, spacing 2 and a 1-point Overlap border give 500 -
    /// 10 - 1 = 489. The column collection then spreads this over the drawn range.
    /// </summary>
    private float[] ComputeColumnWidths(System.Drawing.RectangleF pdfElement)
    {
        int cN = this.endColumn - this.startColumn + 1;
        RenderSettings pdfFormat = this.GetOwner().GetOptions();
        Pen2 b = pdfFormat.GetTransform();
        float margin = b == null ? 0f : b.DashScale;
        if (pdfFormat.GetBlendMode() == BlendMode2.Inside)
        {
            margin *= 2f;
        }
        float d = pdfElement.Width - (pdfFormat.GetLineWidth() * (cN + 1)) - margin;
        return (this.GetOwner().GetColumns().DistributeRange(d, this.startColumn, this.endColumn, this.GetOwner().GetLocked()));
    }

    /// <summary>
    /// Texts for a row: overflow from the previous page if any, otherwise the row's texts from the
    /// grid cut to the drawn columns. The index is passed by ref to LookupColumnNames, but any
    /// change it makes stays inside this method.
    /// </summary>
    private string[] GetRowTexts(int pdfElement, ElementLayout sTable)
    {
        string[] pdfTable;
        if (this.pendingTexts != null)
        {
            pdfTable = this.pendingTexts;
        }
        else
        {
            pdfTable = this.GetOwner().LookupColumnNames(ref pdfElement);
            pdfTable = this.SliceColumns(pdfTable);
        }
        return (pdfTable);
    }

    /// <summary>
    /// Alpha of a fill as 0-1. Solid brushes use their color; gradients use their first color,
    /// falling back to the color blend's first color when both ends are empty or fully transparent;
    /// any other brush counts as opaque.
    /// </summary>
    private float GetBrushOpacity(CloneableNode pdfElement)
    {
        ColorStyle solidBrush = pdfElement as ColorStyle;
        GradientBrush2 gradientBrush = pdfElement as GradientBrush2;
        float out_f = 1f;
        if (solidBrush != null)
        {
            out_f = solidBrush.GetColor().GetAlphaByte() / 255f;
        }
        else if (gradientBrush != null)
        {
            DeviceColor firstColor = new DeviceColor((byte)0, (byte)0, (byte)0);
            DeviceColor secondColor = new DeviceColor((byte)0, (byte)0, (byte)0);
            // A non-null color array is read at indexes 0 and 1, so it must hold at least two
            // colors.
            DeviceColor[] colors = gradientBrush.GetColors();
            if (colors != null)
            {
                firstColor = colors[0];
                secondColor = colors[1];
            }
            if (firstColor.IsEmpty() && secondColor.IsEmpty() || firstColor.GetAlphaByte() == 0 && secondColor.GetAlphaByte() == 0)
            {
                firstColor = gradientBrush.GetColorBlend().aoqj()[0];
            }
            out_f = firstColor.GetAlphaByte() / 255f;
        }
        return out_f;
    }

    /// <summary>
    /// Raised before each page, only when handlers exist. A handler may change the page bounds and
    /// first row through the event, and stops the layout by marking it handled.
    /// </summary>
    private bool RaiseRowStarting(PdfPage4 page, ref System.Drawing.RectangleF bounds, ref int row)
    {
        bool pdfTable = false;
        if (this.Source().HasSelectedHandlers())
        {
            IndexedControl sElement = new IndexedControl(bounds, page, row);
            this.Source().OnSelected(sElement);
            pdfTable = sElement.IsHandled;
            bounds = sElement.GetBounds();
            row = sElement.GetIndex();
        }
        return pdfTable;
    }

    /// <summary>
    /// Reports the rows just laid out as an inclusive range, e.g. startRow 10 and nextRow 25 give
    /// rows 10 to 24; a handled range stops further pages.
    /// </summary>
    private ValueRange RaiseRowsLaidOut(TableLayout.LayoutResult result)
    {
        ValueRange range = null;
        if (this.Source().HasChangedHandlers())
        {
            ItemGroup2 group = this.CreateResult(result);
            range = new ValueRange(group, result.startRow, result.nextRow - 1);
            this.Source().OnChanged(range);
        }
        return range;
    }

    /// <summary>
    /// Returns null when nobody listens, which LayoutRow treats as no overrides.
    /// </summary>
    private ItemStyleArgs RaiseRowStyle(int pdfElement, ComponentHost sElement)
    {
        ItemStyleArgs pdfTable = null;
        if (this.GetOwner().HasDataChangedHandlers())
        {
            pdfTable = new ItemStyleArgs(pdfElement, sElement);
            this.GetOwner().RaiseDataChanged(pdfTable);
        }
        return pdfTable;
    }

    /// <summary>
    /// Tells handlers whether the row completed; a handled event ends the page after the row.
    /// </summary>
    private bool RaisePageBreak(int pdfElement, bool sElement, System.Drawing.RectangleF pdfTable)
    {
        bool pdfClone = false;
        if (this.GetOwner().HasScrolledHandlers())
        {
            PageEventArgs sElement1 = new PageEventArgs(pdfElement, sElement, pdfTable);
            this.GetOwner().RaiseScrolled(sElement1);
            pdfClone = sElement1.IsHandled();
        }
        return pdfClone;
    }

    /// <summary>
    /// Returns null when there is no handler, so the cell is drawn normally.
    /// </summary>
    private ToggleState RaiseCellDrawing(PageCanvas pdfElement, int sOffset, int sElement, System.Drawing.RectangleF pdfTable, string pdfClone)
    {
        ToggleState rHead = null;
        if (this.GetOwner().HasSortedHandlers())
        {
            rHead = new ToggleState(pdfElement, sOffset, sElement, pdfTable, pdfClone);
            this.GetOwner().RaiseSorted(rHead);
        }
        return rHead;
    }

    /// <summary>
    /// Notifies handlers after a cell is drawn, with the same canvas, position, area and text.
    /// </summary>
    private void RaiseCellDrawn(PageCanvas pdfElement, int sOffset, int sElement, System.Drawing.RectangleF pdfTable, string pdfClone)
    {
        if (this.GetOwner().HasFilteredHandlers())
        {
            FilterArgs rHead = new FilterArgs(pdfElement, sOffset, sElement, pdfTable, pdfClone);
            this.GetOwner().RaiseFiltered(rHead);
        }
    }

    /// <summary>
    /// Maps a built-in style to the builder that recreates the options' outline style for the cell
    /// at styleRow and styleColumn; accent variants pass different colors to the same builder.
    /// Styles with no case here, such as TableGrid, leave the style untouched.
    /// </summary>
    private void ApplyTableStyle(CellStyle pdfElement)
    {
        switch (pdfElement)
        {
            // A thin border of one color on every edge and nothing else.
            case CellStyle.TableGridLight:
                ApplyGridLight(System.Drawing.Color.FromArgb(255, 191, 191, 191));
                break;
            case CellStyle.PlainTable1:
                ApplyPlain1(System.Drawing.Color.FromArgb(255, 191, 191, 191), System.Drawing.Color.FromArgb(255, 242, 242, 242));
                break;
            case CellStyle.PlainTable2:
                ApplyPlain2(System.Drawing.Color.FromArgb(255, 127, 127, 127));
                break;
            case CellStyle.PlainTable3:
                ApplyPlain3(System.Drawing.Color.FromArgb(255, 127, 127, 127), System.Drawing.Color.FromArgb(255, 242, 242, 242));
                break;
            case CellStyle.PlainTable4:
                ApplyPlain4(System.Drawing.Color.FromArgb(255, 242, 242, 242));
                break;
            case CellStyle.PlainTable5:
                ApplyPlain5(System.Drawing.Color.FromArgb(255, 127, 127, 127), System.Drawing.Color.FromArgb(255, 242, 242, 242));
                break;
            // Grid Table 1 variants share one builder; the first color draws the grid and the
            // second the header and last-row separators.
            case CellStyle.GridTable1Light:
                ApplyGrid1Light(System.Drawing.Color.FromArgb(255, 153, 153, 153), System.Drawing.Color.FromArgb(255, 102, 102, 102));
                break;
            case CellStyle.GridTable1LightAccent1:
                ApplyGrid1Light(System.Drawing.Color.FromArgb(255, 189, 214, 238), System.Drawing.Color.FromArgb(255, 156, 194, 229));
                break;
            case CellStyle.GridTable1LightAccent2:
                ApplyGrid1Light(System.Drawing.Color.FromArgb(255, 247, 202, 172), System.Drawing.Color.FromArgb(255, 244, 176, 131));
                break;
            case CellStyle.GridTable1LightAccent3:
                ApplyGrid1Light(System.Drawing.Color.FromArgb(255, 219, 219, 219), System.Drawing.Color.FromArgb(255, 201, 201, 201));
                break;
            case CellStyle.GridTable1LightAccent4:
                ApplyGrid1Light(System.Drawing.Color.FromArgb(255, 255, 229, 153), System.Drawing.Color.FromArgb(255, 255, 217, 102));
                break;
            case CellStyle.GridTable1LightAccent5:
                ApplyGrid1Light(System.Drawing.Color.FromArgb(255, 180, 198, 231), System.Drawing.Color.FromArgb(255, 142, 170, 219));
                break;
            case CellStyle.GridTable1LightAccent6:
                ApplyGrid1Light(System.Drawing.Color.FromArgb(255, 192, 224, 179), System.Drawing.Color.FromArgb(255, 168, 208, 141));
                break;
            // Grid Table 2 and 3 variants pass a line color and a band fill color.
            case CellStyle.GridTable2:
                ApplyGrid2(System.Drawing.Color.FromArgb(255, 102, 102, 102), System.Drawing.Color.FromArgb(255, 204, 204, 204));
                break;
            case CellStyle.GridTable2Accent1:
                ApplyGrid2(System.Drawing.Color.FromArgb(255, 156, 194, 229), System.Drawing.Color.FromArgb(255, 222, 234, 246));
                break;
            case CellStyle.GridTable2Accent2:
                ApplyGrid2(System.Drawing.Color.FromArgb(255, 244, 176, 131), System.Drawing.Color.FromArgb(255, 251, 228, 213));
                break;
            case CellStyle.GridTable2Accent3:
                ApplyGrid2(System.Drawing.Color.FromArgb(255, 201, 201, 201), System.Drawing.Color.FromArgb(255, 237, 237, 237));
                break;
            case CellStyle.GridTable2Accent4:
                ApplyGrid2(System.Drawing.Color.FromArgb(255, 255, 217, 102), System.Drawing.Color.FromArgb(255, 255, 242, 204));
                break;
            case CellStyle.GridTable2Accent5:
                ApplyGrid2(System.Drawing.Color.FromArgb(255, 142, 170, 219), System.Drawing.Color.FromArgb(255, 217, 226, 243));
                break;
            case CellStyle.GridTable2Accent6:
                ApplyGrid2(System.Drawing.Color.FromArgb(255, 168, 208, 141), System.Drawing.Color.FromArgb(255, 226, 239, 217));
                break;
            case CellStyle.GridTable3:
                ApplyGrid3(System.Drawing.Color.FromArgb(255, 102, 102, 102), System.Drawing.Color.FromArgb(255, 204, 204, 204));
                break;
            case CellStyle.GridTable3Accent1:
                ApplyGrid3(System.Drawing.Color.FromArgb(255, 156, 194, 229), System.Drawing.Color.FromArgb(255, 222, 234, 246));
                break;
            case CellStyle.GridTable3Accent2:
                ApplyGrid3(System.Drawing.Color.FromArgb(255, 244, 176, 131), System.Drawing.Color.FromArgb(255, 251, 228, 213));
                break;
            case CellStyle.GridTable3Accent3:
                ApplyGrid3(System.Drawing.Color.FromArgb(255, 201, 201, 201), System.Drawing.Color.FromArgb(255, 237, 237, 237));
                break;
            case CellStyle.GridTable3Accent4:
                ApplyGrid3(System.Drawing.Color.FromArgb(255, 255, 217, 102), System.Drawing.Color.FromArgb(255, 255, 242, 204));
                break;
            case CellStyle.GridTable3Accent5:
                ApplyGrid3(System.Drawing.Color.FromArgb(255, 142, 170, 219), System.Drawing.Color.FromArgb(255, 217, 226, 243));
                break;
            case CellStyle.GridTable3Accent6:
                ApplyGrid3(System.Drawing.Color.FromArgb(255, 168, 208, 141), System.Drawing.Color.FromArgb(255, 226, 239, 217));
                break;
            // From Grid Table 4 on, a third color is passed for header fill or for the text codec.
            case CellStyle.GridTable4:
                ApplyGrid4(System.Drawing.Color.FromArgb(255, 102, 102, 102), System.Drawing.Color.FromArgb(255, 204, 204, 204), System.Drawing.Color.FromArgb(255, 0, 0, 0));
                break;
            case CellStyle.GridTable4Accent1:
                ApplyGrid4(System.Drawing.Color.FromArgb(255, 156, 194, 229), System.Drawing.Color.FromArgb(255, 222, 234, 246), System.Drawing.Color.FromArgb(255, 91, 155, 213));
                break;
            case CellStyle.GridTable4Accent2:
                ApplyGrid4(System.Drawing.Color.FromArgb(255, 244, 176, 131), System.Drawing.Color.FromArgb(255, 251, 228, 213), System.Drawing.Color.FromArgb(255, 237, 125, 49));
                break;
            case CellStyle.GridTable4Accent3:
                ApplyGrid4(System.Drawing.Color.FromArgb(255, 201, 201, 201), System.Drawing.Color.FromArgb(255, 237, 237, 237), System.Drawing.Color.FromArgb(255, 165, 165, 165));
                break;
            case CellStyle.GridTable4Accent4:
                ApplyGrid4(System.Drawing.Color.FromArgb(255, 255, 217, 102), System.Drawing.Color.FromArgb(255, 255, 242, 204), System.Drawing.Color.FromArgb(255, 255, 192, 0));
                break;
            case CellStyle.GridTable4Accent5:
                ApplyGrid4(System.Drawing.Color.FromArgb(255, 142, 170, 219), System.Drawing.Color.FromArgb(255, 217, 226, 243), System.Drawing.Color.FromArgb(255, 68, 114, 196));
                break;
            case CellStyle.GridTable4Accent6:
                ApplyGrid4(System.Drawing.Color.FromArgb(255, 168, 208, 141), System.Drawing.Color.FromArgb(255, 226, 239, 217), System.Drawing.Color.FromArgb(255, 112, 173, 71));
                break;
            case CellStyle.GridTable5Dark:
                ApplyGrid5Dark(System.Drawing.Color.FromArgb(255, 0, 0, 0), System.Drawing.Color.FromArgb(255, 153, 153, 153), System.Drawing.Color.FromArgb(255, 204, 204, 204));
                break;
            case CellStyle.GridTable5DarkAccent1:
                ApplyGrid5Dark(System.Drawing.Color.FromArgb(255, 91, 155, 213), System.Drawing.Color.FromArgb(255, 189, 214, 238), System.Drawing.Color.FromArgb(255, 222, 234, 246));
                break;
            case CellStyle.GridTable5DarkAccent2:
                ApplyGrid5Dark(System.Drawing.Color.FromArgb(255, 237, 125, 49), System.Drawing.Color.FromArgb(255, 247, 202, 172), System.Drawing.Color.FromArgb(255, 251, 228, 213));
                break;
            case CellStyle.GridTable5DarkAccent3:
                ApplyGrid5Dark(System.Drawing.Color.FromArgb(255, 165, 165, 165), System.Drawing.Color.FromArgb(255, 219, 219, 219), System.Drawing.Color.FromArgb(255, 237, 237, 237));
                break;
            case CellStyle.GridTable5DarkAccent4:
                ApplyGrid5Dark(System.Drawing.Color.FromArgb(255, 255, 192, 0), System.Drawing.Color.FromArgb(255, 255, 229, 153), System.Drawing.Color.FromArgb(255, 255, 242, 204));
                break;
            case CellStyle.GridTable5DarkAccent5:
                ApplyGrid5Dark(System.Drawing.Color.FromArgb(255, 68, 114, 196), System.Drawing.Color.FromArgb(255, 180, 198, 231), System.Drawing.Color.FromArgb(255, 217, 226, 243));
                break;
            case CellStyle.GridTable5DarkAccent6:
                ApplyGrid5Dark(System.Drawing.Color.FromArgb(255, 112, 171, 71), System.Drawing.Color.FromArgb(255, 197, 224, 179), System.Drawing.Color.FromArgb(255, 226, 239, 217));
                break;
            case CellStyle.GridTable6Colorful:
                ApplyGrid6Colorful(System.Drawing.Color.FromArgb(255, 102, 102, 102), System.Drawing.Color.FromArgb(255, 204, 204, 204), System.Drawing.Color.FromArgb(255, 0, 0, 0));
                break;
            case CellStyle.GridTable6ColorfulAccent1:
                ApplyGrid6Colorful(System.Drawing.Color.FromArgb(255, 156, 194, 229), System.Drawing.Color.FromArgb(255, 222, 234, 246), System.Drawing.Color.FromArgb(255, 46, 116, 181));
                break;
            case CellStyle.GridTable6ColorfulAccent2:
                ApplyGrid6Colorful(System.Drawing.Color.FromArgb(255, 244, 176, 131), System.Drawing.Color.FromArgb(255, 251, 228, 213), System.Drawing.Color.FromArgb(255, 196, 89, 17));
                break;
            case CellStyle.GridTable6ColorfulAccent3:
                ApplyGrid6Colorful(System.Drawing.Color.FromArgb(255, 201, 201, 201), System.Drawing.Color.FromArgb(255, 237, 237, 237), System.Drawing.Color.FromArgb(255, 123, 123, 123));
                break;
            case CellStyle.GridTable6ColorfulAccent4:
                ApplyGrid6Colorful(System.Drawing.Color.FromArgb(255, 255, 217, 102), System.Drawing.Color.FromArgb(255, 255, 242, 204), System.Drawing.Color.FromArgb(255, 191, 143, 0));
                break;
            case CellStyle.GridTable6ColorfulAccent5:
                ApplyGrid6Colorful(System.Drawing.Color.FromArgb(255, 142, 170, 219), System.Drawing.Color.FromArgb(255, 217, 226, 243), System.Drawing.Color.FromArgb(255, 47, 84, 150));
                break;
            case CellStyle.GridTable6ColorfulAccent6:
                ApplyGrid6Colorful(System.Drawing.Color.FromArgb(255, 168, 208, 141), System.Drawing.Color.FromArgb(255, 226, 239, 217), System.Drawing.Color.FromArgb(255, 83, 129, 53));
                break;
            case CellStyle.GridTable7Colorful:
                ApplyGrid7Colorful(System.Drawing.Color.FromArgb(255, 102, 102, 102), System.Drawing.Color.FromArgb(255, 204, 204, 204), System.Drawing.Color.FromArgb(255, 0, 0, 0));
                break;
            case CellStyle.GridTable7ColorfulAccent1:
                ApplyGrid7Colorful(System.Drawing.Color.FromArgb(255, 156, 194, 229), System.Drawing.Color.FromArgb(255, 222, 234, 246), System.Drawing.Color.FromArgb(255, 46, 116, 181));
                break;
            case CellStyle.GridTable7ColorfulAccent2:
                ApplyGrid7Colorful(System.Drawing.Color.FromArgb(255, 244, 176, 131), System.Drawing.Color.FromArgb(255, 251, 228, 213), System.Drawing.Color.FromArgb(255, 196, 89, 17));
                break;
            case CellStyle.GridTable7ColorfulAccent3:
                ApplyGrid7Colorful(System.Drawing.Color.FromArgb(255, 201, 201, 201), System.Drawing.Color.FromArgb(255, 237, 237, 237), System.Drawing.Color.FromArgb(255, 123, 123, 123));
                break;
            case CellStyle.GridTable7ColorfulAccent4:
                ApplyGrid7Colorful(System.Drawing.Color.FromArgb(255, 255, 217, 102), System.Drawing.Color.FromArgb(255, 255, 242, 204), System.Drawing.Color.FromArgb(255, 191, 143, 0));
                break;
            case CellStyle.GridTable7ColorfulAccent5:
                ApplyGrid7Colorful(System.Drawing.Color.FromArgb(255, 142, 170, 219), System.Drawing.Color.FromArgb(255, 217, 226, 243), System.Drawing.Color.FromArgb(255, 47, 84, 150));
                break;
            case CellStyle.GridTable7ColorfulAccent6:
                ApplyGrid7Colorful(System.Drawing.Color.FromArgb(255, 168, 208, 141), System.Drawing.Color.FromArgb(255, 226, 239, 217), System.Drawing.Color.FromArgb(255, 83, 129, 53));
                break;
            // List table variants follow the same scheme with their own builders.
            case CellStyle.ListTable1Light:
                ApplyList1Light(System.Drawing.Color.FromArgb(255, 102, 102, 102), System.Drawing.Color.FromArgb(255, 204, 204, 204));
                break;
            case CellStyle.ListTable1LightAccent1:
                ApplyList1Light(System.Drawing.Color.FromArgb(255, 156, 194, 229), System.Drawing.Color.FromArgb(255, 222, 234, 246));
                break;
            case CellStyle.ListTable1LightAccent2:
                ApplyList1Light(System.Drawing.Color.FromArgb(255, 244, 176, 131), System.Drawing.Color.FromArgb(255, 251, 228, 213));
                break;
            case CellStyle.ListTable1LightAccent3:
                ApplyList1Light(System.Drawing.Color.FromArgb(255, 201, 201, 201), System.Drawing.Color.FromArgb(255, 237, 237, 237));
                break;
            case CellStyle.ListTable1LightAccent4:
                ApplyList1Light(System.Drawing.Color.FromArgb(255, 255, 217, 102), System.Drawing.Color.FromArgb(255, 255, 242, 204));
                break;
            case CellStyle.ListTable1LightAccent5:
                ApplyList1Light(System.Drawing.Color.FromArgb(255, 142, 170, 219), System.Drawing.Color.FromArgb(255, 217, 226, 243));
                break;
            case CellStyle.ListTable1LightAccent6:
                ApplyList1Light(System.Drawing.Color.FromArgb(255, 168, 208, 141), System.Drawing.Color.FromArgb(255, 226, 239, 217));
                break;
            case CellStyle.ListTable2:
                ApplyList2(System.Drawing.Color.FromArgb(255, 102, 102, 102), System.Drawing.Color.FromArgb(255, 204, 204, 204));
                break;
            case CellStyle.ListTable2Accent1:
                ApplyList2(System.Drawing.Color.FromArgb(255, 156, 194, 229), System.Drawing.Color.FromArgb(255, 222, 234, 246));
                break;
            case CellStyle.ListTable2Accent2:
                ApplyList2(System.Drawing.Color.FromArgb(255, 244, 176, 131), System.Drawing.Color.FromArgb(255, 251, 228, 213));
                break;
            case CellStyle.ListTable2Accent3:
                ApplyList2(System.Drawing.Color.FromArgb(255, 201, 201, 201), System.Drawing.Color.FromArgb(255, 237, 237, 237));
                break;
            case CellStyle.ListTable2Accent4:
                ApplyList2(System.Drawing.Color.FromArgb(255, 255, 217, 102), System.Drawing.Color.FromArgb(255, 255, 242, 204));
                break;
            case CellStyle.ListTable2Accent5:
                ApplyList2(System.Drawing.Color.FromArgb(255, 142, 170, 219), System.Drawing.Color.FromArgb(255, 217, 226, 243));
                break;
            case CellStyle.ListTable2Accent6:
                ApplyList2(System.Drawing.Color.FromArgb(255, 168, 208, 141), System.Drawing.Color.FromArgb(255, 226, 239, 217));
                break;
            case CellStyle.ListTable3:
                ApplyList3(System.Drawing.Color.FromArgb(255, 0, 0, 0));
                break;
            case CellStyle.ListTable3Accent1:
                ApplyList3(System.Drawing.Color.FromArgb(255, 91, 155, 213));
                break;
            case CellStyle.ListTable3Accent2:
                ApplyList3(System.Drawing.Color.FromArgb(255, 237, 125, 49));
                break;
            case CellStyle.ListTable3Accent3:
                ApplyList3(System.Drawing.Color.FromArgb(255, 165, 165, 165));
                break;
            case CellStyle.ListTable3Accent4:
                ApplyList3(System.Drawing.Color.FromArgb(255, 255, 192, 0));
                break;
            case CellStyle.ListTable3Accent5:
                ApplyList3(System.Drawing.Color.FromArgb(255, 68, 114, 196));
                break;
            case CellStyle.ListTable3Accent6:
                ApplyList3(System.Drawing.Color.FromArgb(255, 112, 171, 71));
                break;
            case CellStyle.ListTable4:
                ApplyList4(System.Drawing.Color.FromArgb(255, 102, 102, 102), System.Drawing.Color.FromArgb(255, 0, 0, 0), System.Drawing.Color.FromArgb(255, 204, 204, 204));
                break;
            case CellStyle.ListTable4Accent1:
                ApplyList4(System.Drawing.Color.FromArgb(255, 156, 194, 229), System.Drawing.Color.FromArgb(255, 91, 155, 213), System.Drawing.Color.FromArgb(255, 222, 234, 246));
                break;
            case CellStyle.ListTable4Accent2:
                ApplyList4(System.Drawing.Color.FromArgb(255, 244, 176, 131), System.Drawing.Color.FromArgb(255, 237, 125, 49), System.Drawing.Color.FromArgb(255, 251, 228, 213));
                break;
            case CellStyle.ListTable4Accent3:
                ApplyList4(System.Drawing.Color.FromArgb(255, 201, 201, 201), System.Drawing.Color.FromArgb(255, 165, 165, 165), System.Drawing.Color.FromArgb(255, 237, 237, 237));
                break;
            case CellStyle.ListTable4Accent4:
                ApplyList4(System.Drawing.Color.FromArgb(255, 255, 217, 102), System.Drawing.Color.FromArgb(255, 255, 192, 0), System.Drawing.Color.FromArgb(255, 255, 242, 204));
                break;
            case CellStyle.ListTable4Accent5:
                ApplyList4(System.Drawing.Color.FromArgb(255, 142, 170, 219), System.Drawing.Color.FromArgb(255, 68, 114, 196), System.Drawing.Color.FromArgb(255, 217, 226, 243));
                break;
            case CellStyle.ListTable4Accent6:
                ApplyList4(System.Drawing.Color.FromArgb(255, 168, 208, 141), System.Drawing.Color.FromArgb(255, 112, 173, 71), System.Drawing.Color.FromArgb(255, 226, 239, 217));
                break;
            case CellStyle.ListTable5Dark:
                ApplyList5Dark(System.Drawing.Color.FromArgb(255, 0, 0, 0));
                break;
            case CellStyle.ListTable5DarkAccent1:
                ApplyList5Dark(System.Drawing.Color.FromArgb(255, 91, 155, 213));
                break;
            case CellStyle.ListTable5DarkAccent2:
                ApplyList5Dark(System.Drawing.Color.FromArgb(255, 237, 125, 49));
                break;
            case CellStyle.ListTable5DarkAccent3:
                ApplyList5Dark(System.Drawing.Color.FromArgb(255, 165, 165, 165));
                break;
            case CellStyle.ListTable5DarkAccent4:
                ApplyList5Dark(System.Drawing.Color.FromArgb(255, 255, 192, 0));
                break;
            case CellStyle.ListTable5DarkAccent5:
                ApplyList5Dark(System.Drawing.Color.FromArgb(255, 68, 114, 196));
                break;
            case CellStyle.ListTable5DarkAccent6:
                ApplyList5Dark(System.Drawing.Color.FromArgb(255, 112, 173, 71));
                break;
            case CellStyle.ListTable6Colorful:
                ApplyList6Colorful(System.Drawing.Color.FromArgb(255, 102, 102, 102), System.Drawing.Color.FromArgb(255, 204, 204, 204), System.Drawing.Color.FromArgb(255, 0, 0, 0));
                break;
            case CellStyle.ListTable6ColorfulAccent1:
                ApplyList6Colorful(System.Drawing.Color.FromArgb(255, 91, 155, 213), System.Drawing.Color.FromArgb(255, 222, 234, 246), System.Drawing.Color.FromArgb(255, 46, 116, 181));
                break;
            case CellStyle.ListTable6ColorfulAccent2:
                ApplyList6Colorful(System.Drawing.Color.FromArgb(255, 237, 125, 49), System.Drawing.Color.FromArgb(255, 251, 228, 213), System.Drawing.Color.FromArgb(255, 196, 89, 17));
                break;
            case CellStyle.ListTable6ColorfulAccent3:
                ApplyList6Colorful(System.Drawing.Color.FromArgb(255, 165, 165, 165), System.Drawing.Color.FromArgb(255, 237, 237, 237), System.Drawing.Color.FromArgb(255, 123, 123, 123));
                break;
            case CellStyle.ListTable6ColorfulAccent4:
                ApplyList6Colorful(System.Drawing.Color.FromArgb(255, 255, 192, 0), System.Drawing.Color.FromArgb(255, 255, 242, 204), System.Drawing.Color.FromArgb(255, 191, 143, 0));
                break;
            case CellStyle.ListTable6ColorfulAccent5:
                ApplyList6Colorful(System.Drawing.Color.FromArgb(255, 68, 114, 196), System.Drawing.Color.FromArgb(255, 217, 226, 243), System.Drawing.Color.FromArgb(255, 47, 84, 150));
                break;
            case CellStyle.ListTable6ColorfulAccent6:
                ApplyList6Colorful(System.Drawing.Color.FromArgb(255, 112, 173, 71), System.Drawing.Color.FromArgb(255, 226, 239, 217), System.Drawing.Color.FromArgb(255, 83, 129, 53));
                break;
            case CellStyle.ListTable7Colorful:
                ApplyList7Colorful(System.Drawing.Color.FromArgb(255, 102, 102, 102), System.Drawing.Color.FromArgb(255, 204, 204, 204), System.Drawing.Color.FromArgb(255, 0, 0, 0));
                break;
            case CellStyle.ListTable7ColorfulAccent1:
                ApplyList7Colorful(System.Drawing.Color.FromArgb(255, 91, 155, 213), System.Drawing.Color.FromArgb(255, 222, 234, 246), System.Drawing.Color.FromArgb(255, 46, 116, 181));
                break;
            case CellStyle.ListTable7ColorfulAccent2:
                ApplyList7Colorful(System.Drawing.Color.FromArgb(255, 237, 125, 49), System.Drawing.Color.FromArgb(255, 251, 228, 213), System.Drawing.Color.FromArgb(255, 196, 89, 17));
                break;
            case CellStyle.ListTable7ColorfulAccent3:
                ApplyList7Colorful(System.Drawing.Color.FromArgb(255, 165, 165, 165), System.Drawing.Color.FromArgb(255, 237, 237, 237), System.Drawing.Color.FromArgb(255, 123, 123, 123));
                break;
            case CellStyle.ListTable7ColorfulAccent4:
                ApplyList7Colorful(System.Drawing.Color.FromArgb(255, 255, 192, 0), System.Drawing.Color.FromArgb(255, 255, 242, 204), System.Drawing.Color.FromArgb(255, 191, 143, 0));
                break;
            case CellStyle.ListTable7ColorfulAccent5:
                ApplyList7Colorful(System.Drawing.Color.FromArgb(255, 68, 114, 196), System.Drawing.Color.FromArgb(255, 217, 226, 243), System.Drawing.Color.FromArgb(255, 47, 84, 150));
                break;
            case CellStyle.ListTable7ColorfulAccent6:
                ApplyList7Colorful(System.Drawing.Color.FromArgb(255, 112, 173, 71), System.Drawing.Color.FromArgb(255, 226, 239, 217), System.Drawing.Color.FromArgb(255, 83, 129, 53));
                break;
            // Any other style leaves the outline as it was.
            default: return;
        }
    }

    /// <summary>
    /// Swaps regular and bold; any other font style, such as italic, yields null.
    /// </summary>
    private MeasuredText ToggleBold(MeasuredText pdfElement)
    {
        MeasuredText pdfTable = null;
        if (pdfElement.GetFont() == FontStyle2.Regular)
        {
            pdfTable = this.ToBold(pdfElement);
        }
        else if (pdfElement.GetFont() == FontStyle2.Bold)
        {
            pdfTable = this.ToRegular(pdfElement);
        }
        return pdfTable;
    }

    /// <summary>
    /// Fill for banded cells: with the flag false even indices get the color, with it true odd ones
    /// do, and the rest get null. C# remainder keeps the sign, so index -1 gives -1 and counts as
    /// odd.
    /// </summary>
    private CloneableNode GetBandBrush(bool pdfElement, System.Drawing.Color pdfTable, int sElement)
    {
        CloneableNode pdfClone = null;
        if (!pdfElement)
        {
            if (sElement % 2 == 0)
            {
                pdfClone = new ColorStyle((DeviceColor)pdfTable);
            }
        }
        else
        {
            if (sElement % 2 != 0)
            {
                pdfClone = new ColorStyle((DeviceColor)pdfTable);
            }
        }
        return pdfClone;
    }

    /// <summary>
    /// Opposite parity to GetBandBrush, used for row bands: with the flag true rows 0 and 2 are
    /// filled, with it false rows 1, 3 and the header row -1.
    /// </summary>
    private CloneableNode GetAlternateBandBrush(bool pdfElement, System.Drawing.Color pdfTable, int sElement)
    {
        CloneableNode pdfClone = null;
        if (!pdfElement)
        {
            if (sElement % 2 != 0)
            {
                pdfClone = new ColorStyle((DeviceColor)pdfTable);
            }
        }
        else
        {
            if (sElement % 2 == 0)
            {
                pdfClone = new ColorStyle((DeviceColor)pdfTable);
            }
        }
        return pdfClone;
    }

    /// <summary>
    /// Every edge gets a 0.5-point pen of the given color; there is no fill and no font change.
    /// </summary>
    private void ApplyGridLight(System.Drawing.Color pdfElement)
    {
        ComponentHost sClone = new ComponentHost();
        sClone.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sClone);
        Pen2 pdfClone = new Pen2(pdfElement, 0.5f);
        sClone.GetCache().AssignBrushes(pdfClone);
    }

    /// <summary>
    /// Banded style with thin borders. In these builders showBorder marks the header row (styleRow
    /// below 0), showCaptions the last row, wrapText column 0, allowResize the last column,
    /// showRowHeaders column bands and enabled row bands. Checks run in order and later ones
    /// override earlier ones.
    /// </summary>
    private void ApplyPlain1(System.Drawing.Color pdfElement, System.Drawing.Color pdfTable)
    {
        ComponentHost sClone = new ComponentHost();
        // Header cells toggle the font weight unless they are the first or last column that gets
        // its own emphasis below. The outline is read here before the new host replaces it.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                if (this.styleColumn != 0 || !this.GetOwner().wrapText)
                {
                    if (this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1 || !this.GetOwner().allowResize)
                    {
                        sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                    }
                }
            }
        }
        // The new host becomes the options' outline, which LayoutRow reads back for this cell.
        sClone.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sClone);
        Pen2 pdfClone = new Pen2(pdfElement, 0.5f);
        sClone.SetFallbackResolver(pdfClone);
        sClone.GetCache().AssignBrushes(pdfClone);
        CloneableNode pdfCloneBorderMeta = new ColorStyle((DeviceColor)pdfTable);
        // With both band kinds on, column bands win and row bands fill only cells the column bands
        // left empty; the last column is left out of column banding when allowResize is set.
        if (this.GetOwner().showRowHeaders && this.GetOwner().enabled)
        {
            if (!this.GetOwner().allowResize || this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1)
            {
                sClone.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            }
            if (sClone.GetFallbackCodec() == null)
            {
                sClone.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
            }
        }
        else
        {
            // Only one band kind on. A header row without showBorder gets the plain fill instead
            // of an alternating one.
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().allowResize || this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1)
                {
                    sClone.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sClone.SetFallbackCodec(pdfCloneBorderMeta);
                }
                else
                {
                    sClone.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
            }
        }
        // The last row with showCaptions drops row bands, keeps column bands, toggles the weight
        // and gets a top line in the border color.
        if (this.styleRow == this.GetOwner().GetRows().GetCount() - 1 && this.GetOwner().showCaptions)
        {
            sClone.SetFallbackCodec(null);
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().allowResize || this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1)
                {
                    sClone.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
            }
            sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sClone.GetCache().SetLineBrush(new Pen2(pdfElement));
        }
        // Column 0 with wrapText is emphasized unless it lies in the emphasized last row.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
        // The last column with allowResize loses column banding, keeps row banding and is
        // emphasized.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sClone.SetFallbackCodec(null);
                if (this.GetOwner().enabled)
                {
                    sClone.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
                sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
    }

    /// <summary>
    /// Lines only, no fills: edges start with a Color.Empty pen, alpha 0, and only chosen edges get
    /// the thin colored pen.
    /// </summary>
    private void ApplyPlain2(System.Drawing.Color pdfElement)
    {
        ComponentHost sTable = new ComponentHost();
        sTable.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sTable);
        Pen2 sClone = new Pen2(pdfElement, 0.5f);
        Pen2 pdfClone = new Pen2(System.Drawing.Color.Empty);
        sTable.GetCache().AssignBrushes(pdfClone);
        sTable.GetCache().SetLineBrush(sClone);
        bool headerEdges = false;
        // Header cells with showBorder get a toggled weight and colored edges, with side edges
        // drawn only under column banding and dropped on an emphasized first or last column.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                if (this.styleColumn != 0 || !this.GetOwner().wrapText)
                {
                    if (this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1 || !this.GetOwner().allowResize)
                    {
                        sTable.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                        headerEdges = true;
                        sTable.GetCache().AssignBrushes(sClone);
                        sTable.GetCache().SetBackBrush(pdfClone);
                        sTable.GetCache().SetForeBrush(pdfClone);
                        if (this.GetOwner().showRowHeaders)
                        {
                            sTable.GetCache().SetBackBrush(sClone);
                            sTable.GetCache().SetForeBrush(sClone);
                        }
                        if (this.GetOwner().wrapText && this.styleColumn == 0)
                        {
                            sTable.GetCache().SetBackBrush(pdfClone);
                        }
                        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
                        {
                            sTable.GetCache().SetForeBrush(pdfClone);
                        }
                    }
                }
            }
        }
        // Except on such header cells, the edges are reset to the empty pen before the row and
        // column rules below.
        if (!headerEdges)
        {
            sTable.GetCache().AssignBrushes(pdfClone);
        }
        // Row banding draws a top and bottom line on every row.
        if (this.GetOwner().enabled)
        {
            sTable.GetCache().SetLineBrush(sClone);
            sTable.GetCache().SetGridBrush(sClone);
        }
        // Column banding draws both side lines.
        if (this.GetOwner().showRowHeaders)
        {
            sTable.GetCache().SetBackBrush(sClone);
            sTable.GetCache().SetForeBrush(sClone);
        }
        // The last row always gets a bottom line; with showCaptions it also gets a top line and a
        // toggled weight.
        if (this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sTable.GetCache().SetGridBrush(sClone);
            if (this.GetOwner().showCaptions)
            {
                sTable.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                sTable.GetCache().SetLineBrush(sClone);
            }
        }
        // Column 0 with wrapText loses its left line and the last column with allowResize its
        // right line; both are emphasized outside the caption row.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sTable.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
            sTable.GetCache().SetBackBrush(pdfClone);
        }
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sTable.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
            sTable.GetCache().SetForeBrush(pdfClone);
        }
    }

    /// <summary>
    /// Band fills with empty edges by default; the first color draws separator lines and the second
    /// both the band fill and the light edges of filled cells.
    /// </summary>
    private void ApplyPlain3(System.Drawing.Color pdfElement, System.Drawing.Color pdfDmElement)
    {
        ComponentHost sElement = new ComponentHost();
        sElement.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sElement);
        Pen2 sTable = new Pen2(pdfElement, 0.5f);
        Pen2 sClone = new Pen2(System.Drawing.Color.Empty, 0.5f);
        CloneableNode pdfElementBorder = new ColorStyle((DeviceColor)pdfDmElement);
        Pen2 pdfElementMeta = new Pen2(pdfDmElement, 0.5f);
        sElement.GetCache().AssignBrushes(sClone);
        // Header row: column band fill with light edges and, with showBorder, a toggled weight and
        // a bottom line in the first color.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showRowHeaders)
            {
                sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfDmElement, this.styleColumn));
                if (sElement.GetFallbackCodec() != null)
                {
                    sElement.GetCache().AssignBrushes(pdfElementMeta);
                }
            }
            if (this.GetOwner().showBorder)
            {
                if (this.GetOwner().showBorder)
                {
                    if (this.styleColumn != 0 || !this.GetOwner().wrapText)
                    {
                        if (this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1 || !this.GetOwner().allowResize)
                        {
                            sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                        }
                    }
                }
                sElement.GetCache().SetGridBrush(sTable);
            }
        }
        // With both band kinds on, column bands win and row bands fill the rest.
        if (this.GetOwner().showRowHeaders && this.GetOwner().enabled)
        {
            sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfDmElement, this.styleColumn));
            if (sElement.GetFallbackCodec() == null)
            {
                sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfDmElement, this.styleRow));
            }
            // Column 1 with wrapText gets a left line that separates it from the emphasized first
            // column; other cells reset their edges.
            if (this.GetOwner().wrapText && this.styleColumn == 1)
            {
                sElement.GetCache().SetBackBrush(sTable);
            }
            else
            {
                sElement.GetCache().AssignBrushes(sClone);
            }
            // Row 0 under a showBorder header gets a top line.
            if (this.GetOwner().showBorder && this.styleRow == 0)
            {
                sElement.GetCache().SetLineBrush(sTable);
            }
        }
        else
        {
            // Only one band kind on; the same separator rules apply to filled cells.
            if (this.GetOwner().showRowHeaders)
            {
                sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfDmElement, this.styleColumn));
                if (sElement.GetFallbackCodec() != null)
                {
                    if (this.GetOwner().wrapText && this.styleColumn == 1)
                    {
                        sElement.GetCache().SetBackBrush(sTable);
                    }
                    else
                    {
                        sElement.GetCache().AssignBrushes(sClone);
                    }
                    if (this.GetOwner().showBorder && this.styleRow == 0)
                    {
                        sElement.GetCache().SetLineBrush(sTable);
                    }
                }
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sElement.SetFallbackCodec(pdfElementBorder);
                }
                else
                {
                    sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfDmElement, this.styleRow));
                }
                if (this.GetOwner().wrapText && this.styleColumn == 1)
                {
                    sElement.GetCache().SetBackBrush(sTable);
                }
                else
                {
                    sElement.GetCache().AssignBrushes(sClone);
                }
                if (this.GetOwner().showBorder && this.styleRow == 0)
                {
                    sElement.GetCache().SetLineBrush(sTable);
                }
            }
        }
        // Last row with showCaptions: row bands removed, column bands kept with light edges,
        // weight toggled.
        if (this.styleRow == this.GetOwner().GetRows().GetCount() - 1 && this.GetOwner().showCaptions)
        {
            sElement.SetFallbackCodec(null);
            sElement.GetCache().AssignBrushes(sClone);
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().allowResize || this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1)
                {
                    sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfDmElement, this.styleColumn));
                }
                if (sElement.GetFallbackCodec() != null)
                {
                    if (this.GetOwner().wrapText && this.styleColumn == 1)
                    {
                        sElement.GetCache().SetBackBrush(sTable);
                    }
                    else
                    {
                        sElement.GetCache().AssignBrushes(pdfElementMeta);
                    }
                }
            }
            sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
        }
        // Column 0 with wrapText gets a right line in the first color and is emphasized outside
        // the caption row.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
            sElement.GetCache().SetForeBrush(sTable);
        }
        // Last column with allowResize: row band only, light edges when filled, weight toggled,
        // and a top line on row 0 under a header.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sElement.SetFallbackCodec(null);
                sElement.GetCache().AssignBrushes(sClone);
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sElement.SetFallbackCodec(pdfElementBorder);
                }
                else
                {
                    sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfDmElement, this.styleRow));
                }
                if (sElement.GetFallbackCodec() != null)
                {
                    sElement.GetCache().AssignBrushes(pdfElementMeta);
                }
                sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                if (this.styleRow == 0 && this.GetOwner().showBorder)
                {
                    sElement.GetCache().SetLineBrush(sTable);
                }
            }
        }
    }

    /// <summary>
    /// One color for band fills and their edges, so a filled cell's border blends with its fill;
    /// edges start empty.
    /// </summary>
    private void ApplyPlain4(System.Drawing.Color pdfElement)
    {
        ComponentHost sDmElement = new ComponentHost();
        sDmElement.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sDmElement);
        CloneableNode sTable = new ColorStyle((DeviceColor)pdfElement);
        Pen2 sClone = new Pen2(pdfElement, 0.5f);
        Pen2 pdfClone = new Pen2(System.Drawing.Color.Empty);
        sDmElement.GetCache().AssignBrushes(pdfClone);
        // Header with showBorder: toggled weight and, under column banding, a filled band with
        // matching edges.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                if (this.GetOwner().showBorder)
                {
                    if (this.styleColumn != 0 || !this.GetOwner().wrapText)
                    {
                        if (this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1 || !this.GetOwner().allowResize)
                        {
                            sDmElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                        }
                    }
                }
                if (this.GetOwner().showRowHeaders)
                {
                    sDmElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfElement, this.styleColumn));
                    if (sDmElement.GetFallbackCodec() != null)
                    {
                        sDmElement.GetCache().AssignBrushes(sClone);
                    }
                }
            }
        }
        // With both band kinds on, column bands win and row bands fill the rest; any filled cell
        // gets matching edges.
        if (this.GetOwner().showRowHeaders && this.GetOwner().enabled)
        {
            sDmElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfElement, this.styleColumn));
            if (sDmElement.GetFallbackCodec() == null)
            {
                sDmElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfElement, this.styleRow));
            }
            if (sDmElement.GetFallbackCodec() != null)
            {
                sDmElement.GetCache().AssignBrushes(sClone);
            }
        }
        else
        {
            // Only one band kind on; a header without showBorder gets the plain fill.
            if (this.GetOwner().showRowHeaders)
            {
                sDmElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfElement, this.styleColumn));
                if (sDmElement.GetFallbackCodec() != null)
                {
                    sDmElement.GetCache().AssignBrushes(sClone);
                }
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sDmElement.SetFallbackCodec(sTable);
                }
                else
                {
                    sDmElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfElement, this.styleRow));
                }
                if (sDmElement.GetFallbackCodec() != null)
                {
                    sDmElement.GetCache().AssignBrushes(sClone);
                }
            }
        }
        // Last row with showCaptions: only column bands survive, and the weight is toggled.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sDmElement.SetFallbackCodec(null);
            sDmElement.GetCache().AssignBrushes(pdfClone);
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().allowResize || this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1)
                {
                    sDmElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfElement, this.styleColumn));
                }
                if (sDmElement.GetFallbackCodec() != null)
                {
                    sDmElement.GetCache().AssignBrushes(sClone);
                }
            }
            sDmElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
        }
        // Column 0 with wrapText is emphasized outside the caption row.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sDmElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
        // Last column with allowResize: row band only, matching edges when filled, weight toggled.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sDmElement.SetFallbackCodec(null);
                sDmElement.GetCache().AssignBrushes(pdfClone);
                if (this.GetOwner().enabled)
                {
                    if (this.styleRow < 0 && !this.GetOwner().showBorder)
                    {
                        sDmElement.SetFallbackCodec(sTable);
                    }
                    else
                    {
                        sDmElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfElement, this.styleRow));
                    }
                    if (sDmElement.GetFallbackCodec() != null)
                    {
                        sDmElement.GetCache().AssignBrushes(sClone);
                    }
                }
                sDmElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
    }

    /// <summary>
    /// Like ApplyPlain3 but the emphasis is italic through ToItalic instead of a weight toggle.
    /// </summary>
    private void ApplyPlain5(System.Drawing.Color pdfElement, System.Drawing.Color pdfDmElement)
    {
        ComponentHost sElement = new ComponentHost();
        sElement.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sElement);
        CloneableNode pdfElementBorder = new ColorStyle((DeviceColor)pdfDmElement);
        Pen2 sTable = new Pen2(pdfElement, 0.5f);
        Pen2 pdfElementMeta = new Pen2(System.Drawing.Color.Empty);
        sElement.GetCache().AssignBrushes(pdfElementMeta);
        // Header with showBorder: italic text and a bottom line in the first color.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                if (this.GetOwner().showBorder)
                {
                    if (this.styleColumn != 0 || !this.GetOwner().wrapText)
                    {
                        if (this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1 || !this.GetOwner().allowResize)
                        {
                            sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                        }
                    }
                }
                sElement.GetCache().SetGridBrush(sTable);
            }
        }
        // Header cells with showBorder are kept out of column banding so they stay unfilled.
        if (this.GetOwner().showRowHeaders && this.GetOwner().enabled)
        {
            if (!this.GetOwner().showBorder || this.styleRow >= 0)
            {
                sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfDmElement, this.styleColumn));
            }
            if (sElement.GetFallbackCodec() == null)
            {
                sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfDmElement, this.styleRow));
            }
            if (sElement.GetFallbackCodec() != null)
            {
                if (this.GetOwner().wrapText && this.styleColumn == 1)
                {
                    sElement.GetCache().SetBackBrush(sTable);
                }
                else
                {
                    sElement.GetCache().AssignBrushes(pdfElementMeta);
                }
                if (this.GetOwner().showBorder && this.styleRow == 0)
                {
                    sElement.GetCache().SetLineBrush(sTable);
                }
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().showBorder || this.styleRow >= 0)
                {
                    sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfDmElement, this.styleColumn));
                }
                if (sElement.GetFallbackCodec() != null)
                {
                    if (this.GetOwner().wrapText && this.styleColumn == 1)
                    {
                        sElement.GetCache().SetBackBrush(sTable);
                    }
                    else
                    {
                        sElement.GetCache().AssignBrushes(pdfElementMeta);
                    }
                    if (this.GetOwner().showBorder && this.styleRow == 0)
                    {
                        sElement.GetCache().SetLineBrush(sTable);
                    }
                }
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sElement.SetFallbackCodec(pdfElementBorder);
                }
                else
                {
                    sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfDmElement, this.styleRow));
                }
                if (sElement.GetFallbackCodec() != null)
                {
                    if (this.GetOwner().wrapText && this.styleColumn == 1)
                    {
                        sElement.GetCache().SetBackBrush(sTable);
                    }
                    else
                    {
                        sElement.GetCache().AssignBrushes(pdfElementMeta);
                    }
                    if (this.GetOwner().showBorder && this.styleRow == 0)
                    {
                        sElement.GetCache().SetLineBrush(sTable);
                    }
                }
            }
        }
        // Last row with showCaptions: no fill, empty edges, italic text and a top line.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sElement.SetFallbackCodec(null);
            sElement.GetCache().AssignBrushes(pdfElementMeta);
            sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sElement.GetCache().SetLineBrush(sTable);
        }
        // Column 0 with wrapText: no fill, italic, a right line, and a top line on row 0.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sElement.GetCache().AssignBrushes(pdfElementMeta);
                sElement.SetFallbackCodec(null);
                sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                sElement.GetCache().SetForeBrush(sTable);
                if (this.styleRow == 0)
                {
                    sElement.GetCache().SetLineBrush(sTable);
                }
            }
        }
        // Last column with allowResize: no fill, italic, and a left line.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sElement.SetFallbackCodec(null);
                sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                sElement.GetCache().SetBackBrush(sTable);
            }
        }
    }

    /// <summary>
    /// Thin grid in the first color; the header's bottom line and the last row's top line use the
    /// second color, and weights are toggled on the header, caption row and emphasized columns.
    /// </summary>
    private void ApplyGrid1Light(System.Drawing.Color pdfElement, System.Drawing.Color pdfTable)
    {
        ComponentHost sClone = new ComponentHost();
        sClone.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sClone);
        // Every edge starts with the thin first-color pen.
        sClone.GetCache().AssignBrushes(new Pen2(pdfElement, 0.5f));
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                if (this.GetOwner().showBorder)
                {
                    if (this.styleColumn != 0 || !this.GetOwner().wrapText)
                    {
                        if (this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1 || !this.GetOwner().allowResize)
                        {
                            sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                        }
                    }
                }
                sClone.GetCache().SetGridBrush(new Pen2(pdfTable));
            }
        }
        // Last row with showCaptions: top line in the second color and toggled weight.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sClone.GetCache().SetLineBrush(new Pen2(pdfTable));
            sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
        }
        // First and last columns with their flags are emphasized outside the caption row.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
    }

    /// <summary>
    /// Thin inner grid with bands in the second color; column 0 drops its left edge and the last
    /// column its right edge, so there are no outer sides.
    /// </summary>
    private void ApplyGrid2(System.Drawing.Color pdfElement, System.Drawing.Color pdfTable)
    {
        ComponentHost sDmElement = new ComponentHost();
        sDmElement.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sDmElement);
        sDmElement.GetCache().AssignBrushes(new Pen2(pdfElement, 0.5f));
        Pen2 sTableMeta = new Pen2(System.Drawing.Color.Empty);
        CloneableNode pdfDmElement = new ColorStyle((DeviceColor)pdfTable);
        // With a single column only the left edge is dropped, since the else-if stops at column 0.
        if (this.styleColumn == 0)
        {
            sDmElement.GetCache().SetBackBrush(sTableMeta);
        }
        else if (this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            sDmElement.GetCache().SetForeBrush(sTableMeta);
        }
        // Header with showBorder: toggled weight, empty edges and a bottom line in the first
        // color.
        if (this.styleRow < 0 && this.GetOwner().showBorder)
        {
            if (this.GetOwner().showBorder)
            {
                if (this.styleColumn != 0 || !this.GetOwner().wrapText)
                {
                    if (this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1 || !this.GetOwner().allowResize)
                    {
                        sDmElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                    }
                }
            }
            sDmElement.GetCache().AssignBrushes(sTableMeta);
            sDmElement.GetCache().SetGridBrush(new Pen2(pdfElement));
        }
        // Header cells with showBorder stay out of column banding; row bands fill what column
        // bands left empty.
        if (this.GetOwner().showRowHeaders && this.GetOwner().enabled)
        {
            if (!this.GetOwner().showBorder || this.styleRow >= 0)
            {
                sDmElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            }
            if (sDmElement.GetFallbackCodec() == null)
            {
                sDmElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().showBorder || this.styleRow >= 0)
                {
                    sDmElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sDmElement.SetFallbackCodec(pdfDmElement);
                }
                else
                {
                    sDmElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
            }
        }
        // Last row with showCaptions: toggled weight, empty edges, a top line and no fill.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sDmElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sDmElement.GetCache().AssignBrushes(sTableMeta);
            sDmElement.GetCache().SetLineBrush(new Pen2(pdfElement));
            sDmElement.SetFallbackCodec(null);
        }
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sDmElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
        // Last column with allowResize: row band only, empty edges and toggled weight.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sDmElement.SetFallbackCodec(null);
                sDmElement.GetCache().AssignBrushes(sTableMeta);
                if (this.GetOwner().enabled)
                {
                    if (this.styleRow < 0 && !this.GetOwner().showBorder)
                    {
                        sDmElement.SetFallbackCodec(pdfDmElement);
                    }
                    else
                    {
                        sDmElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                    }
                }
                sDmElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
    }

    /// <summary>
    /// Thin grid with bands in the second color; the header with showBorder loses its edges, and
    /// the first and last columns with their flags are italic and unfilled.
    /// </summary>
    private void ApplyGrid3(System.Drawing.Color pdfElement, System.Drawing.Color pdfTable)
    {
        ComponentHost sElement = new ComponentHost();
        sElement.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sElement);
        Pen2 sTable = new Pen2(pdfElement, 0.5f);
        sElement.GetCache().AssignBrushes(sTable);
        Pen2 sClone = new Pen2(System.Drawing.Color.Empty);
        CloneableNode pdfTableBorder = new ColorStyle((DeviceColor)pdfTable);
        // Header with showBorder: toggled weight and empty edges.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                sElement.GetCache().AssignBrushes(sClone);
            }
        }
        if (this.GetOwner().enabled && this.GetOwner().showRowHeaders)
        {
            sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            if (sElement.GetFallbackCodec() == null)
            {
                sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
            }
            // Header cells with showBorder get no fill under both band kinds.
            if (this.GetOwner().showBorder && this.styleRow < 0)
            {
                sElement.SetFallbackCodec(null);
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().showBorder || this.styleRow >= 0)
                {
                    sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sElement.SetFallbackCodec(pdfTableBorder);
                }
                else
                {
                    sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
            }
        }
        // Last row with showCaptions: empty edges, no fill and toggled weight.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sElement.GetCache().AssignBrushes(sClone);
            sElement.SetFallbackCodec(null);
            sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
        }
        // Column 0 with wrapText: italic outside the header, no fill and no edges except a top
        // line on row 0; in the caption row it keeps only a top line.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                if (!this.GetOwner().showBorder || this.styleRow >= 0)
                {
                    sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                }
                sElement.SetFallbackCodec(null);
                sElement.GetCache().AssignBrushes(sClone);
                if (this.styleRow == 0)
                {
                    sElement.GetCache().SetLineBrush(sTable);
                }
            }
            else
            {
                sElement.GetCache().SetLineBrush(sTable);
            }
        }
        // Last column with allowResize follows the same rules as column 0.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sElement.SetFallbackCodec(null);
                sElement.GetCache().AssignBrushes(sClone);
                if (!this.GetOwner().showBorder || this.styleRow >= 0)
                {
                    sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                }
                if (this.styleRow == 0)
                {
                    sElement.GetCache().SetLineBrush(sTable);
                }
            }
            else
            {
                sElement.GetCache().SetLineBrush(sTable);
            }
        }
    }

    /// <summary>
    /// Grid in the first color with bands in the second; the header with showBorder is filled with
    /// the accent color, has a white codec and accent-colored side edges.
    /// </summary>
    private void ApplyGrid4(System.Drawing.Color pdfElement, System.Drawing.Color pdfTable, System.Drawing.Color accentColor)
    {
        ComponentHost sMeta = new ComponentHost();
        sMeta.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sMeta);
        Pen2 pdfTableMeta = new Pen2(pdfElement, 0.5f);
        Pen2 accentPen = new Pen2(accentColor, 0.5f);
        CloneableNode bandFill = new ColorStyle((DeviceColor)pdfTable);
        CloneableNode accentFill = new ColorStyle((DeviceColor)accentColor);
        // Opaque white fill used as the header codec.
        CloneableNode sDmElement = new ColorStyle((DeviceColor)System.Drawing.Color.FromArgb(255, 255, 255, 255));
        sMeta.GetCache().AssignBrushes(pdfTableMeta);
        // Header toggles weight unless it is an emphasized first or last column.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                if (this.GetOwner().showBorder)
                {
                    if (this.styleColumn != 0 || !this.GetOwner().wrapText)
                    {
                        if (this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1 || !this.GetOwner().allowResize)
                        {
                            sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                        }
                    }
                }
                sMeta.SetFallbackCodec(accentFill);
                sMeta.SetCodec(sDmElement);
                sMeta.GetCache().SetBackBrush(accentPen);
                sMeta.GetCache().SetForeBrush(accentPen);
            }
        }
        // Column 0 with wrapText is emphasized; in the caption row it keeps a top line in the grid
        // color instead.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
            else
            {
                sMeta.GetCache().SetLineBrush(pdfTableMeta);
            }
        }
        // With both band kinds on, column bands win, row bands fill the rest, and a showBorder
        // header keeps the accent fill.
        if (this.GetOwner().showRowHeaders && this.GetOwner().enabled)
        {
            sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            if (sMeta.GetFallbackCodec() == null)
            {
                sMeta.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
            }
            if (this.GetOwner().showBorder && this.styleRow < 0)
            {
                sMeta.SetFallbackCodec(accentFill);
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().showBorder || this.styleRow >= 0)
                {
                    sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
            }
            // Only row banding: the header takes the accent fill with showBorder, or the band fill
            // without it.
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0)
                {
                    if (this.GetOwner().showBorder)
                    {
                        sMeta.SetFallbackCodec(accentFill);
                    }
                    else
                    {
                        sMeta.SetFallbackCodec(bandFill);
                    }
                }
                else
                {
                    sMeta.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
            }
        }
        // Last row with showCaptions: column bands only, toggled weight, accent-colored sides and
        // a top line in the first color.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sMeta.SetFallbackCodec(null);
            sMeta.GetCache().AssignBrushes(pdfTableMeta);
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().allowResize || this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1)
                {
                    sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
                if (sMeta.GetFallbackCodec() != null)
                {
                    sMeta.GetCache().AssignBrushes(pdfTableMeta);
                }
            }
            sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sMeta.GetCache().SetBackBrush(accentPen);
            sMeta.GetCache().SetForeBrush(accentPen);
            sMeta.GetCache().SetLineBrush(new Pen2(pdfElement));
        }
        // Last column with allowResize: row band only, the header keeps its accent or band fill,
        // weight toggled.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sMeta.SetFallbackCodec(null);
                if (this.GetOwner().enabled)
                {
                    sMeta.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
                if (this.styleRow < 0)
                {
                    if (this.GetOwner().showBorder)
                    {
                        sMeta.SetFallbackCodec(accentFill);
                    }
                    else
                    {
                        sMeta.SetFallbackCodec(bandFill);
                    }
                }
                sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
    }

    /// <summary>
    /// Every cell starts with the light fill and thin white edges; the header, caption row and
    /// emphasized first and last columns switch to the dark fill with a white codec, and bands use
    /// the middle color.
    /// </summary>
    private void ApplyGrid5Dark(System.Drawing.Color pdfElement, System.Drawing.Color pdfTable, System.Drawing.Color lightColor)
    {
        ComponentHost sMeta = new ComponentHost();
        sMeta.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sMeta);
        Pen2 whitePen = new Pen2(System.Drawing.Color.FromArgb(255, 255, 255, 255), 0.5f);
        Pen2 pdfTableMeta = new Pen2(pdfElement, 0.5f);
        CloneableNode darkFill = new ColorStyle((DeviceColor)pdfElement);
        CloneableNode bandFill = new ColorStyle((DeviceColor)pdfTable);
        CloneableNode lightFill = new ColorStyle((DeviceColor)lightColor);
        CloneableNode whiteFill = new ColorStyle((DeviceColor)System.Drawing.Color.FromArgb(255, 255, 255, 255));
        sMeta.GetCache().AssignBrushes(whitePen);
        sMeta.SetFallbackCodec(lightFill);
        sMeta.SetFallbackResolver(whitePen);
        // Header with showBorder: toggled weight, dark fill, white codec and dark side edges.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                sMeta.SetFallbackCodec(darkFill);
                sMeta.SetCodec(whiteFill);
                sMeta.GetCache().SetBackBrush(pdfTableMeta);
                sMeta.GetCache().SetForeBrush(pdfTableMeta);
            }
        }
        // Bands fill where they apply; the header keeps the dark fill, and cells no band covers
        // return to the light fill.
        if (this.GetOwner().enabled && this.GetOwner().showRowHeaders)
        {
            sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            if (sMeta.GetFallbackCodec() == null)
            {
                sMeta.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
            }
            // The header's dark fill is set again here because the band calls above replaced it.
            if (this.styleRow < 0 && this.GetOwner().showBorder)
            {
                sMeta.SetFallbackCodec(darkFill);
            }
            if (sMeta.GetFallbackCodec() == null)
            {
                sMeta.SetFallbackCodec(lightFill);
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                if (this.styleRow < 0 && this.GetOwner().showBorder)
                {
                    sMeta.SetFallbackCodec(darkFill);
                }
                if (sMeta.GetFallbackCodec() == null)
                {
                    sMeta.SetFallbackCodec(lightFill);
                }
            }
            // Only row banding: a header without showBorder gets the band fill.
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sMeta.SetFallbackCodec(bandFill);
                }
                else
                {
                    sMeta.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                    if (this.styleRow < 0 && this.GetOwner().showBorder)
                    {
                        sMeta.SetFallbackCodec(darkFill);
                    }
                    if (sMeta.GetFallbackCodec() == null)
                    {
                        sMeta.SetFallbackCodec(lightFill);
                    }
                }
            }
        }
        // Last row with showCaptions: toggled weight, dark fill, white codec and dark side edges.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sMeta.SetFallbackCodec(darkFill);
            sMeta.SetCodec(whiteFill);
            sMeta.GetCache().SetBackBrush(pdfTableMeta);
            sMeta.GetCache().SetForeBrush(pdfTableMeta);
        }
        // First and last columns with their flags take the dark fill and white codec outside the
        // caption row.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                sMeta.SetFallbackCodec(darkFill);
                sMeta.SetCodec(whiteFill);
            }
        }
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                sMeta.SetFallbackCodec(darkFill);
                sMeta.SetCodec(whiteFill);
            }
        }
    }

    /// <summary>
    /// Thin grid in the first color, with the third color as the codec of every cell and bands in
    /// the second color.
    /// </summary>
    private void ApplyGrid6Colorful(System.Drawing.Color pdfElement, System.Drawing.Color pdfTable, System.Drawing.Color textColor)
    {
        ComponentHost sMeta = new ComponentHost();
        sMeta.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sMeta);
        Pen2 pdfTableMeta = new Pen2(pdfElement, 0.5f);
        CloneableNode textFill = new ColorStyle((DeviceColor)textColor);
        CloneableNode bandFill = new ColorStyle((DeviceColor)pdfTable);
        sMeta.GetCache().AssignBrushes(pdfTableMeta);
        sMeta.SetCodec(textFill);
        // Header with showBorder: toggled weight, a bottom line and, under column banding, a band
        // fill.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                if (this.GetOwner().showBorder)
                {
                    if (this.styleColumn != 0 || !this.GetOwner().wrapText)
                    {
                        if (this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1 || !this.GetOwner().allowResize)
                        {
                            sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                        }
                    }
                }
                sMeta.GetCache().SetGridBrush(new Pen2(pdfElement));
                if (this.GetOwner().showRowHeaders)
                {
                    sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
            }
        }
        // Column bands win and row bands fill the rest; a header without showBorder gets the plain
        // band fill.
        if (this.GetOwner().showRowHeaders && this.GetOwner().enabled)
        {
            sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            if (sMeta.GetFallbackCodec() == null)
            {
                sMeta.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sMeta.SetFallbackCodec(bandFill);
                }
                else
                {
                    sMeta.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
            }
        }
        // Column 0 with wrapText is emphasized outside the caption row.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
        // Last column with allowResize: row band only, toggled weight and a top line on row 0; in
        // the caption row only the top line.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sMeta.SetFallbackCodec(null);
                if (this.GetOwner().enabled)
                {
                    if (this.styleRow < 0 && !this.GetOwner().showBorder)
                    {
                        sMeta.SetFallbackCodec(bandFill);
                    }
                    else
                    {
                        sMeta.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                    }
                }
                sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                if (this.styleRow == 0)
                {
                    sMeta.GetCache().SetLineBrush(pdfTableMeta);
                }
            }
            else
            {
                sMeta.GetCache().SetLineBrush(pdfTableMeta);
            }
        }
        // Last row with showCaptions runs last, so it overrides the column rules: column bands
        // only, toggled weight and a top line.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sMeta.SetFallbackCodec(null);
            sMeta.GetCache().AssignBrushes(pdfTableMeta);
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().allowResize || this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1)
                {
                    sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
                if (sMeta.GetFallbackCodec() != null)
                {
                    sMeta.GetCache().AssignBrushes(pdfTableMeta);
                }
            }
            sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sMeta.GetCache().SetLineBrush(new Pen2(pdfElement));
        }
    }

    /// <summary>
    /// Like ApplyGrid3 with the third color as the codec of every cell; the header has white edges
    /// and a bottom line, and the first and last columns are italic without fill.
    /// </summary>
    private void ApplyGrid7Colorful(System.Drawing.Color pdfElement, System.Drawing.Color pdfTable, System.Drawing.Color textColor)
    {
        ComponentHost sElement = new ComponentHost();
        sElement.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sElement);
        Pen2 sTable = new Pen2(pdfElement, 0.5f);
        Pen2 pdfElementMeta = new Pen2(System.Drawing.Color.Empty);
        CloneableNode textFill = new ColorStyle((DeviceColor)textColor);
        CloneableNode sClone = new ColorStyle((DeviceColor)pdfTable);
        sElement.GetCache().AssignBrushes(sTable);
        sElement.SetCodec(textFill);
        // Header with showBorder: toggled weight, a bottom line in the first color and white
        // edges.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                sElement.GetCache().SetGridBrush(new Pen2(pdfElement));
                sElement.GetCache().AssignBrushes(new Pen2(System.Drawing.Color.FromArgb(255, 255, 255, 255), 0.5f));
            }
        }
        // Header cells with showBorder stay out of column banding; row bands fill what is left.
        if (this.GetOwner().showRowHeaders && this.GetOwner().enabled)
        {
            if (!this.GetOwner().showBorder || this.styleRow >= 0)
            {
                sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            }
            if (sElement.GetFallbackCodec() == null)
            {
                sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().showBorder || this.styleRow >= 0)
                {
                    sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sElement.SetFallbackCodec(sClone);
                }
                else
                {
                    sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
            }
        }
        // Last row with showCaptions: toggled weight, empty edges and no fill.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sElement.GetCache().AssignBrushes(new Pen2(System.Drawing.Color.Empty));
            sElement.SetFallbackCodec(null);
        }
        // Column 0 with wrapText: italic outside the header, no fill, empty edges and a top line
        // on row 0; in the caption row only the top line.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                if (!this.GetOwner().showBorder || this.styleRow >= 0)
                {
                    sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                }
                sElement.SetFallbackCodec(null);
                sElement.GetCache().AssignBrushes(pdfElementMeta);
                if (this.styleRow == 0)
                {
                    sElement.GetCache().SetLineBrush(sTable);
                }
            }
            else
            {
                sElement.GetCache().SetLineBrush(sTable);
            }
        }
        // Last column with allowResize follows the same rules as column 0.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sElement.SetFallbackCodec(null);
                sElement.GetCache().AssignBrushes(pdfElementMeta);
                if (!this.GetOwner().showBorder || this.styleRow >= 0)
                {
                    sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                }
                if (this.styleRow == 0)
                {
                    sElement.GetCache().SetLineBrush(sTable);
                }
            }
            else
            {
                sElement.GetCache().SetLineBrush(sTable);
            }
        }
    }

    /// <summary>
    /// No edges by default; the header's bottom line and the last row's top line use the first
    /// color, and bands use the second.
    /// </summary>
    private void ApplyList1Light(System.Drawing.Color pdfElement, System.Drawing.Color pdfTable)
    {
        ComponentHost sClone = new ComponentHost();
        sClone.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sClone);
        Pen2 sTable = new Pen2(System.Drawing.Color.Empty);
        Pen2 pdfTableMeta = new Pen2(pdfElement);
        CloneableNode pdfElementBorder = new ColorStyle((DeviceColor)pdfTable);
        sClone.GetCache().AssignBrushes(sTable);
        sClone.SetFallbackResolver(sTable);
        // Header with showBorder: toggled weight, a bottom line and, under column banding, a band
        // fill.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                if (this.GetOwner().showBorder)
                {
                    if (this.styleColumn != 0 || !this.GetOwner().wrapText)
                    {
                        if (this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1 || !this.GetOwner().allowResize)
                        {
                            sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                        }
                    }
                }
                sClone.GetCache().SetGridBrush(pdfTableMeta);
                if (this.GetOwner().showRowHeaders)
                {
                    sClone.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
            }
        }
        // Column bands win and row bands fill the rest; a header without showBorder gets the plain
        // band fill.
        if (this.GetOwner().enabled && this.GetOwner().showRowHeaders)
        {
            sClone.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            if (sClone.GetFallbackCodec() == null)
            {
                sClone.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                sClone.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sClone.SetFallbackCodec(pdfElementBorder);
                }
                else
                {
                    sClone.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
            }
        }
        // Last row with showCaptions: column bands only, toggled weight and a top line.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sClone.SetFallbackCodec(null);
            sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sClone.GetCache().SetLineBrush(pdfTableMeta);
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().allowResize || this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1)
                {
                    sClone.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
            }
        }
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
        // Last column with allowResize: row band only and toggled weight.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sClone.SetFallbackCodec(null);
                if (this.GetOwner().enabled)
                {
                    if (this.styleRow < 0 && !this.GetOwner().showBorder)
                    {
                        sClone.SetFallbackCodec(pdfElementBorder);
                    }
                    else
                    {
                        sClone.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                    }
                }
                sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
    }

    /// <summary>
    /// Thin horizontal lines on top and bottom of every cell with empty side edges; bands use the
    /// second color.
    /// </summary>
    private void ApplyList2(System.Drawing.Color pdfElement, System.Drawing.Color pdfDmElement)
    {
        ComponentHost sClone = new ComponentHost();
        sClone.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sClone);
        Pen2 sTable = new Pen2(System.Drawing.Color.Empty);
        Pen2 pdfElementMeta = new Pen2(pdfElement, 0.5f);
        CloneableNode pdfClone = new ColorStyle((DeviceColor)pdfDmElement);
        sClone.GetCache().AssignBrushes(pdfElementMeta);
        sClone.GetCache().SetBackBrush(sTable);
        sClone.GetCache().SetForeBrush(sTable);
        // Header with showBorder: toggled weight and, under column banding, a band fill.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                if (this.GetOwner().showRowHeaders)
                {
                    sClone.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfDmElement, this.styleColumn));
                }
            }
        }
        // Column bands win and row bands fill the rest; a header without showBorder gets the plain
        // band fill.
        if (this.GetOwner().showRowHeaders && this.GetOwner().enabled)
        {
            sClone.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfDmElement, this.styleColumn));
            if (sClone.GetFallbackCodec() == null)
            {
                sClone.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfDmElement, this.styleRow));
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                sClone.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfDmElement, this.styleColumn));
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sClone.SetFallbackCodec(pdfClone);
                }
                else
                {
                    sClone.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfDmElement, this.styleRow));
                }
            }
        }
        // Last row with showCaptions: column bands only and toggled weight.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sClone.SetFallbackCodec(null);
            if (this.GetOwner().showRowHeaders)
            {
                sClone.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfDmElement, this.styleColumn));
            }
            sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
        }
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
        // Last column with allowResize: row band only and toggled weight.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sClone.SetFallbackCodec(null);
                if (this.GetOwner().enabled)
                {
                    if (this.styleRow < 0 && !this.GetOwner().showBorder)
                    {
                        sClone.SetFallbackCodec(pdfClone);
                    }
                    else
                    {
                        sClone.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfDmElement, this.styleRow));
                    }
                }
                sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
    }

    /// <summary>
    /// Outline box in one color: outer side lines, a top line on the first row and a bottom line on
    /// the last, with the header filled in the color and a white codec.
    /// </summary>
    private void ApplyList3(System.Drawing.Color pdfElement)
    {
        ComponentHost sClone = new ComponentHost();
        sClone.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sClone);
        Pen2 pdfTable = new Pen2(pdfElement, 0.5f);
        CloneableNode sElement = new ColorStyle((DeviceColor)pdfElement);
        CloneableNode sTable = new ColorStyle((DeviceColor)System.Drawing.Color.FromArgb(255, 255, 255, 255));
        Pen2 sDmElement = new Pen2(System.Drawing.Color.Empty);
        // All edges start empty; column 0 gets a left line and the last column a right line.
        sClone.GetCache().AssignBrushes(sDmElement);
        if (this.styleColumn == 0)
        {
            sClone.GetCache().SetBackBrush(pdfTable);
        }
        else
        {
            if (this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
            {
                sClone.GetCache().SetForeBrush(pdfTable);
            }
        }
        // When a header is shown, its row carries the top line; otherwise row 0 does.
        if (this.GetOwner().GetOptions().GetFlattened())
        {
            if (this.styleRow < 0)
            {
                sClone.GetCache().SetLineBrush(pdfTable);
            }
        }
        else
        {
            if (this.styleRow == 0)
            {
                sClone.GetCache().SetLineBrush(pdfTable);
            }
        }
        // The last row gets a bottom line.
        if (this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sClone.GetCache().SetGridBrush(pdfTable);
        }
        // Header with showBorder: toggled weight, a top line, a filled background and a white
        // codec.
        if (this.styleRow < 0 && this.GetOwner().showBorder)
        {
            sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sClone.GetCache().SetLineBrush(pdfTable);
            sClone.SetFallbackCodec(sElement);
            sClone.SetCodec(sTable);
        }
        // Row banding adds a top line to every row, and column banding a left line to every cell.
        if (this.GetOwner().enabled)
        {
            sClone.GetCache().SetLineBrush(pdfTable);
        }
        if (this.GetOwner().showRowHeaders)
        {
            sClone.GetCache().SetBackBrush(pdfTable);
        }
        // Last row with showCaptions: toggled weight and a top line.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sClone.GetCache().SetLineBrush(new Pen2(pdfElement));
        }
        // Column 0 with wrapText is emphasized outside the caption row, except on a showBorder
        // header whose weight was already toggled.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                if (this.GetOwner().showBorder)
                {
                    if (this.styleRow >= 0)
                    {
                        sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                    }
                }
                else
                {
                    sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                }
            }
        }
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                if (this.GetOwner().showBorder)
                {
                    if (this.styleRow >= 0)
                    {
                        sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                    }
                }
                else
                {
                    sClone.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                }
            }
        }
    }

    /// <summary>
    /// Horizontal lines in the first color plus outer side lines; the header with showBorder is
    /// filled with the second color, has a white codec and matching edges; bands use the third
    /// color.
    /// </summary>
    private void ApplyList4(System.Drawing.Color pdfElement, System.Drawing.Color pdfDmElement, System.Drawing.Color pdfTable)
    {
        ComponentHost sMeta = new ComponentHost();
        sMeta.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sMeta);
        Pen2 pdfTableMeta = new Pen2(pdfElement, 0.5f);
        CloneableNode pdfClone = new ColorStyle((DeviceColor)pdfDmElement);
        CloneableNode sDmElement = new ColorStyle((DeviceColor)System.Drawing.Color.FromArgb(255, 255, 255, 255));
        Pen2 sMetaElement = new Pen2(System.Drawing.Color.Empty);
        CloneableNode sTable = new ColorStyle((DeviceColor)pdfTable);
        // All edges start empty; column 0 gets a left line and the last column a right line.
        sMeta.GetCache().AssignBrushes(sMetaElement);
        if (this.styleColumn == 0)
        {
            sMeta.GetCache().SetBackBrush(pdfTableMeta);
        }
        else
        {
            if (this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
            {
                sMeta.GetCache().SetForeBrush(pdfTableMeta);
            }
        }
        // Every cell gets top and bottom lines.
        sMeta.GetCache().SetLineBrush(pdfTableMeta);
        sMeta.GetCache().SetGridBrush(pdfTableMeta);
        // Header with showBorder: toggled weight, edges in the header color, header fill and white
        // codec.
        if (this.styleRow < 0 && this.GetOwner().showBorder)
        {
            sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sMeta.GetCache().AssignBrushes(new Pen2(pdfDmElement, 0.5f));
            sMeta.SetFallbackCodec(pdfClone);
            sMeta.SetCodec(sDmElement);
        }
        // Column bands skip an allowResize last column; a showBorder header keeps its header fill;
        // row bands fill the rest.
        if (this.GetOwner().showRowHeaders && this.GetOwner().enabled)
        {
            if (!this.GetOwner().allowResize || this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1)
            {
                sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            }
            if (this.styleRow < 0 && this.GetOwner().showBorder)
            {
                sMeta.SetFallbackCodec(pdfClone);
            }
            if (sMeta.GetFallbackCodec() == null)
            {
                sMeta.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().allowResize || this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1)
                {
                    sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sMeta.SetFallbackCodec(sTable);
                }
                else
                {
                    sMeta.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
            }
            // The header fill is set again here because the row band call above replaced it.
            if (this.styleRow < 0 && this.GetOwner().showBorder)
            {
                sMeta.SetFallbackCodec(pdfClone);
            }
        }
        // Last row with showCaptions: toggled weight, a top line and column bands only.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sMeta.SetFallbackCodec(null);
            sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sMeta.GetCache().SetLineBrush(new Pen2(pdfElement));
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().allowResize || this.styleColumn != this.GetOwner().GetColumns().GetCount() - 1)
                {
                    sMeta.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
            }
        }
        // First and last columns with their flags are emphasized outside the caption row, except
        // on a showBorder header whose weight was already toggled.
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                if (this.GetOwner().showBorder)
                {
                    if (this.styleRow >= 0)
                    {
                        sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                    }
                }
                else
                {
                    sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                }
            }
        }
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                if (this.GetOwner().showBorder)
                {
                    if (this.styleRow >= 0)
                    {
                        sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                    }
                }
                else
                {
                    sMeta.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                }
            }
        }
    }

    /// <summary>
    /// Every cell is filled with the color and has a white codec and empty edges; white lines
    /// separate the header, the emphasized columns and bands.
    /// </summary>
    private void ApplyList5Dark(System.Drawing.Color pdfElement)
    {
        ComponentHost sElement = new ComponentHost();
        sElement.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sElement);
        CloneableNode sTable = new ColorStyle((DeviceColor)pdfElement);
        CloneableNode sClone = new ColorStyle((DeviceColor)System.Drawing.Color.FromArgb(255, 255, 255, 255));
        Pen2 pdfElementMeta = new Pen2(System.Drawing.Color.FromArgb(255, 255, 255, 255), 0.5f);
        Pen2 pdfTable = new Pen2(System.Drawing.Color.Empty, 0.5f);
        sElement.GetCache().AssignBrushes(new Pen2(System.Drawing.Color.Empty));
        sElement.SetFallbackCodec(sTable);
        sElement.SetCodec(sClone);
        // Header with showBorder: toggled weight, a 2-point white bottom line and, under column
        // banding, white side lines.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                sElement.GetCache().SetGridBrush(new Pen2(System.Drawing.Color.FromArgb(255, 255, 255, 255), 2f));
                if (this.GetOwner().showRowHeaders)
                {
                    sElement.GetCache().SetBackBrush(pdfElementMeta);
                    sElement.GetCache().SetForeBrush(pdfElementMeta);
                }
            }
        }
        // Column 0 with wrapText is emphasized and column 1 gets a white left line, both outside
        // the caption row.
        if (this.GetOwner().wrapText)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                if (this.styleColumn == 0)
                {
                    sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                }
                else
                {
                    if (this.styleColumn == 1)
                    {
                        sElement.GetCache().SetBackBrush(pdfElementMeta);
                    }
                }
            }
        }
        // Last column with allowResize: toggled weight and a white left line.
        if (this.GetOwner().allowResize)
        {
            if (this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
            {
                if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
                {
                    sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                    sElement.GetCache().SetBackBrush(pdfElementMeta);
                }
            }
        }
        // Row banding draws white top and bottom lines, and column banding white side lines.
        if (this.GetOwner().enabled)
        {
            sElement.GetCache().SetLineBrush(pdfElementMeta);
            sElement.GetCache().SetGridBrush(pdfElementMeta);
        }
        if (this.GetOwner().showRowHeaders)
        {
            sElement.GetCache().SetBackBrush(pdfElementMeta);
            sElement.GetCache().SetForeBrush(pdfElementMeta);
        }
        // Last row with showCaptions: toggled weight and a white top line; without a showBorder
        // header, an emphasized first or last column gets an empty top line instead.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sElement.GetCache().SetLineBrush(pdfElementMeta);
            if (!this.GetOwner().showBorder)
            {
                if (this.GetOwner().wrapText && this.styleColumn == 0)
                {
                    sElement.GetCache().SetLineBrush(pdfTable);
                }
                else
                {
                    if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
                    {
                        sElement.GetCache().SetLineBrush(pdfTable);
                    }
                }
            }
        }
    }

    /// <summary>
    /// The third color is the codec of every cell; lines appear under the header and at the last
    /// row, and bands use the second color.
    /// </summary>
    private void ApplyList6Colorful(System.Drawing.Color pdfElement, System.Drawing.Color pdfTable, System.Drawing.Color textColor)
    {
        ComponentHost sElement = new ComponentHost();
        sElement.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sElement);
        Pen2 sClone = new Pen2(System.Drawing.Color.Empty, 0.5f);
        Pen2 sTable = new Pen2(pdfElement, 0.5f);
        CloneableNode textFill = new ColorStyle((DeviceColor)textColor);
        CloneableNode pdfTableBorder = new ColorStyle((DeviceColor)pdfTable);
        // All edges start empty; the last row gets a bottom line.
        sElement.GetCache().AssignBrushes(sClone);
        sElement.SetCodec(textFill);
        if (this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sElement.GetCache().SetGridBrush(sTable);
        }
        // When a header is shown, its row carries the top line; otherwise row 0 does.
        if (this.GetOwner().GetOptions().GetFlattened())
        {
            if (this.styleRow < 0)
            {
                sElement.GetCache().SetLineBrush(sTable);
            }
        }
        else
        {
            if (this.styleRow == 0)
            {
                sElement.GetCache().SetLineBrush(sTable);
            }
        }
        // Header with showBorder: toggled weight, a bottom line and, under column banding, a band
        // fill.
        if (this.styleRow < 0 && this.GetOwner().showBorder)
        {
            sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sElement.GetCache().SetGridBrush(sTable);
            if (this.GetOwner().showRowHeaders)
            {
                sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            }
        }
        // Column bands win and row bands fill the rest; with one band kind, filled cells on row 0
        // get a top line.
        if (this.GetOwner().enabled && this.GetOwner().showRowHeaders)
        {
            sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            if (sElement.GetFallbackCodec() == null)
            {
                sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                if (sElement.GetFallbackCodec() != null && this.styleRow == 0)
                {
                    sElement.GetCache().SetLineBrush(sTable);
                }
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sElement.SetFallbackCodec(pdfTableBorder);
                }
                else
                {
                    sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
                if (sElement.GetFallbackCodec() != null && this.styleRow == 0)
                {
                    sElement.GetCache().SetLineBrush(sTable);
                }
            }
        }
        // Last row with showCaptions: column bands only, empty edges, toggled weight and a top
        // line.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sElement.SetFallbackCodec(null);
            sElement.GetCache().AssignBrushes(sClone);
            if (this.GetOwner().showRowHeaders)
            {
                sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            }
            sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sElement.GetCache().SetLineBrush(new Pen2(pdfElement));
        }
        if (this.GetOwner().wrapText && this.styleColumn == 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
        // Last column with allowResize: row band only and toggled weight.
        if (this.GetOwner().allowResize && this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                sElement.SetFallbackCodec(null);
                if (this.GetOwner().enabled)
                {
                    if (this.styleRow < 0 && !this.GetOwner().showBorder)
                    {
                        sElement.SetFallbackCodec(pdfTableBorder);
                    }
                    else
                    {
                        sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                    }
                }
                sElement.SetTransport(this.ToggleBold(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            }
        }
    }

    /// <summary>
    /// Like ApplyList6 with italic emphasis; the first and last columns with their flags are
    /// unfilled and separated by a line.
    /// </summary>
    private void ApplyList7Colorful(System.Drawing.Color pdfElement, System.Drawing.Color pdfTable, System.Drawing.Color textColor)
    {
        ComponentHost sElement = new ComponentHost();
        sElement.SetCache(BrushSet.Create());
        this.GetOwner().GetOptions().SetOutline(sElement);
        Pen2 sClone = new Pen2(System.Drawing.Color.Empty);
        CloneableNode textFill = new ColorStyle((DeviceColor)textColor);
        Pen2 sTable = new Pen2(pdfElement, 0.5f);
        CloneableNode pdfTableBorder = new ColorStyle((DeviceColor)pdfTable);
        sElement.GetCache().AssignBrushes(sClone);
        sElement.SetCodec(textFill);
        // Header with showBorder: italic text and a bottom line.
        if (this.styleRow < 0)
        {
            if (this.GetOwner().showBorder)
            {
                sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                sElement.GetCache().SetGridBrush(sTable);
            }
        }
        // Column bands win and row bands fill the rest; with one band kind, column 1 after an
        // emphasized first column gets a left line, and row 0 under a header a top line.
        if (this.GetOwner().showRowHeaders && this.GetOwner().enabled)
        {
            sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
            if (sElement.GetFallbackCodec() == null)
            {
                sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
            }
        }
        else
        {
            if (this.GetOwner().showRowHeaders)
            {
                if (!this.GetOwner().showBorder || this.styleRow >= 0)
                {
                    sElement.SetFallbackCodec(this.GetBandBrush(this.GetOwner().wrapText, pdfTable, this.styleColumn));
                }
                if (sElement.GetFallbackCodec() != null)
                {
                    if (this.GetOwner().wrapText && this.styleColumn == 1)
                    {
                        sElement.GetCache().SetBackBrush(sTable);
                    }
                    else
                    {
                        sElement.GetCache().AssignBrushes(sClone);
                    }
                    if (this.GetOwner().showBorder && this.styleRow == 0)
                    {
                        sElement.GetCache().SetLineBrush(sTable);
                    }
                }
            }
            if (this.GetOwner().enabled)
            {
                if (this.styleRow < 0 && !this.GetOwner().showBorder)
                {
                    sElement.SetFallbackCodec(pdfTableBorder);
                }
                else
                {
                    sElement.SetFallbackCodec(this.GetAlternateBandBrush(this.GetOwner().showBorder, pdfTable, this.styleRow));
                }
                if (this.GetOwner().wrapText && this.styleColumn == 1)
                {
                    sElement.GetCache().SetBackBrush(sTable);
                }
                else
                {
                    sElement.GetCache().AssignBrushes(sClone);
                }
                if (this.GetOwner().showBorder && this.styleRow == 0)
                {
                    sElement.GetCache().SetLineBrush(sTable);
                }
            }
        }
        // Column 0 with wrapText in a data row: no fill, italic and a right line, outside the
        // caption row.
        if (this.GetOwner().wrapText && this.styleRow >= 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                if (this.styleColumn == 0)
                {
                    sElement.SetFallbackCodec(null);
                    sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                    sElement.GetCache().SetForeBrush(sTable);
                }
            }
        }
        // Last row with showCaptions: italic, no fill, empty edges and a top line.
        if (this.GetOwner().showCaptions && this.styleRow == this.GetOwner().GetRows().GetCount() - 1)
        {
            sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
            sElement.SetFallbackCodec(null);
            sElement.GetCache().AssignBrushes(sClone);
            sElement.GetCache().SetLineBrush(sTable);
        }
        // Last column with allowResize in a data row: no fill, italic and a left line, outside the
        // caption row.
        if (this.GetOwner().allowResize && this.styleRow >= 0)
        {
            if (!this.GetOwner().showCaptions || this.styleRow != this.GetOwner().GetRows().GetCount() - 1)
            {
                if (this.styleColumn == this.GetOwner().GetColumns().GetCount() - 1)
                {
                    sElement.SetFallbackCodec(null);
                    sElement.SetTransport(this.ToItalic(this.GetOwner().GetOptions().GetOutline().GetTransport()));
                    sElement.GetCache().SetBackBrush(sTable);
                }
            }
        }
    }

    /// <summary>
    /// Outcome of laying out one page, passed from LayoutRows to MeasureCore, the rows-laid-out
    /// event and CreateResult.
    /// </summary>
    private sealed class LayoutResult
    {
        /// <summary>
        /// Page the rows were drawn on; null when drawing onto a bare canvas.
        /// </summary>
        public PdfPage4 container;

        /// <summary>
        /// Used area: the page area's top-left corner and width, with a height from the top down to
        /// the last row plus spacing and border.
        /// </summary>
        public System.Drawing.RectangleF bounds;

        /// <summary>
        /// True when the rows ran out or one-page mode applies; MeasureCore then stops.
        /// </summary>
        public bool endOfPage;

        /// <summary>
        /// First row laid out on this page.
        /// </summary>
        public int startRow;

        /// <summary>
        /// Next row to lay out; a row split across the break keeps its own index.
        /// </summary>
        public int nextRow;
    }
}
