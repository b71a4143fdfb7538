/*
 * Lays a DocumentTable out onto one or more PdfPage4 pages, with bounds.Y serving as a running
 * vertical cursor that every drawn row moves down. LayoutAtPoint and LayoutInRegion feed
 * MeasureCore, which settles the page size, the drawing bounds and the column ranges, then hands
 * off to LayoutRows. LayoutRows walks each column range, lays out header rows and then body rows
 * through LayoutRow, and calls AdvanceToNextPage when a row does not fit. LayoutRow picks DrawRow
 * for a row drawn whole or DrawSplitRow for a row drawn in parts. Nested tables are continued
 * through LayoutNestedTable. Page order is adjusted afterwards by ReorderPages or
 * ReorderPagesForColumns.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

internal sealed partial class RowPaginator : ShapeMeasurerBase
{
  /// <summary>
  /// Surface that cells are drawn on; it is replaced with the new page's current record every time
  /// the layout moves to another page.
  /// </summary>
  private PageCanvas canvas;
  private PdfPage4 page;
  private SizeF pageSize;
  /// <summary>
  /// X is the left edge of the drawing area, Y is the cursor that each drawn row advances, and
  /// Height is the bottom limit that LayoutRow checks against together with pageSize.Height.
  /// </summary>
  private RectangleF bounds;
  /// <summary>
  /// Inclusive first column of the range being drawn; DrawRow and DrawSplitRow loop from
  /// startColumn to endColumn.
  /// </summary>
  private int startColumn;
  private int endColumn;
  /// <summary>
  /// Zero-based position of the body row being laid out; it is passed to the cell events and to the
  /// begin-page handler, which may change it.
  /// </summary>
  private int rowIndex;
  /// <summary>
  /// Top-left corner of the area used on the current page; CreateResult measures the used height
  /// from here unless a begin-page handler moved the region.
  /// </summary>
  private PointF startLocation;
  /// <summary>
  /// Set by DrawSplitRow to the full region or page height when the row already carries a remaining
  /// weight, otherwise 0; when positive it replaces the row height for cell size and cursor
  /// advance.
  /// </summary>
  private float fixedRowHeight;
  /// <summary>
  /// Set together with changedLocation when a begin-page handler returns different bounds;
  /// CreateResult then measures from changedLocation instead of startLocation.
  /// </summary>
  private bool boundsChanged;
  private PointF changedLocation = PointF.Empty;
  private FlowMode flowMode;
  /// <summary>
  /// Makes sure AdvanceToNextPage considers ReorderPagesForColumns only on its first call.
  /// </summary>
  private bool firstPageBreak = true;
  /// <summary>
  /// Height budget for the rows of an auto-width table, taken from the layout bounds; LayoutRows
  /// stops such a table once firstTop plus this value is passed.
  /// </summary>
  private float availableHeight;
  /// <summary>
  /// Chain of FirstColumnIndex values of the enclosing tables, built in LayoutRows when a nested
  /// table continues and popped by LayoutNestedTable while it descends.
  /// </summary>
  private List<int> columnStack;
  /// <summary>
  /// Thread-static, so it is shared by every paginator on one thread; LayoutRows resets it, since
  /// the initializer runs on the first thread only. It holds the body index of the row that could
  /// not be drawn at the top of a page. LayoutRow draws that row even when it overflows, which
  /// stops the page loop from advancing forever.
  /// </summary>
  [ThreadStatic]
  internal static int FocusedRowIndex = -1;
  /// <summary>
  /// Inclusive {first, last} column pairs; each pair is laid out as a separate pass over all rows.
  /// </summary>
  private List<int[]> columnRanges;
  /// <summary>
  /// LayoutNestedTable draws the copied background cells only while this is true.
  /// </summary>
  private bool drawNested;
  /// <summary>
  /// Column of the last cell holding a nested table, recorded by DrawRow and DrawSplitRow and read
  /// when LayoutRows looks for wide nested rows.
  /// </summary>
  private int nestedColumnIndex;
  /// <summary>
  /// While true, DrawRow gives new cell styles the TableHeader kind instead of TableDataCell.
  /// </summary>
  private bool isHeader;

  internal RowPaginator(DocumentTable table)
    : base(table)
  {
    // Starts empty; MeasureCore fills it either with one range covering all columns or through
    // SplitColumns.
    this.columnRanges = new List<int[]>();
  }

  /// <summary>
  /// Returns null when the source is not a DocumentTable, yet nearly every method dereferences the
  /// result, so the source is expected to be one.
  /// </summary>
  internal DocumentTable CurrentContainer() => this.Source() as DocumentTable;

  /// <summary>
  /// A zero coordinate means none was given. It becomes half of the vlv() value of the default fore
  /// brush (X) or line brush (Y). The empty size makes MeasureCore fall back to the canvas clip
  /// width and height.
  /// </summary>
  public void LayoutAtPoint(PageCanvas canvas, PointF location)
  {
    if (location.X == 0.0f)
      location.X = BrushSet.Create().GetForeBrush().vlv() / 2f;
    if (location.Y == 0.0f)
      location.Y = BrushSet.Create().GetLineBrush().vlv() / 2f;
    this.LayoutInRegion(canvas, new RectangleF(location, SizeF.Empty));
  }

  public void LayoutInRegion(PageCanvas canvas, RectangleF region)
  {
    if (canvas == null)
      throw new ArgumentNullException(StringResolver.Decode(-75612500));
    ElementLayout layout = new ElementLayout();
    layout.SetBounds(region);
    this.canvas = canvas;
    // When a document context exists, the index of the target page is found (its position in its
    // document, or GetSelectedIndex for other targets) and recorded once in ColumnIndexes. That
    // list tracks every page the table touches.
    if (canvas.GetDocumentContext() != null)
    {
      int pageIndex = !(this.canvas.GetCurrentTarget() is PdfPage4) ? this.canvas.GetCurrentTarget().GetSelectedIndex() : (this.canvas.GetCurrentTarget() as PdfPage4).GetDocument().IndexOfChild(this.canvas.GetCurrentTarget() as PdfPage4);
      if (!this.CurrentContainer().ColumnIndexes.Contains(pageIndex))
        this.CurrentContainer().ColumnIndexes.Add(pageIndex);
    }
    // The returned item is discarded here; results reach callers through the end-page event raised
    // by LayoutRows.
    this.MeasureCore(layout);
  }

  protected override PlacedItem MeasureCore(ElementLayout layout)
  {
    if (layout == null)
      throw new ArgumentNullException(StringResolver.Decode(-75612485));
    // Null when the layout has no transform, so the context-dependent checks below must allow for
    // that.
    LayoutContext context = this.ToLayoutContext(layout.GetTransform());
    this.page = layout.GetPaint();
    if (this.page != null)
    {
      float height = this.page.GetDisplaySize().Height;
      float width = this.page.GetDisplaySize().Width;
      // Display size is used for portrait pages, or for a landscape frame when the context uses
      // the default FitMode. Every other case takes the size from the other page accessor.
      if (height > width || layout.GetPaint().GetFrameLayout() == Orientation.Landscape && context != null && context.GetPixelSource() == default(FitMode))
        this.pageSize = this.page.GetDisplaySize();
      else
        this.pageSize = this.page.__n2233a72ebfd72adeb1235ea9();
    }
    else
      this.pageSize = this.canvas.GetClipSize();
    // With a page present, drawing goes to that page's current record rather than the canvas
    // passed in, so the page index is recorded again for that record.
    this.canvas = this.page != null ? this.page.GetCurrentRecord() : this.canvas;
    if (this.canvas.GetDocumentContext() != null)
    {
      int pageIndex = !(this.canvas.GetCurrentTarget() is PdfPage4) ? this.canvas.GetCurrentTarget().GetSelectedIndex() : (this.canvas.GetCurrentTarget() as PdfPage4).GetDocument().IndexOfChild(this.canvas.GetCurrentTarget() as PdfPage4);
      if (!this.CurrentContainer().ColumnIndexes.Contains(pageIndex))
        this.CurrentContainer().ColumnIndexes.Add(pageIndex);
    }
    // FitColumnsToPage takes the width from the column layout's apik() value; in all other cases
    // the drawing width starts as the full clip width.
    if (context != null && context.GetPixelSource() == FitMode.FitColumnsToPage)
      this.bounds = new RectangleF(layout.GetBounds().Location, new SizeF(this.CurrentContainer().GetColumnLayout().apik(), this.canvas.GetClipSize().Height));
    else
      this.bounds = new RectangleF(layout.GetBounds().Location, this.canvas.GetClipSize());
    // Only a non-positive layout width is replaced. It becomes the clip width, minus half the back
    // brush vlv() of the first cell's input options when that brush exists. The body rows are
    // consulted first, the header rows only when there are no body rows, and either way the first
    // row's first cell must exist.
    if (this.CurrentContainer().GetBodyRows().Count != 0)
    {
      if (this.CurrentContainer().GetBodyRows()[0].GetChildren()[0].afls().GetInputOptions() != null && this.CurrentContainer().GetBodyRows()[0].GetChildren()[0].afls().GetInputOptions().GetBackBrush() != null)
        this.bounds.Width = layout.GetBounds().Width <= 0.0f ? this.bounds.Width - this.CurrentContainer().GetBodyRows()[0].GetChildren()[0].afls().GetInputOptions().GetBackBrush().vlv() / 2f : layout.GetBounds().Width;
      else
        this.bounds.Width = layout.GetBounds().Width <= 0.0f ? this.bounds.Width : layout.GetBounds().Width;
    }
    else if (this.CurrentContainer().GetHeaderRows().rbc() != 0)
    {
      if (this.CurrentContainer().GetHeaderRows()[0].GetChildren()[0].afls().GetInputOptions() != null && this.CurrentContainer().GetHeaderRows()[0].GetChildren()[0].afls().GetInputOptions().GetBackBrush() != null)
        this.bounds.Width = layout.GetBounds().Width <= 0.0f ? this.bounds.Width - this.CurrentContainer().GetHeaderRows()[0].GetChildren()[0].afls().GetInputOptions().GetBackBrush().vlv() / 2f : layout.GetBounds().Width;
      else
        this.bounds.Width = layout.GetBounds().Width <= 0.0f ? this.bounds.Width : layout.GetBounds().Width;
    }
    this.startLocation = layout.GetBounds().Location;
    // When columns are split across pages (nja), a width wider than the clip is cut to the clip
    // width less the left offset, e.g. clip 600 at X 36 gives 564.
    if (this.CurrentContainer().GetTableProperties().nja() && this.bounds.Width > this.canvas.GetClipSize().Width)
    {
      this.bounds.Width = this.canvas.GetClipSize().Width;
      this.bounds.Width -= this.bounds.X;
    }
    if (this.CurrentContainer().GetAutoWidth())
      this.availableHeight = layout.GetBounds().Height;
    // Height precedence: positive transform bounds height first, then a positive layout height for
    // tables that are not auto-width; otherwise the clip height set above stays.
    if (layout.GetTransform() != null && layout.GetTransform().IsBoundsSet())
    {
      if (layout.GetTransform().GetBounds().Height > 0.0f)
        this.bounds.Height = layout.GetTransform().GetBounds().Height;
    }
    else if (layout.GetBounds().Height > 0.0f && !this.CurrentContainer().GetAutoWidth())
      this.bounds.Height = layout.GetBounds().Height;
    // Auto-width tables keep the default FlowMode, which also affects whether AdvanceToNextPage
    // and LayoutRows reorder pages.
    if (!this.CurrentContainer().GetAutoWidth())
      this.flowMode = this.CurrentContainer().GetTableProperties().njb();
    // Without nja all columns form a single range 0..apij()-1. With nja the column widths are
    // computed first, so that SplitColumns can group them by the available width.
    if (!this.CurrentContainer().GetTableProperties().nja())
    {
      this.CurrentContainer().LayoutColumns(this.bounds);
      this.columnRanges.Add(new int[2]{ 0, this.CurrentContainer().GetColumnLayout().apij() - 1 });
    }
    else
    {
      this.CurrentContainer().ComputeColumnWidths();
      this.SplitColumns();
    }
    // The first layout of a row sets HasCachedWidth. A row that already had it from an earlier
    // pass is marked IsFlagged instead.
    if (this.CurrentContainer().HasHorizontalMerges)
    {
      for (int index = 0; index < this.CurrentContainer().GetBodyRows().Count; ++index)
      {
        this.CurrentContainer().GetBodyRows()[index].GetCachedWidth();
        if (!this.CurrentContainer().GetBodyRows()[index].HasCachedWidth)
          this.CurrentContainer().GetBodyRows()[index].HasCachedWidth = true;
        else
          this.CurrentContainer().GetBodyRows()[index].IsFlagged = true;
      }
    }
    return this.LayoutRows(layout);
  }

  private PageResult LayoutRows(ElementLayout layout)
  {
    // The column range currently being drawn; it is also the value stored in pageRanges for pages
    // reached from inside that range.
    int[] current = null;
    RowPaginator.FocusedRowIndex = -1;
    LayoutContext context = this.ToLayoutContext(layout.GetTransform());
    // Maps each page reached by a top-of-page break to its column range; used by ReorderPages at
    // the end when nja is set with the default flow mode.
    Dictionary<PdfPage4, int[]> pageRanges = new Dictionary<PdfPage4, int[]>();
    // Null when the layout has no page, which turns off every page-breaking branch below, since
    // each of them checks previousPage != null.
    PdfPage4 previousPage = layout.GetPaint();
    // Set after a column range finishes when the table is auto-width, so that the next range first
    // rebuilds the enclosing tables through LayoutNestedTable.
    bool continueNested = false;
    List<float> widths = new List<float>();
    // Tagging is switched on (shared cache zkd) when the root content embeds attachments or the
    // table already has a style, and a Table-kind style is created if it is missing.
    if (layout.GetPaint() != null && (layout.GetPaint().GetRootContent() != null && layout.GetPaint().GetRootContent().GetEmbedAttachments()) || this.CurrentContainer().GetStyle() != null)
    {
      AnnotationObject.GetSharedCache().zkd = true;
      if (this.CurrentContainer().GetStyle() == null)
        this.CurrentContainer().SetStyle(new StyleSettings(AnnotationKind.Table));
    }
    foreach (int[] range in this.columnRanges)
    {
      current = range;
      this.startColumn = current[0];
      this.endColumn = current[1];
      // A begin-page handler may move or resize the region and the row index through the refs, or
      // cancel the remaining ranges by returning handled.
      if (this.RaiseBeginPage(this.page, ref this.bounds, ref this.rowIndex))
        break;
      // The style preset is applied only to a top-level table (one with no active cell), and never
      // for the TableGrid preset.
      if (this.CurrentContainer().HasStylePreset && this.CurrentContainer().GetActiveCell() == null && this.CurrentContainer().StylePreset != cuj.TableGrid)
        this.CurrentContainer().ApplyStylePreset(this.CurrentContainer().StylePreset);
      foreach (LayoutBox header in this.CurrentContainer().GetHeaderRows())
      {
        float headerTop = this.bounds.Y;
        if (layout.GetPaint() != null && layout.GetPaint().GetRootContent() != null && layout.GetPaint().GetRootContent().GetEmbedAttachments() || header.GetOwner() != null)
        {
          AnnotationObject.GetSharedCache().zkb = true;
          if (header.GetOwner() == null)
            header.SetOwner(new StyleSettings(AnnotationKind.TableRow));
          (header.GetOwner() as StyleSettings).SetParent(header.GetContainer().GetStyle() as StyleSettings);
        }
        this.isHeader = true;
        // When the page changed since the last range, header cells in the range whose aflx() is
        // true get aflp(false) and an empty value before they are drawn again.
        if (previousPage != this.page)
        {
          for (int column = this.startColumn; column <= this.endColumn; ++column)
          {
            if (header.GetChildren()[column].aflx())
            {
              header.GetChildren()[column].aflp(false);
              header.GetChildren()[column].aflo((object) string.Empty);
            }
          }
        }
        RowPaginator.LayoutResult headerResult = this.LayoutRow(header);
        bool headerAtTop;
        // An unchanged cursor means LayoutRow drew nothing. FocusedRowIndex then takes the
        // header's position in the body rows, which is -1 unless the same row object is also a
        // body row.
        if (headerTop == this.bounds.Y)
        {
          headerAtTop = true;
          RowPaginator.FocusedRowIndex = this.CurrentContainer().GetBodyRows().IndexOf(header);
        }
        else
          headerAtTop = false;
        // A header that could not be drawn moves the layout to the next page and is drawn there
        // once, unless the context asks for a single page.
        if (!headerResult.IsFitting() && previousPage != null && !(context.GetPrimaryLayer() == PageMode.OnePage) && headerAtTop)
        {
          this.startLocation.X = this.bounds.X;
          this.page = this.AdvanceToNextPage(context);
          this.startLocation.Y = this.bounds.Y;
          if (context.GetBounds() == RectangleF.Empty)
            this.bounds.X += this.startLocation.X;
          this.LayoutRow(header);
        }
        this.isHeader = false;
      }
      int index = 0;
      int count = this.CurrentContainer().GetBodyRows().Count;
      float firstTop = 0.0f;
      bool first = true;
      // Resuming a nested table means climbing its ancestors. Each active cell is marked with aflb
      // and each FirstColumnIndex is pushed, and the walk stops at the outermost table. The entry
      // pushed last is removed again when the top is reached, so that column lives in startColumn
      // and not on the stack.
      if (continueNested)
      {
        this.startColumn = this.endColumn = this.CurrentContainer().FirstColumnIndex;
        this.columnStack = new List<int>();
        this.columnStack.Add(this.CurrentContainer().FirstColumnIndex);
        this.CurrentContainer().GetActiveCell().aflb = true;
        DocumentTable parent = this.CurrentContainer().GetActiveCell().aflw().GetContainer();
        while (parent.GetActiveCell() != null)
        {
          this.columnStack.Add(parent.FirstColumnIndex);
          this.endColumn = parent.FirstColumnIndex;
          this.startColumn = parent.FirstColumnIndex;
          parent.GetActiveCell().aflb = true;
          parent = parent.GetActiveCell().aflw().GetContainer();
          if (parent.GetActiveCell() == null)
            this.columnStack.RemoveAt(this.columnStack.Count - 1);
        }
        int parentPageIndex = this.page.GetDocument().IndexOfChild(this.page);
        // The outermost table is redrawn on this page only if it is not frozen or has not touched
        // this page yet. Its cells in startColumn are drawn empty, stacked downward, as the
        // backdrop for the continued inner table.
        if (!parent.IsFrozen || !parent.ColumnIndexes.Contains(parentPageIndex))
        {
          parent.IsFrozen = true;
          foreach (LayoutBox parentRow in parent.GetBodyRows())
          {
            LayoutBox copy = parentRow.Clone();
            Cell copyCell = copy.GetChildren()[this.startColumn].aflo(copy.GetChildren()[this.startColumn]);
            copyCell.aflo((object) string.Empty);
            PointF copyLocation = new PointF(this.bounds.X, this.bounds.Y);
            float copyWidth = parent.GetColumnLayout()[this.startColumn].yoj();
            // A column wider than the clip is narrowed to keep equal side margins, e.g. clip 600
            // and X 20 give 560.
            if (copyWidth > this.canvas.GetClipSize().Width)
              copyWidth = this.canvas.GetClipSize().Width - 2f * copyLocation.X;
            // The copy is as tall as the larger of the cell's aflp() and the row's GetCachedWidth,
            // which this code treats as the row height throughout.
            float copyHeight = copyCell.aflp();
            if (copy.GetCachedWidth() > copyCell.aflp())
              copyHeight = copy.GetCachedWidth();
            copyCell.aflo(this.canvas, new RectangleF(copyLocation, new SizeF(copyWidth, copyHeight)), false);
            this.bounds.Y += copyHeight;
          }
          // The cursor goes back to 0 because LayoutNestedTable recomputes positions from the top
          // of the page.
          this.bounds.Y = 0.0f;
        }
        this.LayoutNestedTable(parent);
        // LayoutNestedTable changes startColumn while descending, so the range's columns are
        // restored before the body rows are drawn.
        this.startColumn = current[0];
        this.endColumn = current[1];
      }
      widths.Clear();
      foreach (LayoutBox row in this.CurrentContainer().GetBodyRows())
      {
        ++index;
        this.rowIndex = index - 1;
        float top = this.bounds.Y;
        previousPage = this.page;
        // Cleared before each attempt, so the first LayoutRow call respects the fit check. It is
        // set again below only when that attempt drew nothing at the top of a page.
        RowPaginator.FocusedRowIndex = -1;
        if (layout.GetPaint() != null && layout.GetPaint().GetRootContent() != null && layout.GetPaint().GetRootContent().GetEmbedAttachments() || row.GetOwner() != null)
        {
          AnnotationObject.GetSharedCache().zkb = true;
          if (row.GetOwner() == null)
            row.SetOwner(new StyleSettings(AnnotationKind.TableRow));
          (row.GetOwner() as StyleSettings).SetParent(row.GetContainer().GetStyle() as StyleSettings);
        }
        if (first && row.GetContainer().GetAutoWidth())
        {
          firstTop = top;
          first = false;
        }
        // For an auto-width nested table whose active cell aflq() is above 1, the table stops once
        // the next row would pass firstTop + availableHeight, compared as truncated integers. For
        // example, firstTop 100, budget 200, cursor 280 and row 30 give 310 > 300. If rows remain,
        // the index-1 rows already drawn are removed from the nested table held in the matching
        // parent cell, so that it resumes from the current row.
        if (row.GetContainer().GetAutoWidth() && row.GetContainer().GetActiveCell().aflq() > 1 && (int) (firstTop + this.availableHeight) < (int) (this.bounds.Y + row.GetCachedWidth()))
        {
          if (this.CurrentContainer().GetBodyRows().Count <= index)
            break;
          foreach (LayoutBox outerRow in row.GetContainer().GetActiveCell().aflw().GetContainer().GetBodyRows())
          {
            if (outerRow.GetChildren()[row.GetContainer().FirstColumnIndex] == row.GetContainer().GetActiveCell())
            {
              if (outerRow.GetChildren()[row.GetContainer().FirstColumnIndex].aflu() is DocumentTable innerTable)
                innerTable.GetBodyRows().RemoveRange(0, index - 1);
            }
          }
          break;
        }
        RowPaginator.LayoutResult rowResult = this.LayoutRow(row);
        widths.Add(rowResult.GetBounds().Width);
        // Selected rows hold nested content that continues across pages. The first pass sums
        // nested row heights from the end into Offset. It stops at a row that still has weight, or
        // copies the Offset of a selected nested row.
        if (row.IsSelected)
        {
          float cellX = 0.0f;
          for (int cellIndex = 0; cellIndex < row.GetChildren().ambz(); ++cellIndex)
          {
            bool found = false;
            if (row.GetCachedWidth() == row.GetChildren()[cellIndex].aflp())
            {
              DocumentTable nestedTable = row.GetChildren()[cellIndex].aflu() as DocumentTable;
              for (int nestedIndex = nestedTable.GetBodyRows().Count; 0 < nestedIndex; --nestedIndex)
              {
                if (nestedTable.GetBodyRows()[nestedIndex - 1].GetWeight() > 0.0f)
                {
                  found = true;
                  break;
                }
                if (nestedTable.GetBodyRows()[nestedIndex - 1].IsSelected)
                {
                  row.Offset = nestedTable.GetBodyRows()[nestedIndex - 1].Offset;
                  break;
                }
                row.Offset += nestedTable.GetBodyRows()[nestedIndex - 1].GetCachedWidth();
              }
            }
            if (found)
              break;
          }
          // Cells shorter than the row are cleared and drawn again on the following pages. Every
          // page after the next one gets a full page height, and the last page gets row.Offset.
          // With five pages and the next page at index 2, the loop draws on pages 2 and 3, and the
          // final call draws on page 4.
          for (int cellIndex = 0; cellIndex < row.GetChildren().ambz(); ++cellIndex)
          {
            if (row.GetCachedWidth() > row.GetChildren()[cellIndex].aflp())
            {
              row.GetChildren()[cellIndex].aflo((object) string.Empty);
              PdfPage4 nextPage = this.NextSibling(this.page);
              ShapeContainer pageDocument = this.page.GetDocument();
              int nextIndex = pageDocument.IndexOfChild(nextPage);
              for (int pageOffset = 0; pageOffset < pageDocument.CountItems() - 1 - nextIndex; ++pageOffset)
              {
                RectangleF cellBounds = new RectangleF(cellX, 0.0f, row.GetContainer().GetColumnLayout()[cellIndex].yoj(), nextPage.GetDisplaySize().Height);
                RowPaginator.FocusedRowIndex = -1;
                row.GetChildren()[cellIndex].aflo(nextPage.GetCurrentRecord(), cellBounds, false);
                nextPage = this.NextSibling(nextPage);
              }
              row.GetChildren()[cellIndex].aflo(nextPage.GetCurrentRecord(), new RectangleF(cellX, 0.0f, row.GetContainer().GetColumnLayout()[cellIndex].yoj(), row.Offset), false);
            }
            cellX += row.GetContainer().GetColumnLayout()[cellIndex].yoj();
          }
        }
        bool atPageTop;
        // The cursor did not move, so nothing was drawn. The row index is stored so that the retry
        // on a new page draws this row even if it still overflows.
        if (top == this.bounds.Y)
        {
          atPageTop = true;
          RowPaginator.FocusedRowIndex = this.CurrentContainer().GetBodyRows().IndexOf(row);
        }
        else
        {
          atPageTop = false;
          RowPaginator.FocusedRowIndex = -1;
        }
        // Keeps moving the row to new pages until it reports fitting, the end-page handler stops
        // it, or one of the breaks below ends the loop.
        while (!rowResult.IsFitting() && previousPage != null)
        {
          PageResult pageResult = this.CreateResult();
          // After a nested auto-width row lands on a new page, every cell of the row is drawn as a
          // backdrop. The area starts at the context origin, is pushed down by the outer table's
          // niy().saq(), and is capped to the page height minus its top and niy().sar().
          if (previousPage != this.page && row.GetContainer().GetAutoWidth() && row.GetContainer().GetActiveCell() != null)
          {
            RectangleF area = new RectangleF(context.GetBounds().Location, new SizeF(layout.GetBounds().Width, pageResult.Bounds().Height));
            area.X += layout.GetBounds().X;
            if (row.GetContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy() != null)
            {
              area.Y += row.GetContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().saq();
              if (area.Height > this.pageSize.Height)
              {
                area.Height = this.pageSize.Height - area.Y;
                area.Height -= row.GetContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().sar();
              }
            }
            for (int areaIndex = 0; areaIndex < row.GetChildren().ambz(); ++areaIndex)
            {
              Cell areaCell = row.GetChildren()[areaIndex];
              float areaWidth = 0.0f;
              // Spanning cells add up the column widths of the columns they cover. Other cells
              // take the larger of their own aflo() width and the column width. The index then
              // skips the covered columns.
              if (areaCell.aflr() > 1)
              {
                for (; areaIndex < areaCell.aflr(); ++areaIndex)
                  areaWidth += row.GetContainer().GetColumnLayout()[areaIndex].yoj();
              }
              else
                areaWidth = Math.Max(areaCell.aflo(), row.GetContainer().GetColumnLayout()[areaIndex].yoj());
              areaCell.aflo(ref this.canvas, new RectangleF(area.Location, new SizeF(areaWidth, area.Height)));
              area.X += areaWidth;
              areaIndex += areaCell.aflr() - 1;
            }
          }
          // Stops when the end-page handler reports handled, or when the row was already tried at
          // the top of a page, since another page would not give it more room.
          if (this.RaiseEndPage(pageResult).IsHandled() || atPageTop)
            break;
          if (this.CurrentContainer().GetShowBorders())
          {
            this.page = this.AdvanceToNextPage(context);
            // The default start location is half the fore and line brush vlv() values. Only when
            // the layout started there, and the context has no bounds, is that margin re-applied
            // on the new page.
            PointF defaultLocation = new PointF(BrushSet.Create().GetForeBrush().vlv() / 2f, BrushSet.Create().GetLineBrush().vlv() / 2f);
            if (context.GetBounds() == RectangleF.Empty && this.startLocation == defaultLocation)
            {
              this.bounds.X += this.startLocation.X;
              this.bounds.Y += this.startLocation.Y;
            }
            // A nested row that fits below the outer table's top padding starts at niy().saq() on
            // the new page.
            if (this.CurrentContainer().GetAutoWidth() && row.GetContainer().GetActiveCell() != null && this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy() != null && row.GetWeight() + this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().saq() < this.bounds.Height)
              this.bounds.Y = this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().saq();
            if (row.GetContainer().GetActiveCell() != null)
            {
              // The parent cell's row is marked selected and given an Offset of the row weight
              // plus both outer paddings, which the selected-row pass uses for the parent later.
              row.GetContainer().GetActiveCell().aflw().IsSelected = true;
              row.GetContainer().GetActiveCell().aflw().Offset = row.GetWeight() + this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().saq() + this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().sar();
            }
            // A row with Priority above 1 covers several pages. Each extra part is drawn with a
            // GetCachedWidth of (Priority - 1) page heights and then the layout advances; for
            // Priority 3 and page height 800 that is 1600 on each of two passes. The weight is
            // restored and Priority reset to 1 before the final draw.
            if (row.Priority > 1)
            {
              float weight = row.GetWeight();
              for (int part = 1; part < row.Priority; ++part)
              {
                row.SetWeight(0.0f);
                float remaining = row.Priority - 1;
                row.SetCachedWidth(remaining * this.page.GetDisplaySize().Height);
                this.LayoutRow(row);
                this.page = this.AdvanceToNextPage(context);
                previousPage = this.page;
              }
              row.SetWeight(weight);
              row.Priority = 1;
              rowResult = this.LayoutRow(row);
            }
            else
              rowResult = this.LayoutRow(row);
          }
          else
          {
            // Without borders the row is not split: the layout moves to the next page if more rows
            // follow, and at the last row the loop just ends.
            if (!this.CurrentContainer().GetShowBorders() && index < count)
            {
              this.page = this.AdvanceToNextPage(context);
              break;
            }
            if (index >= count)
              break;
          }
        }
        // A row that was tried at the top of a page and still did not fit is placed on the next
        // page. The header rows are repeated there when GetAutoFit is on.
        if (!rowResult.IsFitting() && previousPage != null && !(context.GetPrimaryLayer() == PageMode.OnePage) && atPageTop)
        {
          this.startLocation.X = this.bounds.X;
          bool hasWideNested = false;
          // When the table is not IsEnabled, it counts as having wide nested content if some row
          // has a cell whose aflo() exceeds the page width and whose cell at nestedColumnIndex has
          // a positive aflf (the nested page count).
          if (!this.CurrentContainer().IsEnabled)
          {
            for (int rowNumber = 0; rowNumber < this.CurrentContainer().GetBodyRows().Count; ++rowNumber)
            {
              bool wide = false;
              for (int cellNumber = 0; cellNumber < this.CurrentContainer().GetBodyRows()[rowNumber].GetChildren().ambz(); ++cellNumber)
              {
                if (this.CurrentContainer().GetBodyRows()[rowNumber].GetChildren()[cellNumber].aflo() > this.pageSize.Width)
                  wide = true;
              }
              if (wide && this.CurrentContainer().GetBodyRows()[rowNumber].GetChildren()[this.nestedColumnIndex].aflf > 0)
                hasWideNested = true;
            }
          }
          // Wide nested content in a left-to-right table always gets a new page appended to the
          // document, not the next existing page. The new page is also recorded in ColumnIndexes.
          if (!this.CurrentContainer().IsRightToLeft && hasWideNested)
          {
            ShapeContainer newDocument = this.page.GetDocument();
            this.page = newDocument.CreateChild();
            this.canvas = this.page.GetCurrentRecord();
            this.bounds = new RectangleF(PointF.Empty, this.page.GetDisplaySize());
            int newPageIndex = (this.canvas.GetCurrentTarget() as PdfPage4).GetDocument().IndexOfChild(this.canvas.GetCurrentTarget() as PdfPage4);
            if (!this.CurrentContainer().ColumnIndexes.Contains(newPageIndex))
              this.CurrentContainer().ColumnIndexes.Add(newPageIndex);
          }
          else
            this.page = this.AdvanceToNextPage(context);
          // The cursor restarts at the context top, or at half the line brush vlv() when that top
          // is 0.
          if (context.GetBounds().Location.Y == 0.0f)
            this.bounds.Y = BrushSet.Create().GetLineBrush().vlv() / 2f;
          else
            this.bounds.Y = context != null ? context.GetBounds().Location.Y : 0.0f;
          if (this.RaiseBeginPage(this.page, ref this.bounds, ref this.rowIndex))
            break;
          // A fixed layout height limits the new page too, but only for tables that are not
          // auto-width and when the transform has no bounds of its own.
          if (layout.GetTransform() != null && !layout.GetTransform().IsBoundsSet() && layout.GetBounds().Height > 0.0f && !this.CurrentContainer().GetAutoWidth())
            this.bounds.Height = layout.GetBounds().Height;
          this.startLocation.Y = this.bounds.Y;
          if (context.GetBounds() == RectangleF.Empty)
            this.bounds.X += this.startLocation.X;
          // When the left edge sits exactly at half the back brush vlv(), the cursor is also
          // pushed down by startLocation.X.
          if (this.bounds.X == BrushSet.Create().GetBackBrush().vlv() / 2f)
            this.bounds.Y += this.startLocation.X;
          if (this.CurrentContainer().GetAutoFit())
          {
            this.isHeader = true;
            foreach (LayoutBox repeatedHeader in this.CurrentContainer().GetHeaderRows())
              this.LayoutRow(repeatedHeader);
            if (layout.GetPaint() != null && layout.GetPaint().GetRootContent() != null && layout.GetPaint().GetRootContent().GetEmbedAttachments() || row.GetOwner() != null)
            {
              AnnotationObject.GetSharedCache().zkb = true;
              if (row.GetOwner() == null)
                row.SetOwner(new StyleSettings(AnnotationKind.TableRow));
              (row.GetOwner() as StyleSettings).SetParent(row.GetContainer().GetStyle() as StyleSettings);
            }
            this.isHeader = false;
          }
          this.LayoutRow(row);
          // Only the first column range that reaches a page is recorded for it.
          if (this.page != null && !pageRanges.ContainsKey(this.page))
            pageRanges.Add(this.page, current);
        }
        // A row with a policy has already been placed on a target page, so the page, the canvas
        // and the cursor jump to the policy's target and bottom edge.
        if (row.GetPolicy() != null)
        {
          this.page = row.GetPolicy().Target();
          this.canvas = this.page.GetCurrentRecord();
          this.startLocation = row.GetPolicy().Bounds().Location;
          this.bounds.Y = row.GetPolicy().Bounds().Bottom;
          // Every page from the one after previousPage up to the target gets the row's cells drawn
          // again as backdrops. Pages before the last use the region height minus the origin Y;
          // the last uses the policy height minus the layout top, plus that top again when the
          // result fits the clip.
          if (previousPage != this.page)
          {
            ShapeContainer policyDocument = this.page.GetDocument();
            int firstPage = policyDocument.IndexOfChild(previousPage) + 1;
            int lastPage = policyDocument.IndexOfChild(this.page);
            for (int pageNumber = firstPage; pageNumber < lastPage + 1; ++pageNumber)
            {
              PageCanvas pageCanvas = policyDocument[pageNumber].GetCurrentRecord();
              PointF origin = context.GetBounds().Location;
              if (origin == PointF.Empty && this.bounds.X > origin.X && !row.GetContainer().GetAutoWidth() && row.GetContainer().GetActiveCell() == null)
                origin.X = this.bounds.X;
              float policyHeight = pageNumber != lastPage ? this.bounds.Height - origin.Y : row.GetPolicy().Bounds().Height - layout.GetBounds().Y;
              if (policyHeight <= pageCanvas.GetClipSize().Height)
                policyHeight += layout.GetBounds().Y;
              if (row.GetContainer().GetAutoWidth() && row.GetContainer().GetActiveCell() != null)
                origin.X += layout.GetBounds().X;
              origin.Y = context != null ? context.GetBounds().Location.Y : 0.5f;
              for (int policyIndex = 0; policyIndex < row.GetChildren().ambz(); ++policyIndex)
              {
                Cell policyCell = row.GetChildren()[policyIndex];
                float policyWidth = 0.0f;
                if (policyCell.aflr() > 1)
                {
                  for (; policyIndex < policyCell.aflr(); ++policyIndex)
                    policyWidth += row.GetContainer().GetColumnLayout()[policyIndex].yoj();
                }
                else if (!this.CurrentContainer().HasFixedWidth)
                  policyWidth = Math.Max(policyCell.aflo(), row.GetContainer().GetColumnLayout()[policyIndex].yoj());
                else
                  policyWidth = Math.Min(policyCell.aflo(), row.GetContainer().GetColumnLayout()[policyIndex].yoj());
                policyCell.aflo(ref pageCanvas, new RectangleF(origin, new SizeF(policyWidth, policyHeight)));
                origin.X += policyWidth;
                policyIndex += policyCell.aflr() - 1;
              }
            }
            previousPage = this.page;
          }
        }
      }
      // LineSpacing records how wide the range ended up. When any row holds a nested table in
      // endColumn, it takes the width of the row whose nested table spans the most pages (the
      // wider row wins ties). Otherwise it takes the largest width recorded before the final row.
      bool hasNested = false;
      float maxWidth = 0.0f;
      if (widths.Count > 0)
        maxWidth = widths[0];
      float[,] nestedInfo = new float[1, 2];
      for (int nestedRowIndex = 0; nestedRowIndex < this.CurrentContainer().GetBodyRows().Count; ++nestedRowIndex)
      {
        if (this.endColumn != -1 && this.CurrentContainer().GetBodyRows()[nestedRowIndex].GetChildren()[this.endColumn].aflu() is DocumentTable rangeTable)
        {
          this.CurrentContainer().LineSpacing = rangeTable.LineSpacing;
          hasNested = true;
          if (nestedInfo[0, 0] < rangeTable.ColumnIndexes.Count)
          {
            nestedInfo[0, 0] = rangeTable.ColumnIndexes.Count;
            nestedInfo[0, 1] = widths[nestedRowIndex];
          }
          else if (nestedInfo[0, 0] == rangeTable.ColumnIndexes.Count && nestedInfo[0, 1] < widths[nestedRowIndex])
            nestedInfo[0, 1] = widths[nestedRowIndex];
        }
      }
      if (!hasNested && widths.Count > 0)
      {
        for (int widthIndex = 0; widthIndex < index - 1; ++widthIndex)
        {
          if (maxWidth < widths[widthIndex])
            maxWidth = widths[widthIndex];
        }
        this.CurrentContainer().LineSpacing = maxWidth;
      }
      else
        this.CurrentContainer().LineSpacing = nestedInfo[0, 1];
      // More ranges follow, so the layout moves to fresh pages. If nested tables spanned N pages
      // it jumps N pages ahead, e.g. from index 2 with N = 3 to index 5, creating a page when the
      // document is too short. Otherwise it advances one page.
      if (this.columnRanges.IndexOf(current) < this.columnRanges.Count - 1 && previousPage != null && context.GetPrimaryLayer() != PageMode.OnePage)
      {
        continueNested = this.CurrentContainer().GetAutoWidth();
        if ((int) nestedInfo[0, 0] != 0)
        {
          ShapeContainer nextDocument = this.page.GetDocument();
          int currentIndex = nextDocument.IndexOfChild(this.page);
          this.page = nextDocument.CountItems() > currentIndex + (int) nestedInfo[0, 0] ? nextDocument[currentIndex + (int) nestedInfo[0, 0]] : nextDocument.CreateChild();
          this.canvas = this.page.GetCurrentRecord();
          this.bounds = new RectangleF(PointF.Empty, this.page.GetDisplaySize());
          int targetIndex = (this.canvas.GetCurrentTarget() as PdfPage4).GetDocument().IndexOfChild(this.canvas.GetCurrentTarget() as PdfPage4);
          if (!this.CurrentContainer().ColumnIndexes.Contains(targetIndex))
            this.CurrentContainer().ColumnIndexes.Add(targetIndex);
        }
        else
          this.page = this.AdvanceToNextPage(context);
        PointF rangeLocation = new PointF(BrushSet.Create().GetForeBrush().vlv() / 2f, BrushSet.Create().GetLineBrush().vlv() / 2f);
        if (context.GetBounds() == RectangleF.Empty && this.startLocation == rangeLocation)
        {
          this.bounds.X += this.startLocation.X;
          this.bounds.Y += this.startLocation.Y;
        }
      }
    }
    // The result covers the used area from the start location down to the final cursor on the last
    // page.
    PageResult result = this.CreateResult();
    if (this.CurrentContainer().GetTableProperties().nja() && this.CurrentContainer().GetTableProperties().njb() == default(FlowMode))
      this.ReorderPages(pageRanges);
    // A pending zkm flag in the shared cache is turned into zkk once layout ends.
    if (AnnotationObject.GetSharedCache() != null && AnnotationObject.GetSharedCache().zkm)
    {
      AnnotationObject.GetSharedCache().zkm = false;
      AnnotationObject.GetSharedCache().zkk = true;
    }
    this.RaiseEndPage(result);
    return result;
  }

  /// <summary>
  /// Follows the aflb marks set by LayoutRows down from an outer table to the current one. It draws
  /// backdrop copies of the startColumn cells while drawNested is true, then repositions the cursor
  /// inside the marked cell. It returns whether a marked cell was found at this level.
  /// </summary>
  private bool LayoutNestedTable(DocumentTable table)
  {
    bool found = false;
    table.IsFrozen = true;
    float top = this.bounds.Y;
    foreach (LayoutBox tableRow in table.GetBodyRows())
    {
      LayoutBox copy = tableRow.Clone();
      Cell cell = copy.GetChildren()[this.startColumn].aflo(copy.GetChildren()[this.startColumn]);
      cell.aflo((object) string.Empty);
      PointF location = new PointF(this.bounds.X, this.bounds.Y);
      float width = table.GetColumnLayout()[this.startColumn].yoj();
      if (width > this.canvas.GetClipSize().Width)
        width = this.canvas.GetClipSize().Width - 2f * location.X;
      float height = cell.aflp();
      if (copy.GetCachedWidth() > cell.aflp())
        height = copy.GetCachedWidth();
      if (this.drawNested)
        cell.aflo(this.canvas, new RectangleF(location, new SizeF(width, height)), false);
      this.bounds.Y += height;
    }
    // top collects the heights of unmarked rows above the marked one, e.g. rows of 20 and 30
    // before a marked third row give top 50.
    for (int index = 0; index < table.GetBodyRows().Count; ++index)
    {
      if (table.GetBodyRows()[index].GetChildren()[this.startColumn].aflb)
      {
        found = true;
        if (table.GetBodyRows()[index].GetChildren()[this.startColumn].aflu() is DocumentTable nested)
        {
          table.GetBodyRows()[index].GetChildren()[this.startColumn].aflb = false;
          // At the current table the cursor moves back to the marked row's top. When nothing was
          // drawn it uses top. For row 0 it subtracts the table's cached height, and otherwise the
          // heights of the marked row and the rows below it.
          if (nested == this.CurrentContainer())
          {
            if (!this.drawNested)
              this.bounds.Y = top;
            else if (index == 0)
              this.bounds.Y -= table.GetCachedSize().Height;
            else
            {
              for (int rest = index; rest < table.GetBodyRows().Count; ++rest)
                this.bounds.Y -= table.GetBodyRows()[rest].GetCachedWidth();
            }
            // A frozen clone replaces the cell content. The cursor and left edge are then moved
            // inside the cell by niy() padding, and the width shrinks by twice the new X.
            DocumentTable clone = nested.CloneTable(nested);
            clone.IsFrozen = true;
            table.GetBodyRows()[index].GetChildren()[this.startColumn].aflo((object) clone);
            this.bounds.X += table.GetTableProperties().niy().sao() + table.GetTableProperties().niy().sap();
            this.bounds.Y += table.GetTableProperties().niy().saq() + table.GetTableProperties().niy().sar();
            this.bounds.Width -= 2f * this.bounds.X;
            break;
          }
          // Deeper levels are drawn: the next column is popped from columnStack, and the cursor
          // restarts inside this cell's padding. If the recursion finds no mark, the nested
          // table's cached height is subtracted again.
          this.drawNested = true;
          if (this.columnStack.Count > 0)
          {
            this.startColumn = this.columnStack[this.columnStack.Count - 1];
            this.columnStack.RemoveAt(this.columnStack.Count - 1);
          }
          this.bounds.Y = top;
          this.bounds.X += table.GetTableProperties().niy().sao() + table.GetTableProperties().niy().sap();
          this.bounds.Y += table.GetTableProperties().niy().saq() + table.GetTableProperties().niy().sar();
          if (!this.LayoutNestedTable(nested))
            this.bounds.Y -= nested.GetCachedSize().Height;
          this.drawNested = false;
          break;
        }
        top += table.GetBodyRows()[index].GetCachedWidth();
      }
      else
        top += table.GetBodyRows()[index].GetCachedWidth();
    }
    return found;
  }

  /// <summary>
  /// Each recorded page is detached from its document and removed with apql, then added back with
  /// apqk in interleaved order. With 6 pages and 2 ranges the step is 3, so start 0 adds pages 0
  /// and 3, start 1 adds 1 and 4, and start 2 adds 2 and 5. Pages for which apqm does not return -1
  /// are skipped.
  /// </summary>
  private void ReorderPages(Dictionary<PdfPage4, int[]> pageRanges)
  {
    PdfDocument2 document = this.page.GetRootContent();
    List<PdfPage4> pages = new List<PdfPage4>();
    foreach (PdfPage4 key in pageRanges.Keys)
    {
      key.SetDocument(null);
      pages.Add(key);
      document.GetPdfaContext().apql(key);
    }
    for (int start = 0; start < pageRanges.Count; ++start)
    {
      int step = Math.Max(1, pageRanges.Count / this.columnRanges.Count);
      for (int index = start; index < pageRanges.Count; index += step)
      {
        PdfPage4 pageToInsert = pages[index];
        if (document.GetPdfaContext().apqm(pageToInsert) == -1)
          document.GetPdfaContext().apqk(pageToInsert);
      }
    }
  }

  private RowPaginator.LayoutResult LayoutRow(LayoutBox row)
  {
    RowPaginator.LayoutResult result = new RowPaginator.LayoutResult();
    float spanHeight = 0.0f;
    bool isHeaderRow = false;
    // For a hidden row, Index gives how many rows starting here are covered. Their heights are
    // added up, from the header list when the row is not a body row.
    if (row.GetHidden())
    {
      int start = this.CurrentContainer().GetBodyRows().IndexOf(row);
      int span = row.Index;
      if (start == -1)
      {
        start = this.CurrentContainer().GetHeaderRows().rbd(row);
        if (start != -1)
          isHeaderRow = true;
      }
      for (int spanned = start; spanned < start + span; ++spanned)
        spanHeight += isHeaderRow ? this.CurrentContainer().GetHeaderRows()[spanned].GetCachedWidth() : this.CurrentContainer().GetBodyRows()[spanned].GetCachedWidth();
      // If the covered rows cross the bottom of the region and the row has not been handled before
      // (IsDirty), each spanning cell is split at the first covered row that passes the page
      // height.
      if (spanHeight > this.bounds.Height || spanHeight + this.bounds.Y > this.bounds.Height)
      {
        if (!row.IsDirty)
        {
          spanHeight = 0.0f;
          row.IsDirty = true;
          foreach (Cell spanCell in row.GetChildren())
          {
            int rowSpan = spanCell.aflq();
            for (int next = start; next < start + rowSpan; ++next)
            {
              spanHeight += isHeaderRow ? this.CurrentContainer().GetHeaderRows()[next].GetCachedWidth() : this.CurrentContainer().GetBodyRows()[next].GetCachedWidth();
              // Example: start 2, span 4, rows 50 high and cursor 700 on an 800 page. Row 4 brings
              // the total to 850, so split is 2. The cell in row 2 keeps span 2, and row 4 gets
              // span 2 along with copies of the value, format and content.
              if (this.bounds.Y + spanHeight > this.pageSize.Height)
              {
                spanHeight -= isHeaderRow ? this.CurrentContainer().GetHeaderRows()[next].GetCachedWidth() : this.CurrentContainer().GetBodyRows()[next].GetCachedWidth();
                for (int column = 0; column < this.CurrentContainer().GetBodyRows()[start].GetChildren().ambz(); ++column)
                {
                  int split = next - start;
                  if (!isHeaderRow && this.CurrentContainer().GetBodyRows()[start].GetChildren()[column].aflq() == rowSpan)
                  {
                    this.CurrentContainer().GetBodyRows()[start].GetChildren()[column].aflo(split == 0 ? 1 : split);
                    this.CurrentContainer().GetBodyRows()[start].Index = split == 0 ? 1 : split;
                    this.CurrentContainer().GetBodyRows()[next].GetChildren()[column].aflo(rowSpan - split);
                    DocumentTable nested = this.CurrentContainer().GetBodyRows()[start].GetChildren()[column].aflu() as DocumentTable;
                    this.CurrentContainer().GetBodyRows()[next].GetChildren()[column].aflo(this.CurrentContainer().GetBodyRows()[start].GetChildren()[column].aflv());
                    this.CurrentContainer().GetBodyRows()[next].GetChildren()[column].aflo((InputState) this.CurrentContainer().GetBodyRows()[start].GetChildren()[column].afls().Clone());
                    // The second part keeps a cloned format with its target cleared. The
                    // nested-table content is copied into the second part only when the nested
                    // table would not fit below the cursor. The row above the split point is
                    // hidden.
                    this.CurrentContainer().GetBodyRows()[next].GetChildren()[column].afls().SetTarget(null);
                    this.CurrentContainer().GetBodyRows()[next].GetChildren()[column].aflp(this.CurrentContainer().GetBodyRows()[start].GetChildren()[column].aflr());
                    if (nested != null && this.bounds.Y + nested.GetCachedSize().Height + this.CurrentContainer().GetBodyRows()[next].GetCachedWidth() + nested.GetTableProperties().niy().saq() + nested.GetTableProperties().niy().sar() >= this.bounds.Height)
                      this.CurrentContainer().GetBodyRows()[next].GetChildren()[column].aflo(this.CurrentContainer().GetBodyRows()[start].GetChildren()[column].aflu());
                    if (nested == null)
                      this.CurrentContainer().GetBodyRows()[next].GetChildren()[column].aflo(this.CurrentContainer().GetBodyRows()[start].GetChildren()[column].aflu());
                    if (next > 0)
                      this.CurrentContainer().GetBodyRows()[next - 1].SetHidden(true);
                    this.CurrentContainer().GetBodyRows()[next].GetChildren()[column].afmd(false);
                    this.CurrentContainer().GetBodyRows()[next].GetChildren()[column].afmb(true);
                  }
                  else if (isHeaderRow && this.CurrentContainer().GetHeaderRows()[start].GetChildren()[column].aflq() == rowSpan)
                  {
                    this.CurrentContainer().GetHeaderRows()[start].GetChildren()[column].aflo(split == 0 ? 1 : split);
                    this.CurrentContainer().GetHeaderRows()[next].GetChildren()[column].aflo(rowSpan - split);
                    this.CurrentContainer().GetHeaderRows()[next].GetChildren()[column].aflo(this.CurrentContainer().GetHeaderRows()[start].GetChildren()[column].aflv());
                    this.CurrentContainer().GetHeaderRows()[next].GetChildren()[column].aflo(this.CurrentContainer().GetHeaderRows()[start].GetChildren()[column].afls());
                    this.CurrentContainer().GetHeaderRows()[next].GetChildren()[column].aflp(this.CurrentContainer().GetHeaderRows()[start].GetChildren()[column].aflr());
                    this.CurrentContainer().GetHeaderRows()[next].GetChildren()[column].aflo(this.CurrentContainer().GetHeaderRows()[start].GetChildren()[column].aflu());
                    if (next > 0)
                      this.CurrentContainer().GetHeaderRows()[next - 1].SetHidden(true);
                    this.CurrentContainer().GetHeaderRows()[next].GetChildren()[column].afmd(false);
                    this.CurrentContainer().GetHeaderRows()[next].GetChildren()[column].afmb(true);
                  }
                }
                break;
              }
            }
            spanHeight = 0.0f;
          }
        }
      }
    }
    // A positive weight is the part of a split row still left to draw; otherwise the row's
    // GetCachedWidth is used as its height.
    float height = row.GetWeight() > 0.0f ? row.GetWeight() : row.GetCachedWidth();
    // Rows of an auto-width nested table are measured together with the outer table's niy() top
    // and bottom padding.
    if (this.CurrentContainer().GetAutoWidth() && this.CurrentContainer().GetActiveCell() != null)
    {
      if (height + this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().sar() + this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().saq() > this.pageSize.Height)
      {
        if (this.CurrentContainer().GetShowBorders())
        {
          result.SetFitting(true);
          if (this.CurrentContainer().GetAutoWidth() && row.GetWeight() > 0.0f)
          {
            if (this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy() != null)
              this.bounds.Y += this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().saq();
            this.bounds.X = this.startLocation.X;
          }
          result.SetBounds(this.bounds);
          this.DrawSplitRow(ref result, row, height);
        }
        else
        {
          if (this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy() != null)
          {
            this.bounds.Y += this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().saq();
            height = this.bounds.Height - this.bounds.Y - this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().sar();
          }
          result.SetFitting(false);
          this.DrawRow(ref result, row, height);
        }
      }
      else if (this.bounds.Y + this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().sar() + height > this.pageSize.Height || this.bounds.Y + this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().sar() + height > this.bounds.Height || this.bounds.Y + this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().sar() + spanHeight > this.pageSize.Height)
      {
        // An overflowing row is drawn only when it is the focused row. Any other row reports not
        // fitting and leaves the cursor where it was, which LayoutRows reads as nothing drawn.
        if (RowPaginator.FocusedRowIndex > -1 && RowPaginator.FocusedRowIndex == row.GetIndex())
        {
          if (this.CurrentContainer().GetShowBorders())
          {
            result.SetFitting(true);
            if (this.CurrentContainer().GetAutoWidth() && row.GetWeight() > 0.0f)
            {
              if (this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy() != null)
                this.bounds.Y += this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().saq();
              this.bounds.X = this.startLocation.X;
            }
            result.SetBounds(this.bounds);
            this.DrawSplitRow(ref result, row, height);
          }
          else
          {
            result.SetFitting(false);
            this.DrawRow(ref result, row, height);
          }
        }
        else
          result.SetFitting(false);
      }
      else
      {
        result.SetFitting(true);
        if (this.CurrentContainer().GetAutoWidth() && row.GetWeight() > 0.0f && this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy() != null)
          height += this.CurrentContainer().GetActiveCell().aflw().GetContainer().GetTableProperties().niy().sar();
        this.DrawRow(ref result, row, height);
      }
    }
    else if (height > this.pageSize.Height)
    {
      if (this.CurrentContainer().GetShowBorders())
      {
        result.SetFitting(true);
        this.DrawSplitRow(ref result, row, height);
      }
      else
      {
        result.SetFitting(false);
        this.DrawRow(ref result, row, height);
      }
    }
    else if (this.bounds.Y + height > this.pageSize.Height || this.bounds.Y + height > this.bounds.Height || this.bounds.Y + spanHeight > this.pageSize.Height)
    {
      if (RowPaginator.FocusedRowIndex > -1 && RowPaginator.FocusedRowIndex == row.GetIndex())
      {
        if (this.CurrentContainer().GetShowBorders())
        {
          result.SetFitting(true);
          this.DrawSplitRow(ref result, row, height);
        }
        else
        {
          result.SetFitting(false);
          this.DrawRow(ref result, row, height);
        }
      }
      else
        result.SetFitting(false);
    }
    else
    {
      result.SetFitting(true);
      // With spanning cells, a rich-text cell whose height differs from aflp() - aflm sets the row
      // height to its padding (its own or the table's) plus that value.
      if (row.GetContainer().HasSpanning)
      {
        for (int column = this.startColumn; column <= this.endColumn; ++column)
        {
          if (row.GetChildren()[column].aflu() is RichTextRenderer && height != row.GetChildren()[column].aflp() - row.GetChildren()[column].aflm)
          {
            height = row.GetChildren()[column].afls().GetPointerPosition() == null ? this.CurrentContainer().GetTableProperties().niy().sar() + this.CurrentContainer().GetTableProperties().niy().saq() : row.GetChildren()[column].afls().GetPointerPosition().sar() + row.GetChildren()[column].afls().GetPointerPosition().saq();
            height += row.GetChildren()[column].aflp() - row.GetChildren()[column].aflm;
          }
        }
      }
      this.DrawRow(ref result, row, height);
    }
    return result;
  }

  /// <summary>
  /// Draws the part of a row that fits on the current page and keeps the remaining height in the
  /// row's weight, so the next LayoutRow call continues the row.
  /// </summary>
  private void DrawSplitRow(ref RowPaginator.LayoutResult result, LayoutBox row, float height)
  {
    PointF location = this.bounds.Location;
    if (row.GetContainer().GetAutoWidth())
    {
      if (row.GetContainer().GetShowBorders() && this.startLocation.X != this.bounds.X)
        location.X = this.startLocation.X;
    }
    result.SetBounds(new RectangleF(location, SizeF.Empty));
    // A row that is already continuing fills the whole region height, or the page height when the
    // region is at least that tall.
    if (this.bounds.Height < this.pageSize.Height)
      this.fixedRowHeight = row.GetWeight() > 0.0f ? this.bounds.Height : 0.0f;
    else
      this.fixedRowHeight = row.GetWeight() > 0.0f ? this.pageSize.Height : 0.0f;
    // The overflow becomes the new weight: cursor 600, height 500 and page 800 leave 300. When
    // even the padding does not fit below the cursor, the full height is kept and nothing is
    // drawn.
    if (row.GetContainer().GetTableProperties().niy().saq() + this.bounds.Y + row.GetContainer().GetTableProperties().niy().sar() < this.pageSize.Height)
    {
      row.SetWeight(this.bounds.Y + height - this.pageSize.Height);
    }
    else
    {
      row.SetWeight(height);
      result.SetFitting(false);
      return;
    }
    // A cell exactly as tall as the row decides the weight: a nested table clears it, and other
    // content measures the overflow against the region when the region is shorter than the page.
    foreach (Cell cell in row.GetChildren())
    {
      float cellHeight = cell.afmb();
      if (cellHeight == height && cell.aflu() is DocumentTable)
        row.SetWeight(0.0f);
      else if (cellHeight == height && !(cell.aflu() is DocumentTable))
      {
        if (this.bounds.Height < this.pageSize.Height)
          row.SetWeight(this.bounds.Y + height - this.bounds.Height);
        else
          row.SetWeight(this.bounds.Y + height - this.pageSize.Height);
      }
    }
    for (int column = this.startColumn; column <= this.endColumn; ++column)
    {
      // Spanning cells that stay inside the range flag the cells they cover with aflp(true). A
      // span running past endColumn is drawn clipped and raises no end-cell event.
      bool spansBeyond = row.GetChildren()[column].aflr() + column > this.endColumn + 1 && row.GetChildren()[column].aflr() > 1;
      if (!spansBeyond)
      {
        for (int spanned = 1; spanned < row.GetChildren()[column].aflr(); ++spanned)
          row.GetChildren()[column + spanned].aflp(true);
      }
      SizeF cellSize;
      if (this.bounds.Height < this.pageSize.Height)
        cellSize = new SizeF(this.CurrentContainer().GetColumnLayout()[column].yoj(), this.fixedRowHeight > 0.0f ? this.fixedRowHeight : this.bounds.Height);
      else
        cellSize = new SizeF(this.CurrentContainer().GetColumnLayout()[column].yoj(), this.fixedRowHeight > 0.0f ? this.fixedRowHeight : this.pageSize.Height);
      // A zero-width column falls back to the cell's own aflo() width.
      if (cellSize.Width == 0.0f)
        cellSize = new SizeF(row.GetChildren()[column].aflo(), cellSize.Height);
      // A column format that is not default is copied to cells that still carry the default
      // format.
      if (!this.IsDefaultFormat(this.CurrentContainer().GetColumnLayout()[column].yok()) && this.IsDefaultFormat(row.GetChildren()[column].aflv()))
        row.GetChildren()[column].aflo(this.CurrentContainer().GetColumnLayout()[column].yok());
      InputState format = row.GetChildren()[column].afls();
      // Handlers may replace the format, and a selected result cancels drawing of this cell.
      BoundedItem args = this.RaiseBeginCellLayout(this.canvas, this.rowIndex, column, new RectangleF(location, cellSize), row.GetChildren()[column].aflu() is string ? row.GetChildren()[column].aflu().ToString() : string.Empty, ref format, row.GetEnabled());
      row.GetChildren()[column].aflo(format);
      bool cancel = false;
      if (args != null)
        cancel = args.GetSelected();
      TextLayout3 textLayout = null;
      if (!cancel)
        textLayout = row.GetChildren()[column].aflo(this.canvas, new RectangleF(location, cellSize), spansBeyond);
      if (row.GetWeight() > 0.0f)
      {
        // Text that did not fit is stored back in the cell, so the next page continues from it.
        // Auto-width tables set the weight to the row height minus the height of the text already
        // drawn.
        if (textLayout != null)
        {
          row.GetChildren()[column].afmh(false);
          row.GetChildren()[column].aflo(textLayout.GetText() == null ? string.Empty : textLayout.GetText());
          if (row.GetContainer().GetAutoWidth())
            row.SetWeight(height - textLayout.GetSize().Height);
        }
        else if (row.GetChildren()[column].aflu() is ImageSource2)
          row.GetChildren()[column].afmh(false);
        else if (row.GetChildren()[column].aflu() is RichTextRenderer && row.GetChildren()[column].afll != null)
        {
          // For rich text the weight grows by any space left in the cell beyond its content, twice
          // the grid brush vlv() and the bottom padding.
          float remaining = 0.0f;
          remaining += row.GetChildren()[column].afls().GetInputOptions().GetGridBrush().vlv() * 2f;
          if (row.GetChildren()[column].afls().GetPointerPosition() == null)
            remaining += row.GetContainer().GetTableProperties().niy().sar();
          else
            remaining += row.GetChildren()[column].afls().GetPointerPosition().sar();
          remaining = row.GetChildren()[column].aflk.Height - (row.GetChildren()[column].afll.Bounds().Height + remaining);
          if (remaining > 0.0f)
            row.SetWeight(row.GetWeight() + remaining);
        }
      }
      // The row fits only while every drawn cell reports afmg().
      result.SetFitting(result.IsFitting() && row.GetChildren()[column].afmg());
      if (!spansBeyond)
        this.RaiseEndCellLayout(this.canvas, this.rowIndex, column, new RectangleF(location, cellSize), row.GetChildren()[column].aflu() is string ? row.GetChildren()[column].aflu().ToString() : string.Empty, row.GetChildren()[column].afls(), row.GetEnabled());
      // A nested table hands its page indexes up to this table, and its page count goes into aflf.
      // After a column as wide as the page, the next X comes from the nested LineSpacing plus
      // nix().
      if (row.GetChildren()[column].aflu() is DocumentTable)
      {
        DocumentTable nested = row.GetChildren()[column].aflu() as DocumentTable;
        this.nestedColumnIndex = column;
        row.GetChildren()[column].aflf = nested.ColumnIndexes.Count;
        foreach (int key in nested.ColumnIndexes)
        {
          if (!this.CurrentContainer().ColumnIndexes.Contains(key))
            this.CurrentContainer().ColumnIndexes.Add(key);
        }
        if (this.CurrentContainer().GetColumnLayout()[column].yoj() >= this.canvas.GetClipSize().Width)
        {
          location.X = nested.LineSpacing;
          location.X += nested.GetTableProperties().nix();
        }
        else
          location.X += this.CurrentContainer().GetColumnLayout()[column].yoj();
      }
      else
        location.X += this.CurrentContainer().GetColumnLayout()[column].yoj();
    }
    this.bounds.Y += this.fixedRowHeight > 0.0f ? this.fixedRowHeight : height;
    // The size field holds the final X and Y rather than a true width and height; LayoutRows reads
    // its Width as the row's right edge.
    result.SetBounds(new RectangleF(result.GetBounds().Location, new SizeF(location.X, location.Y)));
  }

  /// <summary>
  /// Draws a row whole at the cursor within the current column range. It also passes continuation
  /// state to nested tables and to cells cut off by the range.
  /// </summary>
  private void DrawRow(ref RowPaginator.LayoutResult result, LayoutBox row, float height)
  {
    bool cancel = false;
    PointF origin = this.bounds.Location;
    // In an auto-width table with borders, a row narrower than the page starts at startLocation.X
    // when that differs from the current left edge.
    if (row.GetContainer().GetAutoWidth() && row.GetContainer().GetShowBorders() && this.startLocation.X != this.bounds.X && row.GetCachedHeight() < this.page.GetDisplaySize().Width)
      origin.X = this.startLocation.X;
    result.SetBounds(new RectangleF(origin, SizeF.Empty));
    height = this.GetRowHeight(row, height);
    for (int column = this.startColumn; column <= this.endColumn; ++column)
    {
      bool spansBeyond = column + row.GetChildren()[column].aflr() > this.endColumn + 1 && row.GetChildren()[column].aflr() > 1;
      if (!spansBeyond)
      {
        for (int spanned = 1; spanned < row.GetChildren()[column].aflr(); ++spanned)
          row.GetChildren()[column + spanned].aflp(true);
      }
      SizeF cellSize = new SizeF(this.CurrentContainer().GetColumnLayout()[column].yoj(), height);
      // Cells wider than the clip are narrowed. Auto-width split tables also lose twice the left
      // offset when a cell spans the full clip.
      if (cellSize.Width > this.canvas.GetClipSize().Width)
        cellSize.Width = this.canvas.GetClipSize().Width;
      if (this.CurrentContainer().GetAutoWidth() && this.CurrentContainer().GetTableProperties().nja() && cellSize.Width >= this.canvas.GetClipSize().Width)
        cellSize.Width -= 2f * this.bounds.X;
      if (!this.IsDefaultFormat(this.CurrentContainer().GetColumnLayout()[column].yok()) && this.IsDefaultFormat(row.GetChildren()[column].aflv()))
        row.GetChildren()[column].aflo(this.CurrentContainer().GetColumnLayout()[column].yok());
      InputState format = row.GetChildren()[column].afls();
      BoundedItem args = this.RaiseBeginCellLayout(this.canvas, this.rowIndex, column, new RectangleF(origin, cellSize), row.GetChildren()[column].aflu() is string ? row.GetChildren()[column].aflu().ToString() : string.Empty, ref format, row.GetEnabled());
      row.GetChildren()[column].aflo(format);
      if (args != null)
        cancel = args.GetSelected();
      if (!cancel)
      {
        // The nested table learns which column holds it; LayoutRows uses this FirstColumnIndex to
        // resume it inside the right cell.
        if (row.GetChildren()[column].aflu() is DocumentTable)
          (row.GetChildren()[column].aflu() as DocumentTable).FirstColumnIndex = column;
        // When the row is tagged, each cell gets a header or data-cell style whose parent is the
        // row's style.
        if (row.GetOwner() != null)
        {
          if (row.GetChildren()[column].afmk() == null)
            row.GetChildren()[column].aflo((ValueHolder3) (this.isHeader ? new StyleSettings(AnnotationKind.TableHeader) : new StyleSettings(AnnotationKind.TableDataCell)));
          (row.GetChildren()[column].afmk() as StyleSettings).SetParent(row.GetOwner() as StyleSettings);
        }
        TextLayout3 textLayout = row.GetChildren()[column].aflo(this.canvas, new RectangleF(origin, cellSize), spansBeyond);
        if (row.GetContainer().GetTableProperties().nja())
        {
          // In split layouts, a cell whose span passes endColumn sets the row's order to
          // endColumn, if columns remain after it.
          if (row.GetChildren()[column].aflr() > this.endColumn || column + row.GetChildren()[column].aflr() > this.endColumn + 1)
          {
            if (this.endColumn < row.GetChildren().ambz() - 1)
              row.SetOrder(this.endColumn);
          }
        }
        if (row.GetContainer().GetTableProperties().nja() && row.GetOrder() > 0)
        {
          if (row.GetChildren()[column].aflr() > this.endColumn || column + row.GetChildren()[column].aflr() > this.endColumn + 1)
          {
            // The cell just after that order receives the unfinished text, format and the
            // remaining span. For example, column 3 with span 4 in range ending at 4 leaves 4 - 4
            // + 3 - 1 = 2 columns for the cell at index 5.
            if (row.GetChildren()[column].aflr() - this.endColumn + column - 1 > 0)
            {
              row.GetChildren()[row.GetOrder() + 1].aflo((object) (textLayout != null ? textLayout.Text : null));
              row.GetChildren()[row.GetOrder() + 1].aflo(row.GetChildren()[column].aflv());
              row.GetChildren()[row.GetOrder() + 1].aflo(row.GetChildren()[column].afls());
              row.GetChildren()[row.GetOrder() + 1].aflp(row.GetChildren()[column].aflr() - this.endColumn + column - 1);
            }
          }
        }
      }
      // Only rich-text cells override fitting, and the last such cell in the range decides.
      if (row.GetChildren()[column].aflu() is RichTextRenderer)
        result.SetFitting(row.GetChildren()[column].afmg());
      if (!spansBeyond)
        this.RaiseEndCellLayout(this.canvas, this.rowIndex, column, new RectangleF(origin, cellSize), row.GetChildren()[column].aflu() is string ? row.GetChildren()[column].aflu().ToString() : string.Empty, row.GetChildren()[column].afls(), row.GetEnabled());
      if (row.GetChildren()[column].aflu() is DocumentTable)
      {
        DocumentTable nested = row.GetChildren()[column].aflu() as DocumentTable;
        row.GetChildren()[column].aflf = nested.ColumnIndexes.Count;
        this.nestedColumnIndex = column;
        foreach (int key in nested.ColumnIndexes)
        {
          if (!this.CurrentContainer().ColumnIndexes.Contains(key))
            this.CurrentContainer().ColumnIndexes.Add(key);
        }
        if (this.CurrentContainer().GetColumnLayout()[column].yoj() >= this.canvas.GetClipSize().Width)
        {
          origin.X = nested.LineSpacing;
          origin.X += nested.GetTableProperties().nix();
        }
        else
          origin.X += this.CurrentContainer().GetColumnLayout()[column].yoj();
      }
      else
        origin.X += this.CurrentContainer().GetColumnLayout()[column].yoj();
    }
    // Auto-sized rows move the cursor only once they have a cached width.
    if (!row.GetAutoSized() || row.HasCachedWidth)
      this.bounds.Y += height;
    result.SetBounds(new RectangleF(result.GetBounds().Location, new SizeF(origin.X, origin.Y)));
  }

  /// <summary>
  /// Returns the given height or the tallest afmb() of cells in the range with a non-empty afmf(),
  /// whichever is greater.
  /// </summary>
  private float GetRowHeight(LayoutBox row, float height)
  {
    float maxHeight = 0.0f;
    for (int column = this.startColumn; column <= this.endColumn; ++column)
    {
      if (!string.IsNullOrEmpty(row.GetChildren()[column].afmf()))
        maxHeight = Math.Max(maxHeight, row.GetChildren()[column].afmb());
    }
    return Math.Max(height, maxHeight);
  }

  /// <summary>
  /// Raises the page event only when handlers exist. Changed bounds are remembered for
  /// CreateResult, and the columns are laid out again for a width extended by the new X. The
  /// handler's region and slot index are written back through the refs.
  /// </summary>
  private bool RaiseBeginPage(PdfPage4 page, ref RectangleF region, ref int slotIndex)
  {
    bool cancel = false;
    if (this.Source().HasSelectedHandlers())
    {
      PositionedShape args = new PositionedShape(region, page, slotIndex);
      this.Source().OnSelected(args);
      if (region != args.GetBounds())
      {
        this.boundsChanged = true;
        this.changedLocation = args.GetBounds().Location;
        this.CurrentContainer().LayoutColumns(new RectangleF(args.GetBounds().Location, new SizeF(args.GetBounds().Width + args.GetBounds().X, args.GetBounds().Height)));
      }
      cancel = args.IsHandled();
      region = args.GetBounds();
      slotIndex = args.GetSlotIndex();
    }
    return cancel;
  }

  /// <summary>
  /// Always returns the event args, even with no handlers, so callers can read IsHandled either
  /// way.
  /// </summary>
  private LayoutWrapper RaiseEndPage(PlacedItem item)
  {
    LayoutWrapper args = new LayoutWrapper(item);
    if (this.Source().HasChangedHandlers())
      this.Source().OnChanged(args);
    return args;
  }

  /// <summary>
  /// Returns null when no layout handlers exist; otherwise the handler's GetOwner2 replaces the
  /// caller's format.
  /// </summary>
  private BoundedItem RaiseBeginCellLayout(PageCanvas canvas, int row, int column, RectangleF region, string text, ref InputState format, bool enabled)
  {
    BoundedItem args = null;
    if (this.CurrentContainer().HasLayoutChangedHandlers())
    {
      args = new BoundedItem(canvas, row, column, region, text, format, enabled);
      this.CurrentContainer().RaiseLayoutChanged(args);
      format = args.GetOwner2();
    }
    return args;
  }

  private void RaiseEndCellLayout(PageCanvas canvas, int row, int column, RectangleF region, string text, InputState format, bool enabled)
  {
    if (!this.CurrentContainer().HasRedrawHandlers())
      return;
    StyledElement args = new StyledElement(canvas, row, column, region, text, format, enabled);
    this.CurrentContainer().RaiseRedrawn(args);
  }

  /// <summary>
  /// A format counts as default only when every listed property matches a newly constructed
  /// Paragraph2.
  /// </summary>
  private bool IsDefaultFormat(Paragraph2 format)
  {
    Paragraph2 defaults = new Paragraph2();
    return format.GetSource() == defaults.GetSource() && format.GetWidth() == defaults.GetWidth() && format.GetPinned() == defaults.GetPinned() && format.GetSpacing() == defaults.GetSpacing() && format.GetZoomPercent() == defaults.GetZoomPercent() && format.GetOptions() == defaults.GetOptions() && format.GetVisible() == defaults.GetVisible() && format.GetOpacity() == defaults.GetOpacity() && format.GetLocked() == defaults.GetLocked() && format.GetWrapped() == defaults.GetWrapped() && format.GetMargin() == defaults.GetMargin() && format.GetEnabled() == defaults.GetEnabled() && format.GetEffect() == defaults.GetEffect() && format.GetHeight() == defaults.GetHeight() && format.GetUnit() == defaults.GetUnit();
  }

  /// <summary>
  /// Groups the columns into ranges that fit the width left after the left offset. With widths 200,
  /// 250, 300, 100 and 500 available, it produces [0,1] and then [2,3]. The running total restarts
  /// at the width of the column that overflowed.
  /// </summary>
  private void SplitColumns()
  {
    int first = 0;
    int last = 0;
    float total = 0.0f;
    float available = this.canvas.GetClipSize().Width - this.bounds.X;
    for (int column = 0; column < this.CurrentContainer().GetColumnLayout().apij(); ++column)
    {
      total += this.CurrentContainer().GetColumnLayout()[column].yoj();
      if (total >= available)
      {
        float width = 0.0f;
        for (int candidate = first; candidate <= column; ++candidate)
        {
          width += this.CurrentContainer().GetColumnLayout()[candidate].yoj();
          if (width > available)
            break;
          last = candidate;
        }
        this.columnRanges.Add(new int[2]{ first, last });
        first = last + 1;
        last = first;
        total = last <= column ? this.CurrentContainer().GetColumnLayout()[column].yoj() : 0.0f;
      }
    }
    // After the loop, any columns not yet placed form the last range; nothing is added when every
    // column was already placed.
    if (first == this.CurrentContainer().GetColumnLayout().apij())
      return;
    this.columnRanges.Add(new int[2]
    {
      first,
      this.CurrentContainer().GetColumnLayout().apij() - 1
    });
  }

  /// <summary>
  /// When the document has no more pages than ranges, apqn is called up to once per range, stopping
  /// when apqi exceeds the range count plus one. The pages are then taken in pairs from index 0 and
  /// index rangeCount upward, e.g. 4 pages and 2 ranges give the order 0, 2, 1, 3. All are removed
  /// and re-added in that order.
  /// </summary>
  private void ReorderPagesForColumns(PdfPage4 page)
  {
    List<PdfPage4> pages = new List<PdfPage4>();
    int pageCount = page.GetRootContent().GetPdfaContext().apqi;
    int first = 0;
    int second = this.columnRanges.Count;
    if (pageCount <= this.columnRanges.Count)
    {
      for (int index = 0; index < this.columnRanges.Count; ++index)
      {
        page.GetRootContent().GetPdfaContext().apqn();
        if (page.GetRootContent().GetPdfaContext().apqi > this.columnRanges.Count + 1)
          break;
      }
    }
    pageCount = page.GetRootContent().GetPdfaContext().apqi;
    for (int index = 0; index < pageCount; ++index)
    {
      if (first < pageCount && pages.Count != pageCount)
      {
        PdfPage4 key = page.GetRootContent().GetPdfaContext()[first];
        if (!pages.Contains(key))
          pages.Add(key);
      }
      if (second < pageCount && pages.Count != pageCount)
      {
        PdfPage4 key = page.GetRootContent().GetPdfaContext()[second];
        if (!pages.Contains(key))
          pages.Add(key);
      }
      if (pages.Count == pageCount)
        break;
      ++first;
      ++second;
    }
    PdfDocument2 document = page.GetRootContent();
    foreach (PdfPage4 key in pages)
    {
      key.SetDocument(null);
      document.GetPdfaContext().apql(key);
    }
    foreach (PdfPage4 key in pages)
      document.GetPdfaContext().apqk(key);
  }

  /// <summary>
  /// Returns the next page, creating one after the last page. It also switches the canvas, records
  /// the page index, and resets bounds to the whole page, or to the context's position and height
  /// when the context has bounds.
  /// </summary>
  public PdfPage4 AdvanceToNextPage(ImageDescriptor context)
  {
    ShapeContainer document = this.page.GetDocument();
    int index = document.IndexOfChild(this.page);
    // Only the first page break of a multi-range table with the default flow mode, in a document
    // with more than one apqi page, turns on IsRightToLeft and reorders pages.
    if (this.page.GetRootContent().GetPdfaContext().apqi > 1 && this.flowMode == default(FlowMode) && this.firstPageBreak && this.columnRanges.Count > 1)
    {
      this.CurrentContainer().IsRightToLeft = true;
      this.ReorderPagesForColumns(this.page);
    }
    this.firstPageBreak = false;
    PdfPage4 next = index != document.CountItems() - 1 ? document[index + 1] : document.CreateChild();
    this.canvas = next.GetCurrentRecord();
    int pageIndex = (this.canvas.GetCurrentTarget() as PdfPage4).GetDocument().IndexOfChild(this.canvas.GetCurrentTarget() as PdfPage4);
    if (!this.CurrentContainer().ColumnIndexes.Contains(pageIndex))
      this.CurrentContainer().ColumnIndexes.Add(pageIndex);
    this.bounds = new RectangleF(PointF.Empty, next.GetDisplaySize());
    if (context.GetBounds() != RectangleF.Empty)
    {
      this.bounds.X = context.GetBounds().X;
      this.bounds.Y = context.GetBounds().Y;
      this.bounds.Height = context.GetBounds().Size.Height;
    }
    return next;
  }

  /// <summary>
  /// Returns null for a null descriptor, the descriptor itself when it is already a LayoutContext,
  /// and a wrapping LayoutContext otherwise.
  /// </summary>
  private LayoutContext ToLayoutContext(ImageDescriptor descriptor)
  {
    LayoutContext context = descriptor as LayoutContext;
    if (descriptor != null && context == null)
      context = new LayoutContext(descriptor);
    return context;
  }

  private PageResult CreateResult()
  {
    // For auto-width tables with borders, a row still carrying weight moves the measured top to
    // the page's content origin.
    if (this.CurrentContainer().GetAutoWidth() && this.CurrentContainer().GetShowBorders())
    {
      foreach (LayoutBox row in this.CurrentContainer().GetBodyRows())
      {
        if (row.GetWeight() > 0.0f)
          this.startLocation.Y = this.page.GetContentOrigin().Y;
      }
    }
    RectangleF region;
    // Height used is cursor minus top, e.g. a start at 50 and a cursor at 650 give 600.
    if (this.boundsChanged)
      region = new RectangleF(this.changedLocation, new SizeF(this.bounds.Width, this.bounds.Y - this.changedLocation.Y));
    else
      region = new RectangleF(this.startLocation, new SizeF(this.bounds.Width, this.bounds.Y - this.startLocation.Y));
    return new PageResult(this.page, region);
  }

  internal sealed partial class LayoutResult
  {
    /// <summary>
    /// True when the row was drawn completely; LayoutRows keeps moving pages while this is false.
    /// </summary>
    private bool fitting;
    /// <summary>
    /// Location is where the row began, and Size holds the final X and Y reached by the row's
    /// cells.
    /// </summary>
    private RectangleF bounds;
  }
}
