/*
 * Holds a table of header and body rows of cells and turns it into placed PDF content; the rows
 * are built by hand or from a data source. Arrays and System.Data sources are read through a
 * DataSourceAdapter, and any other IEnumerable is read by reflection over the public properties of
 * its items. Every drawing entry point first records the available width as the minimum column
 * width. ApplyMergedCells then flags spanned cells and a RowPaginator measures or paints the rows,
 * while ComputeColumnWidths and LayoutColumns turn cell widths into column thresholds. Style
 * presets rewrite each cell's borders, shading, text fill and font weight or slant according to
 * six option flags.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Reflection;

/// <summary>
/// A CanvasElement2 that owns its rows, its column layout and its style options. Render and Paint
/// are its layout and drawing overrides: both refresh the merged-cell flags and then hand the rows
/// to a new RowPaginator. The public methods set the minimum column width first and then either
/// call the base Draw or drive a RowPaginator directly.
/// </summary>
internal sealed class DocumentTable : CanvasElement2
{
    #region Fields

    /// <summary>
    /// Header and body rows are created on first access by GetHeaderRows and GetBodyRows, each
    /// bound to this table. Everything else in this class reaches them through those getters, so
    /// code here does not see these fields as null.
    /// </summary>
    private NodeCollection2 _headerRows;
    private CellRowList _bodyRows;
    /// <summary>
    /// Set only through SetDataSource, which ignores null. BuildFromDataSource tests it against
    /// array and System.Data types before it falls back to IEnumerable.
    /// </summary>
    private object _dataSource;
    /// <summary>
    /// Names the table to use inside a DataSet. It is passed to the adapter only when the data
    /// source is a DataSet.
    /// </summary>
    private string _dataMember;
    /// <summary>
    /// Adapter for the current array or System.Data source, or null when the data source is any
    /// other object. FillHeaderRow and FillBodyRows read captions, row values and the field count
    /// from it.
    /// </summary>
    private DataSourceAdapter _adapter;
    private ChartSeriesOptions _tableProperties;
    /// <summary>
    /// One entry per column, each holding the threshold that ComputeColumnWidths and LayoutColumns
    /// compute. It is cleared whenever the data source or the data member changes.
    /// </summary>
    private ItemCollection13 _columnLayout;
    private bool _autoFit;
    /// <summary>
    /// SizeF.Empty marks the size as not yet computed, and GetCachedSize fills it on first read.
    /// Render and LayoutColumns read the field directly, so they see Empty until GetCachedSize has
    /// run.
    /// </summary>
    private SizeF _cachedSize = SizeF.Empty;
    private bool _showBorders = true;
    private bool _autoWidth;
    private Cell _activeCell;
    /// <summary>
    /// Available width for the table. Every entry point sets it from the page clip or the given
    /// bounds. ComputeColumnWidths caps each cell width to it when it is positive, and a nested
    /// table receives it minus the parent's insets.
    /// </summary>
    private float _minimumColumnWidth;
    /// <summary>
    /// Transform captured by Render from the layout, returned by GetBorderStyle.
    /// </summary>
    private ImageDescriptor _borderStyle;
    /// <summary>
    /// Bounds captured by Render. Only X is read in this class, as part of the inset given to
    /// nested tables in ComputeColumnWidths.
    /// </summary>
    private RectangleF _bounds;
    private bool _layoutPending;
    /// <summary>
    /// Option flags read by the style routines. Header row and banded rows start on and the rest
    /// start off; SetStylePresetWithOptions overwrites all six at once.
    /// </summary>
    private bool _headerRow = true;
    private bool _bandedRows = true;
    private bool _bandedColumns;
    private bool _totalRow;
    private bool _firstColumn;
    private bool _lastColumn;
    /// <summary>
    /// Set after each render or paint pass. While it is true, LayoutColumns lets distributed widths
    /// replace positive column thresholds that were not explicitly set.
    /// </summary>
    internal bool NeedsRedraw;
    /// <summary>
    /// Set by RenderAt, RenderInBounds and the Create methods that receive an explicit width or
    /// rectangle.
    /// </summary>
    internal bool HasFixedWidth;
    /// <summary>
    /// Position of the first parent column under the cell that holds this table. LayoutColumns sums
    /// the parent's thresholds from here across that cell's column span.
    /// </summary>
    internal int FirstColumnIndex;
    internal bool IsFrozen;
    internal float LineSpacing;
    internal List<int> ColumnIndexes = new List<int>();
    internal bool IsRightToLeft;
    /// <summary>
    /// SetStylePreset only records the preset here; the cells are restyled only when
    /// ApplyStylePreset is called with it.
    /// </summary>
    internal bool HasStylePreset;
    internal TableStylePreset StylePreset;
    internal bool IsEnabled = true;
    /// <summary>
    /// Body rows go through MergeSpannedCells only when one of the two merge flags is true, while
    /// header rows are always processed.
    /// </summary>
    internal bool HasVerticalMerges;
    internal bool HasHorizontalMerges;
    internal bool HasSpanning;

    /// <summary>
    /// Raised only through RaiseLayoutChanged and RaiseRedrawn, which skip the call when no handler
    /// is attached.
    /// </summary>
    private event MessageHandler2 _layoutChanged;
    private event RedrawnHandler _redrawn;

    #endregion Fields

    #region Constructors

    public DocumentTable()
    {
    }

    #endregion Constructors

    #region Accessors

    /// <summary>
    /// Created lazily, so a table with no header still returns an empty collection. The same
    /// instance is returned on every later call.
    /// </summary>
    public NodeCollection2 GetHeaderRows()
    {
        if (_headerRows == null)
            _headerRows = new NodeCollection2(this);
        return _headerRows;
    }

    public CellRowList GetBodyRows()
    {
        if (_bodyRows == null)
            _bodyRows = new CellRowList(this);
        return _bodyRows;
    }

    public object GetDataSource()
    {
        return _dataSource;
    }

    /// <summary>
    /// A null argument or the same object is ignored. Otherwise the column layout is cleared before
    /// the rebuild, because FillBodyRows and BuildFromEnumerable add a fresh column entry for each
    /// field or property.
    /// </summary>
    public void SetDataSource(object dataSource)
    {
        if (dataSource != null && dataSource != _dataSource)
        {
            _dataSource = dataSource;
            GetColumnLayout().Clear();
            OnDataSourceChanged();
        }
    }

    public string GetDataMember()
    {
        return _dataMember;
    }

    /// <summary>
    /// Only a name that differs from the current name passes this check, and then the columns are
    /// cleared and the rows rebuilt. A null name triggers the rebuild only when the current name
    /// is not null. With no data source set, the rebuild finds neither an adapter nor
    /// an enumerable and adds nothing.
    /// </summary>
    public void SetDataMember(string dataMember)
    {
        if (_dataMember != dataMember)
        {
            _dataMember = dataMember;
            GetColumnLayout().Clear();
            OnDataSourceChanged();
        }
    }

    /// <summary>
    /// Created on first access. SetTableProperties can replace it with null, after which the next
    /// get creates a fresh default object.
    /// </summary>
    public ChartSeriesOptions GetTableProperties()
    {
        if (_tableProperties == null)
            _tableProperties = new ChartSeriesOptions();
        return _tableProperties;
    }

    public void SetTableProperties(ChartSeriesOptions properties)
    {
        _tableProperties = properties;
    }

    /// <summary>
    /// Returns null for a table with no body rows.
    /// </summary>
    internal LayoutBox GetLastBodyRow()
    {
        if (GetBodyRows().Count > 0)
            return GetBodyRows()[GetBodyRows().Count - 1];
        return null;
    }

    public ItemCollection13 GetColumnLayout()
    {
        if (_columnLayout == null)
            _columnLayout = new ItemCollection13(this);
        return _columnLayout;
    }

    public bool GetAutoFit()
    {
        return _autoFit;
    }

    public void SetAutoFit(bool autoFit)
    {
        _autoFit = autoFit;
    }

    /// <summary>
    /// Computed once. Because SizeF.Empty is the "not computed" marker, a table that measures zero
    /// by zero is computed again on every call. Any nonzero result is kept, even if rows change
    /// later.
    /// </summary>
    internal SizeF GetCachedSize()
    {
        if (_cachedSize == SizeF.Empty)
            _cachedSize = ComputeSize();
        return _cachedSize;
    }

    public bool GetShowBorders()
    {
        return _showBorders;
    }

    public void SetShowBorders(bool showBorders)
    {
        _showBorders = showBorders;
    }

    internal bool GetAutoWidth()
    {
        return _autoWidth;
    }

    internal void SetAutoWidth(bool autoWidth)
    {
        _autoWidth = autoWidth;
    }

    internal Cell GetActiveCell()
    {
        return _activeCell;
    }

    internal void SetActiveCell(Cell cell)
    {
        _activeCell = cell;
    }

    internal ImageDescriptor GetBorderStyle()
    {
        return _borderStyle;
    }

    internal bool HasLayoutChangedHandlers()
    {
        return _layoutChanged != null;
    }

    internal bool HasRedrawHandlers()
    {
        return _redrawn != null;
    }

    internal bool GetIsLayoutPending()
    {
        return _layoutPending;
    }

    internal void SetLayoutPending(bool pending)
    {
        _layoutPending = pending;
    }

    internal float GetMinimumColumnWidth()
    {
        return _minimumColumnWidth;
    }

    internal void SetMinimumColumnWidth(float width)
    {
        _minimumColumnWidth = width;
    }

    #endregion Accessors

    #region Events

    public void AddLayoutChangedHandler(MessageHandler2 handler)
    {
        _layoutChanged += handler;
    }

    public void RemoveLayoutChangedHandler(MessageHandler2 handler)
    {
        _layoutChanged -= handler;
    }

    public void AddRedrawnHandler(RedrawnHandler handler)
    {
        _redrawn += handler;
    }

    public void RemoveRedrawnHandler(RedrawnHandler handler)
    {
        _redrawn -= handler;
    }

    /// <summary>
    /// The item is passed to handlers unchanged, with this table as the sender.
    /// </summary>
    internal void RaiseLayoutChanged(BoundedItem item)
    {
        if (HasLayoutChangedHandlers())
            _layoutChanged(this, item);
    }

    internal void RaiseRedrawn(StyledElement element)
    {
        if (HasRedrawHandlers())
            _redrawn(this, element);
    }

    #endregion Events

    #region Rendering

    public void RenderAt(PageCanvas canvas, PointF location, float width)
    {
        RenderAt(canvas, location.X, location.Y, width);
    }

    /// <summary>
    /// The width becomes both the minimum column width and the width of the bounds. The zero height
    /// leaves the vertical extent to the paginator.
    /// </summary>
    public void RenderAt(PageCanvas canvas, float x, float y, float width)
    {
        SetMinimumColumnWidth(width);
        HasFixedWidth = true;
        RectangleF bounds = new RectangleF(x, y, width, 0f);
        RenderInBounds(canvas, bounds);
    }

    /// <summary>
    /// Clones the argument, not this instance. MemberwiseClone is shallow: the copy shares the row
    /// collections, column layout, data source and adapter with the original, so changing rows
    /// through either table affects both.
    /// </summary>
    internal DocumentTable CloneTable(DocumentTable table)
    {
        return (DocumentTable)table.MemberwiseClone();
    }

    /// <summary>
    /// Paints directly onto a canvas instead of a page. Merged-cell flags are set before the
    /// paginator runs, and NeedsRedraw is set only after the pass.
    /// </summary>
    public void RenderInBounds(PageCanvas canvas, RectangleF bounds)
    {
        ApplyMergedCells();
        SetMinimumColumnWidth(bounds.Width);
        HasFixedWidth = true;
        RowPaginator paginator = new RowPaginator(this);
        paginator.LayoutInRegion(canvas, bounds);
        NeedsRedraw = true;
    }

    /// <summary>
    /// Uses the page's current clip width as the available width. A zero X or Y is replaced by half
    /// the DashScale of the fore or line brush of a new BrushSet. Render later compares the
    /// location with half the fore brush DashScale on both axes and, on a match, may move the
    /// table.
    /// </summary>
    public PageResult CreateFromPoint(PdfPage4 page, PointF location)
    {
        SizeF clipSize = page.GetCurrentRecord().GetClipSize();
        SetMinimumColumnWidth(clipSize.Width);
        if (location.X == 0f)
            location.X = BrushSet.Create().GetForeBrush().DashScale() / 2f;
        if (location.Y == 0f)
            location.Y = BrushSet.Create().GetLineBrush().DashScale() / 2f;
        PlacedItem result = Draw(page, location);
        NeedsRedraw = true;
        return (PageResult)result;
    }

    /// <summary>
    /// Unlike CreateFromPoint, a zero coordinate is kept as given, and the context is passed to
    /// Draw cast to ImageDescriptor. A null page is rejected before its clip is read.
    /// </summary>
    public PageResult CreateStyledFromPoint(PdfPage4 page, PointF location, LayoutContext context)
    {
        if (page == null)
            throw new ArgumentNullException(StringResolver.Decode(-75628209));
        SizeF clipSize = page.GetCurrentRecord().GetClipSize();
        SetMinimumColumnWidth(clipSize.Width);
        PlacedItem result = Draw(page, location, (ImageDescriptor)context);
        NeedsRedraw = true;
        return (PageResult)result;
    }

    /// <summary>
    /// Takes the rectangle's width as the available width and marks the width as fixed. The
    /// rectangle itself is passed to Draw.
    /// </summary>
    public PageResult CreateInRect(PdfPage4 page, RectangleF bounds)
    {
        SetMinimumColumnWidth(bounds.Width);
        HasFixedWidth = true;
        PlacedItem result = Draw(page, bounds);
        NeedsRedraw = true;
        return (PageResult)result;
    }

    public PageResult CreateStyledInRect(PdfPage4 page, RectangleF bounds, LayoutContext context)
    {
        SetMinimumColumnWidth(bounds.Width);
        HasFixedWidth = true;
        PlacedItem result = Draw(page, bounds, (ImageDescriptor)context);
        NeedsRedraw = true;
        return (PageResult)result;
    }

    /// <summary>
    /// Works like CreateFromPoint without the zero-coordinate substitution, and HasFixedWidth is
    /// left as it was.
    /// </summary>
    public PageResult CreateAt(PdfPage4 page, float x, float y)
    {
        SizeF clipSize = page.GetCurrentRecord().GetClipSize();
        SetMinimumColumnWidth(clipSize.Width);
        PlacedItem result = Draw(page, x, y);
        NeedsRedraw = true;
        return (PageResult)result;
    }

    /// <summary>
    /// Applies the same zero-coordinate substitution as CreateFromPoint, then draws with the given
    /// context.
    /// </summary>
    public PageResult CreateStyledAt(PdfPage4 page, float x, float y, LayoutContext context)
    {
        SizeF clipSize = page.GetCurrentRecord().GetClipSize();
        SetMinimumColumnWidth(clipSize.Width);
        if (x == 0f)
            x = BrushSet.Create().GetForeBrush().DashScale() / 2f;
        if (y == 0f)
            y = BrushSet.Create().GetLineBrush().DashScale() / 2f;
        PlacedItem result = Draw(page, x, y, (ImageDescriptor)context);
        NeedsRedraw = true;
        return (PageResult)result;
    }

    public PageResult CreateWithWidth(PdfPage4 page, float x, float y, float width)
    {
        return CreateWithWidthStyled(page, x, y, width, null);
    }

    /// <summary>
    /// The rectangle's width is width plus x, and that sum becomes the minimum column width: x 20
    /// and width 300 give 320. Unlike the other Create methods, this path does not set NeedsRedraw.
    /// </summary>
    public PageResult CreateWithWidthStyled(PdfPage4 page, float x, float y, float width, LayoutContext context)
    {
        RectangleF bounds = new RectangleF(x, y, width + x, 0f);
        SetMinimumColumnWidth(bounds.Width);
        HasFixedWidth = true;
        return (PageResult)Draw(page, bounds, (ImageDescriptor)context);
    }

    /// <summary>
    /// Layout override. A negative width is rejected first. Then the first-cell border offset may
    /// be applied, merged cells are flagged, the transform and bounds are stored, and the
    /// paginator's measurement is returned.
    /// </summary>
    protected override PlacedItem Render(ElementLayout layout)
    {
        if (layout.GetBounds().Width < 0f)
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75600934));

        if (GetBodyRows().Count != 0)
        {
            BrushSet firstBorders = GetBodyRows()[0].GetChildren()[0].GetStyle().GetBorders();
            if (firstBorders != null && firstBorders.GetBackBrush() != null && firstBorders.GetBackBrush().DashScale() != 1f)
            {
                float offsetX = firstBorders.GetBackBrush().DashScale() / 2f;
                float offsetY = firstBorders.GetLineBrush().DashScale() / 2f;
                if (layout.GetBounds().Location.X == BrushSet.Create().GetForeBrush().DashScale() / 2f
                    && layout.GetBounds().Location.Y == BrushSet.Create().GetForeBrush().DashScale() / 2f)
                {
                    layout.SetBounds(new RectangleF(offsetX, offsetY, _cachedSize.Width, _cachedSize.Height));
                }
            }
        }

        // The transform and bounds are stored before measuring, so any width calculation run
        // during measuring sees this layout's X through _bounds.
        ApplyMergedCells();
        _borderStyle = layout.GetTransform();
        _bounds = layout.GetBounds();
        RowPaginator paginator = new RowPaginator(this);
        return (PageResult)paginator.Measure(layout);
    }

    /// <summary>
    /// Paint override: lays the rows out from the canvas origin after refreshing the merged-cell
    /// flags, then sets NeedsRedraw.
    /// </summary>
    protected override void Paint(PageCanvas canvas)
    {
        ApplyMergedCells();
        RowPaginator paginator = new RowPaginator(this);
        paginator.LayoutAtPoint(canvas, PointF.Empty);
        NeedsRedraw = true;
    }

    #endregion Rendering

    #region Cell merging and sizes

    /// <summary>
    /// Header spans are always processed, and each spanning header cell's row span is copied onto
    /// the cells it covers to its right. Body spans are processed only when a merge flag is set,
    /// and the row span is not copied there. Repeated calls set the same flags again.
    /// </summary>
    internal void ApplyMergedCells()
    {
        MergeSpannedCells(index => GetHeaderRows()[index], GetHeaderRows().GetCount(), true, -75628279);
        if (HasVerticalMerges || HasHorizontalMerges)
            MergeSpannedCells(index => GetBodyRows()[index], GetBodyRows().Count, false, -75628198);
    }

    /// <summary>
    /// For each cell whose column or row span exceeds 1, flags the cells it covers. rowAt gives row
    /// access by index, so the same walk serves header and body rows. rowSpanErrorId selects the
    /// message for a row span that runs past the last row. Each row's Index is set to the largest
    /// row span among its cells.
    /// </summary>
    private static void MergeSpannedCells(Func<int, LayoutBox> rowAt, int rowCount, bool copyRowSpan, int rowSpanErrorId)
    {
        for (int rowIndex = 0; rowIndex < rowCount; rowIndex++)
        {
            LayoutBox row = rowAt(rowIndex);
            var cells = row.GetChildren();
            int cellCount = cells.Count();
            int maxRowSpan = 0;
            for (int columnIndex = 0; columnIndex < cellCount; columnIndex++)
            {
                Cell cell = cells[columnIndex];
                // The row span is taken before merged cells are skipped, so covered cells count
                // toward the row's Index too.
                maxRowSpan = Math.Max(maxRowSpan, cell.GetRowSpan());
                // Cells already covered by an earlier span are skipped, so a span that starts
                // inside another span is never applied.
                if (cell.GetIsHorizontallyMerged() || cell.GetIsVerticallyMerged())
                    continue;

                int columnSpan = cell.GetColumnSpan();
                int rowSpan = cell.GetRowSpan();
                if (columnSpan <= 1 && rowSpan <= 1)
                    continue;

                // A span must fit: the column span may not run past this row's last cell, and the
                // row span may not run past the last row; otherwise an ArgumentException names the
                // zero-based column and row. Example: in a 4-row group, a cell in row 2 with row
                // span 3 fails because 3 + 2 > 4, while row span 2 fits. Lower rows are then
                // indexed at the same positions without a check.
                if (columnSpan + columnIndex > cells.Count())
                    throw new ArgumentException(string.Format(StringResolver.Decode(-75628198), columnIndex.ToString(), rowIndex.ToString()));
                if (rowSpan + rowIndex > rowCount)
                    throw new ArgumentException(string.Format(StringResolver.Decode(rowSpanErrorId), columnIndex.ToString(), rowIndex.ToString()));

                // Block span: the start cell gets both start flags, the rest of its own row gets
                // both merged flags, and in each covered lower row the start column is flagged
                // vertical and the others both. Example: column span 2 and row span 3 at row 0,
                // column 1 flag cell 2 of row 0 both ways, then cell 1 vertical and cell 2 both in
                // rows 1 and 2.
                if (columnSpan > 1 && rowSpan > 1)
                {
                    cell.SetIsHorizontalMergeStart(true);
                    cell.SetIsVerticalMergeStart(true);
                    for (int offset = 1; offset < columnSpan; offset++)
                    {
                        Cell merged = cells[columnIndex + offset];
                        merged.SetIsHorizontallyMerged(true);
                        merged.SetIsVerticallyMerged(true);
                        if (copyRowSpan)
                            merged.SetRowSpan(rowSpan);
                    }
                    for (int rowOffset = 1; rowOffset < rowSpan; rowOffset++)
                    {
                        var spannedCells = rowAt(rowIndex + rowOffset).GetChildren();
                        spannedCells[columnIndex].SetIsVerticallyMerged(true);
                        for (int offset = 1; offset < columnSpan; offset++)
                        {
                            spannedCells[columnIndex + offset].SetIsHorizontallyMerged(true);
                            spannedCells[columnIndex + offset].SetIsVerticallyMerged(true);
                        }
                    }
                }
                else if (columnSpan > 1 && rowSpan == 1)
                {
                    cell.SetIsHorizontalMergeStart(true);
                    for (int offset = 1; offset < columnSpan; offset++)
                        cells[columnIndex + offset].SetIsHorizontallyMerged(true);
                }
                else if (columnSpan == 1 && rowSpan > 1)
                {
                    for (int rowOffset = 1; rowOffset < rowSpan; rowOffset++)
                        rowAt(rowIndex + rowOffset).GetChildren()[columnIndex].SetIsVerticallyMerged(true);
                }
            }
            // Largest GetRowSpan value among the row's cells, or 0 for a row with no cells.
            row.Index = maxRowSpan;
        }
    }

    /// <summary>
    /// Width comes from the column layout's ComputeWeight. Height is the sum of GetCachedWidth over
    /// every header row and body row.
    /// </summary>
    private SizeF ComputeSize()
    {
        float height = 0f;
        float width = GetColumnLayout().ComputeWeight();
        foreach (LayoutBox row in GetHeaderRows())
            height += row.GetCachedWidth();
        foreach (LayoutBox row in GetBodyRows())
            height += row.GetCachedWidth();
        return new SizeF(width, height);
    }

    /// <summary>
    /// Derives one width per column in five passes and writes them to the column thresholds: header
    /// maxima, body maxima, widening for spanning cells, optional redistribution, then write-back.
    /// The array has one slot per column layout entry, so body rows are read up to that count and
    /// must have that many cells.
    /// </summary>
    internal void ComputeColumnWidths()
    {
        float[] widths = new float[GetColumnLayout().Count()];
        float maxWidth = 0f;

        // Header pass: the cell count of the first header row sets how many columns are scanned,
        // and each column takes its widest header cell over all header rows. Each width is first
        // capped at the minimum column width when that is positive. Example: with a cap of 150,
        // header widths 90 and 200 in one column give min(200, 150) = 150.
        if (GetHeaderRows().GetCount() > 0)
        {
            int headerColumnCount = GetHeaderRows()[0].GetChildren().Count();
            for (int column = 0; column < headerColumnCount; column++)
            {
                maxWidth = 0f;
                for (int row = 0; row < GetHeaderRows().GetCount(); row++)
                {
                    float cellWidth = GetHeaderRows()[row].GetChildren()[column].GetWidth();
                    if (GetMinimumColumnWidth() > 0)
                        cellWidth = Math.Min(GetMinimumColumnWidth(), cellWidth);
                    maxWidth = Math.Max(maxWidth, cellWidth);
                }
                widths[column] = maxWidth;
            }
        }

        // Body pass: only cells that span one column and are not horizontally merged count, plus
        // any cell holding a nested DocumentTable, whatever its span. The running maximum starts
        // from the header width and is raised to the column's current threshold.
        maxWidth = 0f;
        for (int column = 0; column < GetColumnLayout().Count(); column++)
        {
            for (int row = 0; row < GetBodyRows().Count; row++)
            {
                LayoutBox bodyRow = GetBodyRows()[row];
                Cell cell = bodyRow.GetChildren()[column];
                if (cell.GetColumnSpan() == 1 && !cell.GetIsHorizontallyMerged() || cell.GetValue() is DocumentTable)
                {
                    DocumentTable nestedTable = cell.GetValue() as DocumentTable;
                    // When the row's table properties do not report Visible, the nested table's
                    // minimum width becomes this table's minimum less both margins, half the
                    // cell's back brush DashScale and _bounds.X. Example: minimum 500, margins 5
                    // and 5, back brush DashScale 1 and X 36 give an inset of 46.5 and a nested
                    // minimum of 453.5. With a zero minimum the nested table is left unchanged.
                    if (nestedTable != null && !bodyRow.GetContainer().GetTableProperties().Visible())
                    {
                        float inset = bodyRow.GetContainer().GetTableProperties().Margin().GetRight()
                            + bodyRow.GetContainer().GetTableProperties().Margin().GetLeft()
                            + cell.GetStyle().GetBorders().GetBackBrush().DashScale() / 2f
                            + _bounds.X;
                        if (GetMinimumColumnWidth() != 0f)
                            nestedTable.SetMinimumColumnWidth(GetMinimumColumnWidth() - inset);
                    }
                    float cellWidth = cell.GetWidth();
                    if (GetMinimumColumnWidth() > 0)
                        cellWidth = Math.Min(GetMinimumColumnWidth(), cellWidth);
                    // Example: a header width of 80 and body cells of 60 and 120, capped at 100,
                    // give 100. A column threshold of 110 would raise the result to 110.
                    maxWidth = Math.Max(widths[column], Math.Max(maxWidth, cellWidth));
                    maxWidth = Math.Max(GetColumnLayout()[column].GetThreshold(), maxWidth);
                }
            }
            // The result replaces the header width only when body rows exist. A column in which no
            // body cell qualifies then gets 0, not its header width.
            if (GetBodyRows().Count != 0)
                widths[column] = maxWidth;
            maxWidth = 0f;
        }

        // Span pass: a body cell that spans several columns and is wider than their combined
        // widths spreads the excess evenly across them. Example: span 2 over widths 40 and 60 with
        // a cell width of 130 adds 15 to each, giving 55 and 75. Cells are visited left to right,
        // so a later span sees widths already raised by an earlier one.
        for (int row = 0; row < GetBodyRows().Count; row++)
        {
            for (int column = 0; column < GetColumnLayout().Count(); column++)
            {
                Cell cell = GetBodyRows()[row].GetChildren()[column];
                if (cell.GetColumnSpan() > 1)
                {
                    float spannedWidth = widths[column];
                    for (int offset = 1; offset < cell.GetColumnSpan(); offset++)
                        spannedWidth += widths[column + offset];

                    if (cell.GetWidth() > spannedWidth)
                    {
                        float extra = (cell.GetWidth() - spannedWidth) / cell.GetColumnSpan();
                        for (int spanned = column; spanned < column + cell.GetColumnSpan(); spanned++)
                            widths[spanned] += extra;
                    }
                }
            }
        }

        // With auto width on and a known minimum width, all measured widths are discarded, and the
        // column layout's own distribution of that width is used instead.
        if (GetAutoWidth() && GetMinimumColumnWidth() != 0f)
            widths = GetColumnLayout().Distribute(GetMinimumColumnWidth());

        // Write-back: a negative threshold is always replaced, and a positive one is replaced only
        // when isThresholdSet is false. A zero threshold and explicitly set thresholds are kept.
        for (int column = 0; column < GetColumnLayout().Count(); column++)
        {
            MouseInputState columnState = GetColumnLayout()[column];
            if (columnState.GetThreshold() < 0f)
                columnState.threshold = widths[column];
            else if (columnState.GetThreshold() > 0f && !columnState.isThresholdSet)
                columnState.threshold = widths[column];
        }
    }

    /// <summary>
    /// Fits the columns into the given bounds. For a table nested in a cell, it then shares the
    /// cell's width among the free columns. For auto-width tables it may finally redistribute over
    /// the full width.
    /// </summary>
    internal void LayoutColumns(RectangleF bounds)
    {
        // Distribute receives bounds.Width minus bounds.X: X 36 and width 540 give 504. Negative
        // thresholds always take the distributed value. Positive thresholds that were not
        // explicitly set take it only when it is positive and NeedsRedraw is set.
        float[] widths = GetColumnLayout().Distribute(bounds.Width - bounds.X);
        for (int column = 0; column < GetColumnLayout().Count(); column++)
        {
            MouseInputState columnState = GetColumnLayout()[column];
            if (columnState.GetThreshold() < 0f)
                columnState.threshold = widths[column];
            else if (columnState.GetThreshold() > 0f && !columnState.isThresholdSet && widths[column] > 0f && NeedsRedraw)
                columnState.threshold = widths[column];
        }

        // Nested case, taken when an active cell is set and neither this table's nor the
        // containing table's properties report Visible. The parent columns under the active cell,
        // starting at FirstColumnIndex, are summed, and this table's explicitly set positive
        // columns are subtracted. What remains, less the cell padding (or the parent margins when
        // the cell has no padding), is split among the other columns.
        Cell activeCell = GetActiveCell();
        if (activeCell != null && !GetTableProperties().Visible() && !activeCell.GetRow().GetContainer().GetTableProperties().Visible())
        {
            DocumentTable parentTable = activeCell.GetRow().GetContainer();
            float insets = 0f;
            float spannedWidth = 0f;
            int freeColumns = GetColumnLayout().Count();
            if (activeCell.GetStyle().GetPadding() != null)
                insets += activeCell.GetStyle().GetPadding().GetLeft() + activeCell.GetStyle().GetPadding().GetRight();
            else if (parentTable.GetTableProperties().Margin() != null)
                insets += parentTable.GetTableProperties().Margin().GetLeft() + parentTable.GetTableProperties().Margin().GetRight();

            for (int offset = 0; offset < activeCell.GetColumnSpan(); offset++)
                spannedWidth += parentTable.GetColumnLayout()[FirstColumnIndex + offset].GetThreshold();

            for (int column = 0; column < GetColumnLayout().Count(); column++)
            {
                if (GetColumnLayout()[column].GetThreshold() > 0f && GetColumnLayout()[column].isThresholdSet)
                {
                    spannedWidth -= GetColumnLayout()[column].GetThreshold();
                    freeColumns--;
                }
            }

            // Example: parent columns of 100 and 150 under a two-column span give 250, one fixed
            // column of 50 leaves 200 for 2 free columns, and padding of 4 and 4 gives (200 - 8) /
            // 2 = 96 each. Nothing changes when the remainder does not exceed the insets or when
            // the cell is right-aligned.
            if (spannedWidth > insets)
            {
                float columnWidth = (spannedWidth - insets) / freeColumns;
                if (activeCell.GetFormat().GetAlignment() != TextAlignment.Right)
                {
                    for (int column = 0; column < GetColumnLayout().Count(); column++)
                    {
                        if (!GetColumnLayout()[column].isThresholdSet)
                            GetColumnLayout()[column].threshold = columnWidth;
                    }
                }
            }
        }

        // Auto-width redistribution, applied when the active cell's row has a positive cached
        // height that is smaller than this table's cached width. This time the full bounds.Width
        // is distributed without subtracting X, and every column is assigned through SetThreshold
        // regardless of earlier values.
        if (activeCell != null && activeCell.GetRow().GetCachedHeight() > 0f && GetAutoWidth() && _cachedSize.Width > activeCell.GetRow().GetCachedHeight())
        {
            widths = GetColumnLayout().Distribute(bounds.Width);
            for (int column = 0; column < GetColumnLayout().Count(); column++)
                GetColumnLayout()[column].SetThreshold(widths[column]);
        }
    }

    #endregion Cell merging and sizes

    #region Data source

    /// <summary>
    /// Every change of data source or data member rebuilds the rows at once.
    /// </summary>
    private void OnDataSourceChanged()
    {
        BuildFromDataSource();
    }

    /// <summary>
    /// The first matching type wins, in the order array, DataColumn, DataTable, DataView, DataSet,
    /// and only the DataSet form uses the data member. The adapter field is overwritten even when
    /// no type matches. The header is filled before the body rows.
    /// </summary>
    private void BuildFromDataSource()
    {
        Array array = _dataSource as Array;
        DataSet dataSet = _dataSource as DataSet;
        DataColumn dataColumn = _dataSource as DataColumn;
        DataTable dataTable = _dataSource as DataTable;
        DataView dataView = _dataSource as DataView;

        DataSourceAdapter adapter = null;
        if (array != null)
            adapter = new DataSourceAdapter(array);
        else if (dataColumn != null)
            adapter = new DataSourceAdapter(dataColumn);
        else if (dataTable != null)
            adapter = new DataSourceAdapter(dataTable);
        else if (dataView != null)
            adapter = new DataSourceAdapter(dataView);
        else if (dataSet != null)
            adapter = new DataSourceAdapter(dataSet, _dataMember);

        _adapter = adapter;
        if (adapter == null)
        {
            BuildFromEnumerable();
            return;
        }
        FillHeaderRow();
        FillBodyRows();
    }

    /// <summary>
    /// Fallback for any other IEnumerable. The first non-null item fixes the columns as its public
    /// instance properties, adds one column layout entry per property and a header row of property
    /// names. Unlike the adapter path, header and body rows are not cleared first, so these rows
    /// are added after any already present.
    /// </summary>
    private void BuildFromEnumerable()
    {
        if (!(_dataSource is IEnumerable))
            return;

        PropertyInfo[] properties = null;
        foreach (object item in (IEnumerable)_dataSource)
        {
            if (item == null)
                continue;

            properties = item.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public);
            GetColumnLayout().FillWithNewItems(properties.Length);
            LayoutBox headerRow = new LayoutBox(this);
            foreach (PropertyInfo property in properties)
            {
                Cell headerCell = new Cell();
                headerCell.SetValue(property.Name);
                headerRow.GetChildren().Add(headerCell);
            }
            GetHeaderRows().Add(headerRow);
            break;
        }

        // Each non-null item becomes a body row. Its values are looked up by property name on the
        // item's own type and turned into strings with Convert.ToString. properties is set
        // whenever a non-null item exists, so this loop never reads it while null, and a sequence
        // of only nulls yields no rows.
        foreach (object item in (IEnumerable)_dataSource)
        {
            if (item == null)
                continue;

            LayoutBox row = new LayoutBox(this);
            foreach (PropertyInfo property in properties)
            {
                PropertyInfo itemProperty = item.GetType().GetProperty(property.Name);
                Cell cell = new Cell(row);
                cell.SetValue(Convert.ToString(itemProperty.GetValue(item, null)));
                row.GetChildren().Add(cell);
            }
            GetBodyRows().AddRow(row);
        }
    }

    /// <summary>
    /// Walks the adapter's rows. GetRowValues receives the index by reference and is what moves it
    /// forward, so the loop relies on it advancing. Each row gets one cell per field. After the
    /// rows, one column layout entry per field is added.
    /// </summary>
    private void FillBodyRows()
    {
        if (_adapter != null)
        {
            int rowIndex = 0;
            GetBodyRows().Clear();
            while (rowIndex < _adapter.GetRowCount())
            {
                LayoutBox row = new LayoutBox(this);
                string[] values = _adapter.GetRowValues(ref rowIndex);
                if (values == null)
                    break;
                for (int field = 0; field < _adapter.GetFieldCount(); field++)
                {
                    Cell cell = new Cell(row);
                    cell.SetValue(values[field]);
                    row.GetChildren().Add(cell);
                }
                GetBodyRows().AddRow(row);
            }
        }
        for (int field = 0; field < _adapter.GetFieldCount(); field++)
            GetColumnLayout().AddExisting(new MouseInputState(this));
    }

    /// <summary>
    /// Replaces the header with a single row of captions, one cell per field. When the adapter
    /// gives no captions, the header is left empty.
    /// </summary>
    private void FillHeaderRow()
    {
        GetHeaderRows().Clear();
        string[] captions = _adapter.GetColumnCaptions();
        if (captions == null)
            return;

        LayoutBox row = new LayoutBox(this);
        for (int field = 0; field < _adapter.GetFieldCount(); field++)
        {
            Cell cell = new Cell(row);
            cell.SetValue(captions[field]);
            row.GetChildren().Add(cell);
        }
        GetHeaderRows().Add(row);
    }

    #endregion Data source

    #region Style presets

    /// <summary>
    /// Records the preset only; nothing in the cells changes until ApplyStylePreset runs.
    /// </summary>
    public void SetStylePreset(TableStylePreset preset)
    {
        HasStylePreset = true;
        StylePreset = preset;
    }

    /// <summary>
    /// Copies the six options from the flag set before recording the preset: FlagFour to header
    /// row, FlagSix to total row, FlagThree to first column, FlagFive to last column, FlagOne to
    /// banded columns and FlagTwo to banded rows.
    /// </summary>
    public void SetStylePresetWithOptions(TableStylePreset preset, FlagSet4 options)
    {
        _headerRow = options.FlagFour();
        _totalRow = options.FlagSix();
        _firstColumn = options.FlagThree();
        _lastColumn = options.FlagFive();
        _bandedColumns = options.FlagOne();
        _bandedRows = options.FlagTwo();
        SetStylePreset(preset);
    }

    /// <summary>
    /// Maps each preset to one style routine and its colors; the accent variants of a family differ
    /// only in the colors passed. Unknown values return without touching the cells. The routines
    /// toggle boldness instead of setting it, so applying a preset twice to the same cells flips
    /// bold text back to regular.
    /// </summary>
    internal void ApplyStylePreset(TableStylePreset preset)
    {
        switch (preset)
        {
            default:
                return;
            case TableStylePreset.TableGrid:
                ApplyTableGrid(Color.FromArgb(0, 0, 0));
                return;
            case TableStylePreset.TableGridLight:
                ApplyTableGrid(Color.FromArgb(191, 191, 191));
                return;
            case TableStylePreset.PlainTable1:
                ApplyPlainTable1(Color.FromArgb(191, 191, 191), Color.FromArgb(242, 242, 242));
                return;
            case TableStylePreset.PlainTable2:
                ApplyPlainTable2(Color.FromArgb(127, 127, 127));
                return;
            case TableStylePreset.PlainTable3:
                ApplyPlainTable3(Color.FromArgb(127, 127, 127), Color.FromArgb(242, 242, 242));
                return;
            case TableStylePreset.PlainTable4:
                ApplyPlainTable4(Color.FromArgb(242, 242, 242));
                return;
            case TableStylePreset.PlainTable5:
                ApplyPlainTable5(Color.FromArgb(127, 127, 127), Color.FromArgb(242, 242, 242));
                return;
            case TableStylePreset.GridTable1Light:
                ApplyGridTable1Light(Color.FromArgb(153, 153, 153), Color.FromArgb(102, 102, 102));
                return;
            case TableStylePreset.GridTable1LightAccent1:
                ApplyGridTable1Light(Color.FromArgb(189, 214, 238), Color.FromArgb(156, 194, 229));
                return;
            case TableStylePreset.GridTable1LightAccent2:
                ApplyGridTable1Light(Color.FromArgb(247, 202, 172), Color.FromArgb(244, 176, 131));
                return;
            case TableStylePreset.GridTable1LightAccent3:
                ApplyGridTable1Light(Color.FromArgb(219, 219, 219), Color.FromArgb(201, 201, 201));
                return;
            case TableStylePreset.GridTable1LightAccent4:
                ApplyGridTable1Light(Color.FromArgb(255, 229, 153), Color.FromArgb(255, 217, 102));
                return;
            case TableStylePreset.GridTable1LightAccent5:
                ApplyGridTable1Light(Color.FromArgb(180, 198, 231), Color.FromArgb(142, 170, 219));
                return;
            case TableStylePreset.GridTable1LightAccent6:
                ApplyGridTable1Light(Color.FromArgb(192, 224, 179), Color.FromArgb(168, 208, 141));
                return;
            case TableStylePreset.GridTable2:
                ApplyGridTable2(Color.FromArgb(102, 102, 102), Color.FromArgb(204, 204, 204));
                return;
            case TableStylePreset.GridTable2Accent1:
                ApplyGridTable2(Color.FromArgb(156, 194, 229), Color.FromArgb(222, 234, 246));
                return;
            case TableStylePreset.GridTable2Accent2:
                ApplyGridTable2(Color.FromArgb(244, 176, 131), Color.FromArgb(251, 228, 213));
                return;
            case TableStylePreset.GridTable2Accent3:
                ApplyGridTable2(Color.FromArgb(201, 201, 201), Color.FromArgb(237, 237, 237));
                return;
            case TableStylePreset.GridTable2Accent4:
                ApplyGridTable2(Color.FromArgb(255, 217, 102), Color.FromArgb(255, 242, 204));
                return;
            case TableStylePreset.GridTable2Accent5:
                ApplyGridTable2(Color.FromArgb(142, 170, 219), Color.FromArgb(217, 226, 243));
                return;
            case TableStylePreset.GridTable2Accent6:
                ApplyGridTable2(Color.FromArgb(168, 208, 141), Color.FromArgb(226, 239, 217));
                return;
            case TableStylePreset.GridTable3:
                ApplyGridTable3(Color.FromArgb(102, 102, 102), Color.FromArgb(204, 204, 204));
                return;
            case TableStylePreset.GridTable3Accent1:
                ApplyGridTable3(Color.FromArgb(156, 194, 229), Color.FromArgb(222, 234, 246));
                return;
            case TableStylePreset.GridTable3Accent2:
                ApplyGridTable3(Color.FromArgb(244, 176, 131), Color.FromArgb(251, 228, 213));
                return;
            case TableStylePreset.GridTable3Accent3:
                ApplyGridTable3(Color.FromArgb(201, 201, 201), Color.FromArgb(237, 237, 237));
                return;
            case TableStylePreset.GridTable3Accent4:
                ApplyGridTable3(Color.FromArgb(255, 217, 102), Color.FromArgb(255, 242, 204));
                return;
            case TableStylePreset.GridTable3Accent5:
                ApplyGridTable3(Color.FromArgb(142, 170, 219), Color.FromArgb(217, 226, 243));
                return;
            case TableStylePreset.GridTable3Accent6:
                ApplyGridTable3(Color.FromArgb(168, 208, 141), Color.FromArgb(226, 239, 217));
                return;
            case TableStylePreset.GridTable4:
                ApplyGridTable4(Color.FromArgb(102, 102, 102), Color.FromArgb(204, 204, 204), Color.FromArgb(0, 0, 0));
                return;
            case TableStylePreset.GridTable4Accent1:
                ApplyGridTable4(Color.FromArgb(156, 194, 229), Color.FromArgb(222, 234, 246), Color.FromArgb(91, 155, 213));
                return;
            case TableStylePreset.GridTable4Accent2:
                ApplyGridTable4(Color.FromArgb(244, 176, 131), Color.FromArgb(251, 228, 213), Color.FromArgb(237, 125, 49));
                return;
            case TableStylePreset.GridTable4Accent3:
                ApplyGridTable4(Color.FromArgb(201, 201, 201), Color.FromArgb(237, 237, 237), Color.FromArgb(165, 165, 165));
                return;
            case TableStylePreset.GridTable4Accent4:
                ApplyGridTable4(Color.FromArgb(255, 217, 102), Color.FromArgb(255, 242, 204), Color.FromArgb(255, 192, 0));
                return;
            case TableStylePreset.GridTable4Accent5:
                ApplyGridTable4(Color.FromArgb(142, 170, 219), Color.FromArgb(217, 226, 243), Color.FromArgb(68, 114, 196));
                return;
            case TableStylePreset.GridTable4Accent6:
                ApplyGridTable4(Color.FromArgb(168, 208, 141), Color.FromArgb(226, 239, 217), Color.FromArgb(112, 173, 71));
                return;
            case TableStylePreset.GridTable5Dark:
                ApplyGridTable5Dark(Color.FromArgb(0, 0, 0), Color.FromArgb(153, 153, 153), Color.FromArgb(204, 204, 204));
                return;
            case TableStylePreset.GridTable5DarkAccent1:
                ApplyGridTable5Dark(Color.FromArgb(91, 155, 213), Color.FromArgb(189, 214, 238), Color.FromArgb(222, 234, 246));
                return;
            case TableStylePreset.GridTable5DarkAccent2:
                ApplyGridTable5Dark(Color.FromArgb(237, 125, 49), Color.FromArgb(247, 202, 172), Color.FromArgb(251, 228, 213));
                return;
            case TableStylePreset.GridTable5DarkAccent3:
                ApplyGridTable5Dark(Color.FromArgb(165, 165, 165), Color.FromArgb(219, 219, 219), Color.FromArgb(237, 237, 237));
                return;
            case TableStylePreset.GridTable5DarkAccent4:
                ApplyGridTable5Dark(Color.FromArgb(255, 192, 0), Color.FromArgb(255, 229, 153), Color.FromArgb(255, 242, 204));
                return;
            case TableStylePreset.GridTable5DarkAccent5:
                ApplyGridTable5Dark(Color.FromArgb(68, 114, 196), Color.FromArgb(180, 198, 231), Color.FromArgb(217, 226, 243));
                return;
            case TableStylePreset.GridTable5DarkAccent6:
                ApplyGridTable5Dark(Color.FromArgb(112, 171, 71), Color.FromArgb(197, 224, 179), Color.FromArgb(226, 239, 217));
                return;
            case TableStylePreset.GridTable6Colorful:
                ApplyGridTable6Colorful(Color.FromArgb(102, 102, 102), Color.FromArgb(204, 204, 204), Color.FromArgb(0, 0, 0));
                return;
            case TableStylePreset.GridTable6ColorfulAccent1:
                ApplyGridTable6Colorful(Color.FromArgb(156, 194, 229), Color.FromArgb(222, 234, 246), Color.FromArgb(46, 116, 181));
                return;
            case TableStylePreset.GridTable6ColorfulAccent2:
                ApplyGridTable6Colorful(Color.FromArgb(244, 176, 131), Color.FromArgb(251, 228, 213), Color.FromArgb(196, 89, 17));
                return;
            case TableStylePreset.GridTable6ColorfulAccent3:
                ApplyGridTable6Colorful(Color.FromArgb(201, 201, 201), Color.FromArgb(237, 237, 237), Color.FromArgb(123, 123, 123));
                return;
            case TableStylePreset.GridTable6ColorfulAccent4:
                ApplyGridTable6Colorful(Color.FromArgb(255, 217, 102), Color.FromArgb(255, 242, 204), Color.FromArgb(191, 143, 0));
                return;
            case TableStylePreset.GridTable6ColorfulAccent5:
                ApplyGridTable6Colorful(Color.FromArgb(142, 170, 219), Color.FromArgb(217, 226, 243), Color.FromArgb(47, 84, 150));
                return;
            case TableStylePreset.GridTable6ColorfulAccent6:
                ApplyGridTable6Colorful(Color.FromArgb(168, 208, 141), Color.FromArgb(226, 239, 217), Color.FromArgb(83, 129, 53));
                return;
            case TableStylePreset.GridTable7Colorful:
                ApplyGridTable7Colorful(Color.FromArgb(102, 102, 102), Color.FromArgb(204, 204, 204), Color.FromArgb(0, 0, 0));
                return;
            case TableStylePreset.GridTable7ColorfulAccent1:
                ApplyGridTable7Colorful(Color.FromArgb(156, 194, 229), Color.FromArgb(222, 234, 246), Color.FromArgb(46, 116, 181));
                return;
            case TableStylePreset.GridTable7ColorfulAccent2:
                ApplyGridTable7Colorful(Color.FromArgb(244, 176, 131), Color.FromArgb(251, 228, 213), Color.FromArgb(196, 89, 17));
                return;
            case TableStylePreset.GridTable7ColorfulAccent3:
                ApplyGridTable7Colorful(Color.FromArgb(201, 201, 201), Color.FromArgb(237, 237, 237), Color.FromArgb(123, 123, 123));
                return;
            case TableStylePreset.GridTable7ColorfulAccent4:
                ApplyGridTable7Colorful(Color.FromArgb(255, 217, 102), Color.FromArgb(255, 242, 204), Color.FromArgb(191, 143, 0));
                return;
            case TableStylePreset.GridTable7ColorfulAccent5:
                ApplyGridTable7Colorful(Color.FromArgb(142, 170, 219), Color.FromArgb(217, 226, 243), Color.FromArgb(47, 84, 150));
                return;
            case TableStylePreset.GridTable7ColorfulAccent6:
                ApplyGridTable7Colorful(Color.FromArgb(168, 208, 141), Color.FromArgb(226, 239, 217), Color.FromArgb(83, 129, 53));
                return;
            case TableStylePreset.ListTable1Light:
                ApplyListTable1Light(Color.FromArgb(102, 102, 102), Color.FromArgb(204, 204, 204));
                return;
            case TableStylePreset.ListTable1LightAccent1:
                ApplyListTable1Light(Color.FromArgb(156, 194, 229), Color.FromArgb(222, 234, 246));
                return;
            case TableStylePreset.ListTable1LightAccent2:
                ApplyListTable1Light(Color.FromArgb(244, 176, 131), Color.FromArgb(251, 228, 213));
                return;
            case TableStylePreset.ListTable1LightAccent3:
                ApplyListTable1Light(Color.FromArgb(201, 201, 201), Color.FromArgb(237, 237, 237));
                return;
            case TableStylePreset.ListTable1LightAccent4:
                ApplyListTable1Light(Color.FromArgb(255, 217, 102), Color.FromArgb(255, 242, 204));
                return;
            case TableStylePreset.ListTable1LightAccent5:
                ApplyListTable1Light(Color.FromArgb(142, 170, 219), Color.FromArgb(217, 226, 243));
                return;
            case TableStylePreset.ListTable1LightAccent6:
                ApplyListTable1Light(Color.FromArgb(168, 208, 141), Color.FromArgb(226, 239, 217));
                return;
            case TableStylePreset.ListTable2:
                ApplyListTable2(Color.FromArgb(102, 102, 102), Color.FromArgb(204, 204, 204));
                return;
            case TableStylePreset.ListTable2Accent1:
                ApplyListTable2(Color.FromArgb(156, 194, 229), Color.FromArgb(222, 234, 246));
                return;
            case TableStylePreset.ListTable2Accent2:
                ApplyListTable2(Color.FromArgb(244, 176, 131), Color.FromArgb(251, 228, 213));
                return;
            case TableStylePreset.ListTable2Accent3:
                ApplyListTable2(Color.FromArgb(201, 201, 201), Color.FromArgb(237, 237, 237));
                return;
            case TableStylePreset.ListTable2Accent4:
                ApplyListTable2(Color.FromArgb(255, 217, 102), Color.FromArgb(255, 242, 204));
                return;
            case TableStylePreset.ListTable2Accent5:
                ApplyListTable2(Color.FromArgb(142, 170, 219), Color.FromArgb(217, 226, 243));
                return;
            case TableStylePreset.ListTable2Accent6:
                ApplyListTable2(Color.FromArgb(168, 208, 141), Color.FromArgb(226, 239, 217));
                return;
            case TableStylePreset.ListTable3:
                ApplyListTable3(Color.FromArgb(0, 0, 0));
                return;
            case TableStylePreset.ListTable3Accent1:
                ApplyListTable3(Color.FromArgb(91, 155, 213));
                return;
            case TableStylePreset.ListTable3Accent2:
                ApplyListTable3(Color.FromArgb(237, 125, 49));
                return;
            case TableStylePreset.ListTable3Accent3:
                ApplyListTable3(Color.FromArgb(165, 165, 165));
                return;
            case TableStylePreset.ListTable3Accent4:
                ApplyListTable3(Color.FromArgb(255, 192, 0));
                return;
            case TableStylePreset.ListTable3Accent5:
                ApplyListTable3(Color.FromArgb(68, 114, 196));
                return;
            case TableStylePreset.ListTable3Accent6:
                ApplyListTable3(Color.FromArgb(112, 171, 71));
                return;
            case TableStylePreset.ListTable4:
                ApplyListTable4(Color.FromArgb(102, 102, 102), Color.FromArgb(0, 0, 0), Color.FromArgb(204, 204, 204));
                return;
            case TableStylePreset.ListTable4Accent1:
                ApplyListTable4(Color.FromArgb(156, 194, 229), Color.FromArgb(91, 155, 213), Color.FromArgb(222, 234, 246));
                return;
            case TableStylePreset.ListTable4Accent2:
                ApplyListTable4(Color.FromArgb(244, 176, 131), Color.FromArgb(237, 125, 49), Color.FromArgb(251, 228, 213));
                return;
            case TableStylePreset.ListTable4Accent3:
                ApplyListTable4(Color.FromArgb(201, 201, 201), Color.FromArgb(165, 165, 165), Color.FromArgb(237, 237, 237));
                return;
            case TableStylePreset.ListTable4Accent4:
                ApplyListTable4(Color.FromArgb(255, 217, 102), Color.FromArgb(255, 192, 0), Color.FromArgb(255, 242, 204));
                return;
            case TableStylePreset.ListTable4Accent5:
                ApplyListTable4(Color.FromArgb(142, 170, 219), Color.FromArgb(68, 114, 196), Color.FromArgb(217, 226, 243));
                return;
            case TableStylePreset.ListTable4Accent6:
                ApplyListTable4(Color.FromArgb(168, 208, 141), Color.FromArgb(112, 173, 71), Color.FromArgb(226, 239, 217));
                return;
            case TableStylePreset.ListTable5Dark:
                ApplyListTable5Dark(Color.FromArgb(0, 0, 0));
                return;
            case TableStylePreset.ListTable5DarkAccent1:
                ApplyListTable5Dark(Color.FromArgb(91, 155, 213));
                return;
            case TableStylePreset.ListTable5DarkAccent2:
                ApplyListTable5Dark(Color.FromArgb(237, 125, 49));
                return;
            case TableStylePreset.ListTable5DarkAccent3:
                ApplyListTable5Dark(Color.FromArgb(165, 165, 165));
                return;
            case TableStylePreset.ListTable5DarkAccent4:
                ApplyListTable5Dark(Color.FromArgb(255, 192, 0));
                return;
            case TableStylePreset.ListTable5DarkAccent5:
                ApplyListTable5Dark(Color.FromArgb(68, 114, 196));
                return;
            case TableStylePreset.ListTable5DarkAccent6:
                ApplyListTable5Dark(Color.FromArgb(112, 173, 71));
                return;
            case TableStylePreset.ListTable6Colorful:
                ApplyListTable6Colorful(Color.FromArgb(102, 102, 102), Color.FromArgb(204, 204, 204), Color.FromArgb(0, 0, 0));
                return;
            case TableStylePreset.ListTable6ColorfulAccent1:
                ApplyListTable6Colorful(Color.FromArgb(91, 155, 213), Color.FromArgb(222, 234, 246), Color.FromArgb(46, 116, 181));
                return;
            case TableStylePreset.ListTable6ColorfulAccent2:
                ApplyListTable6Colorful(Color.FromArgb(237, 125, 49), Color.FromArgb(251, 228, 213), Color.FromArgb(196, 89, 17));
                return;
            case TableStylePreset.ListTable6ColorfulAccent3:
                ApplyListTable6Colorful(Color.FromArgb(165, 165, 165), Color.FromArgb(237, 237, 237), Color.FromArgb(123, 123, 123));
                return;
            case TableStylePreset.ListTable6ColorfulAccent4:
                ApplyListTable6Colorful(Color.FromArgb(255, 192, 0), Color.FromArgb(255, 242, 204), Color.FromArgb(191, 143, 0));
                return;
            case TableStylePreset.ListTable6ColorfulAccent5:
                ApplyListTable6Colorful(Color.FromArgb(68, 114, 196), Color.FromArgb(217, 226, 243), Color.FromArgb(47, 84, 150));
                return;
            case TableStylePreset.ListTable6ColorfulAccent6:
                ApplyListTable6Colorful(Color.FromArgb(112, 173, 71), Color.FromArgb(226, 239, 217), Color.FromArgb(83, 129, 53));
                return;
            case TableStylePreset.ListTable7Colorful:
                ApplyListTable7Colorful(Color.FromArgb(102, 102, 102), Color.FromArgb(204, 204, 204), Color.FromArgb(0, 0, 0));
                return;
            case TableStylePreset.ListTable7ColorfulAccent1:
                ApplyListTable7Colorful(Color.FromArgb(91, 155, 213), Color.FromArgb(222, 234, 246), Color.FromArgb(46, 116, 181));
                return;
            case TableStylePreset.ListTable7ColorfulAccent2:
                ApplyListTable7Colorful(Color.FromArgb(237, 125, 49), Color.FromArgb(251, 228, 213), Color.FromArgb(196, 89, 17));
                return;
            case TableStylePreset.ListTable7ColorfulAccent3:
                ApplyListTable7Colorful(Color.FromArgb(165, 165, 165), Color.FromArgb(237, 237, 237), Color.FromArgb(123, 123, 123));
                return;
            case TableStylePreset.ListTable7ColorfulAccent4:
                ApplyListTable7Colorful(Color.FromArgb(255, 192, 0), Color.FromArgb(255, 242, 204), Color.FromArgb(191, 143, 0));
                return;
            case TableStylePreset.ListTable7ColorfulAccent5:
                ApplyListTable7Colorful(Color.FromArgb(68, 114, 196), Color.FromArgb(217, 226, 243), Color.FromArgb(47, 84, 150));
                return;
            case TableStylePreset.ListTable7ColorfulAccent6:
                ApplyListTable7Colorful(Color.FromArgb(112, 173, 71), Color.FromArgb(226, 239, 217), Color.FromArgb(83, 129, 53));
                return;
        }
    }

    #endregion Style presets

    #region Style helpers

    /// <summary>
    /// Data passed to the style routines for one cell: its row, style and border set, its 1-based
    /// row and column numbers counted within its group (header or body), and whether it sits in the
    /// group's last row or is the last cell of its row.
    /// </summary>
    private sealed class StyledCell
    {
        public Cell Cell;
        public LayoutBox Row;
        public DisplayState Style;
        public BrushSet Borders;
        public int RowNumber;
        public int ColumnNumber;
        public bool IsLastRow;
        public bool IsLastColumn;
    }

    /// <summary>
    /// Row numbers start at 1 for the header group, and IsLastRow here marks the last header row,
    /// not the last row of the table.
    /// </summary>
    private void ForEachHeaderCell(Action<StyledCell> apply)
    {
        int rowCount = GetHeaderRows().GetCount();
        for (int rowNumber = 1; rowNumber <= rowCount; rowNumber++)
            ForEachCellInRow(GetHeaderRows()[rowNumber - 1], rowNumber, rowCount, apply);
    }

    /// <summary>
    /// Body row numbers also start at 1, however many header rows exist, so banding parity and the
    /// row 1 checks in the routines refer to the first body row.
    /// </summary>
    private void ForEachBodyCell(Action<StyledCell> apply)
    {
        int rowCount = GetBodyRows().Count;
        for (int rowNumber = 1; rowNumber <= rowCount; rowNumber++)
            ForEachCellInRow(GetBodyRows()[rowNumber - 1], rowNumber, rowCount, apply);
    }

    /// <summary>
    /// The column count is taken per row, so when rows differ in length, each row's own last cell
    /// is flagged as the last column.
    /// </summary>
    private static void ForEachCellInRow(LayoutBox row, int rowNumber, int rowCount, Action<StyledCell> apply)
    {
        int columnCount = row.GetChildren().Count();
        for (int columnNumber = 1; columnNumber <= columnCount; columnNumber++)
        {
            Cell cell = row.GetChildren()[columnNumber - 1];
            DisplayState style = cell.GetStyle();
            apply(new StyledCell
            {
                Cell = cell,
                Row = row,
                Style = style,
                Borders = style.GetBorders(),
                RowNumber = rowNumber,
                ColumnNumber = columnNumber,
                IsLastRow = rowNumber == rowCount,
                IsLastColumn = columnNumber == columnCount
            });
        }
    }

    /// <summary>
    /// False only for cells in the last body row when the total-row option is on. The routines use
    /// it to keep first-column and last-column treatment off the total row.
    /// </summary>
    private bool IsOutsideTotalRow(StyledCell c)
    {
        return !_totalRow || !c.IsLastRow;
    }

    /// <summary>
    /// Font lookup order: the cell style's Shadow font, then the row's metrics, then the containing
    /// table's properties, then the document default.
    /// </summary>
    private static MeasuredText ResolveFont(StyledCell c)
    {
        return c.Style.Shadow() ?? c.Row.GetMetrics().Shadow() ?? c.Row.GetContainer().GetTableProperties().Shadow() ?? PdfDocument2.GetDefaultFont();
    }

    /// <summary>
    /// Regular becomes bold and bold becomes regular, so a second toggle on the same cell undoes
    /// the first. Any other style yields null, which is then stored as the cell font.
    /// </summary>
    private void ToggleBoldFont(StyledCell c)
    {
        c.Style.Shadow(ToggleBold(ResolveFont(c)));
    }

    private void ApplyItalicFont(StyledCell c)
    {
        c.Style.Shadow(MakeItalic(ResolveFont(c)));
    }

    /// <summary>
    /// Unlike ApplyItalicFont, leaves a font that is already italic unchanged.
    /// </summary>
    private void ApplyItalicFontIfNeeded(StyledCell c)
    {
        MeasuredText font = ResolveFont(c);
        if (font.GetFont() != FontStyle2.Italic)
            c.Style.Shadow(MakeItalic(font));
    }

    /// <summary>
    /// Shading is the style's Outline value. Setting it to null removes any band or accent shading
    /// applied earlier in the same routine.
    /// </summary>
    private static void ClearShading(StyledCell c)
    {
        c.Style.Outline((CloneableNode)null);
    }

    /// <summary>
    /// Changes the stored value itself, so the uppercase text stays. Non-string values are left
    /// alone.
    /// </summary>
    private static void UppercaseText(StyledCell c)
    {
        string text = c.Cell.GetValue() as string;
        if (text != null)
            c.Cell.SetValue(text.ToUpper());
    }

    /// <summary>
    /// Sets the back and fore brushes, the two brushes that SetEdgeBrushes uses for the first cell
    /// and the last cell.
    /// </summary>
    private static void SetSideBrushes(StyledCell c, Pen2 pen)
    {
        c.Borders.SetBackBrush(pen);
        c.Borders.SetForeBrush(pen);
    }

    /// <summary>
    /// The first cell gets the back brush and the last cell the fore brush. A row with one cell
    /// gets only the back brush, because of the else.
    /// </summary>
    private static void SetEdgeBrushes(StyledCell c, Pen2 pen)
    {
        if (c.ColumnNumber == 1)
            c.Borders.SetBackBrush(pen);
        else if (c.IsLastColumn)
            c.Borders.SetForeBrush(pen);
    }

    /// <summary>
    /// With both banding options on, column bands take precedence, and row bands fill only the
    /// cells the column band leaves unshaded. With one option on, that band's result is assigned
    /// even when it is null, which clears earlier shading; with neither, shading is untouched.
    /// Example with both on, first column off and header row on: body row 2, column 2 gets neither
    /// band and stays clear.
    /// </summary>
    private void ApplyBandShading(StyledCell c, Color bandColor)
    {
        if (_bandedColumns && _bandedRows)
        {
            c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
            if (c.Style.Outline() == null)
                c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
        }
        else
        {
            if (_bandedColumns)
                c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
            if (_bandedRows)
                c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
        }
    }

    /// <summary>
    /// A StandardFontMetrics is rebuilt with its base size and the new style. Any other font is
    /// treated as a PdfFont2 and rebuilt from a System.Drawing.Font made from its GetText value,
    /// base size and style, keeping its unicode mode.
    /// </summary>
    private static MeasuredText ChangeFontStyle(MeasuredText font, FontStyle2 metricsStyle, System.Drawing.FontStyle drawingStyle)
    {
        StandardFontMetrics standardFont = font as StandardFontMetrics;
        if (standardFont != null)
            return new StandardFontMetrics(standardFont, font.GetBaseSize(), metricsStyle);

        PdfFont2 pdfFont = font as PdfFont2;
        return new PdfFont2(new Font(font.GetText(), font.GetBaseSize(), drawingStyle), pdfFont.IsUnicodeMode());
    }

    /// <summary>
    /// MakeBold, MakeRegular and MakeItalic each replace the whole style, so combining them never
    /// gives bold italic.
    /// </summary>
    private MeasuredText MakeBold(MeasuredText font)
    {
        return ChangeFontStyle(font, FontStyle2.Bold, System.Drawing.FontStyle.Bold);
    }

    private MeasuredText MakeRegular(MeasuredText font)
    {
        return ChangeFontStyle(font, FontStyle2.Regular, System.Drawing.FontStyle.Regular);
    }

    private MeasuredText MakeItalic(MeasuredText font)
    {
        return ChangeFontStyle(font, FontStyle2.Italic, System.Drawing.FontStyle.Italic);
    }

    private MeasuredText ToggleBold(MeasuredText font)
    {
        if (font.GetFont() == FontStyle2.Regular)
            return MakeBold(font);
        if (font.GetFont() == FontStyle2.Bold)
            return MakeRegular(font);
        return null;
    }

    /// <summary>
    /// Returns a new shading for every other column, or null. With the first-column option on, even
    /// columns are shaded (2, 4, ...); with it off, odd columns are (1, 3, ...).
    /// </summary>
    private CloneableNode GetColumnBandBrush(bool firstColumnStyled, Color color, int columnNumber)
    {
        if (firstColumnStyled)
            return columnNumber % 2 == 0 ? new ColorStyle((DeviceColor)color) : null;
        return columnNumber % 2 != 0 ? new ColorStyle((DeviceColor)color) : null;
    }

    /// <summary>
    /// With the header-row option on, odd body rows are shaded (1, 3, ...); with it off, even rows
    /// are (2, 4, ...).
    /// </summary>
    private CloneableNode GetRowBandBrush(bool headerRowStyled, Color color, int rowNumber)
    {
        if (headerRowStyled)
            return rowNumber % 2 != 0 ? new ColorStyle((DeviceColor)color) : null;
        return rowNumber % 2 == 0 ? new ColorStyle((DeviceColor)color) : null;
    }

    #endregion Style helpers

    #region Table styles

    /// <summary>
    /// Draws every side of every header and body cell with a 0.5 pen in the given color. Fonts and
    /// shading are left alone, and the option flags are not read.
    /// </summary>
    private void ApplyTableGrid(Color borderColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        ForEachHeaderCell(c => c.Borders.AssignBrushes(borderPen));
        ForEachBodyCell(c => c.Borders.AssignBrushes(borderPen));
    }

    /// <summary>
    /// Full 0.5 grid on every cell, with the option flags deciding bold text and band shading. With
    /// the header-row option, header cells are bolded and banded by column only. Without it, they
    /// are treated like body rows, and odd header rows are shaded.
    /// </summary>
    private void ApplyPlainTable1(Color borderColor, Color bandColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(borderPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                c.Borders.AssignBrushes(borderPen);
                if (_bandedColumns)
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (_lastColumn && c.IsLastColumn)
                    ClearShading(c);
            }
            else
            {
                if (_bandedRows && c.RowNumber % 2 != 0)
                    c.Style.Outline(bandShading);
                if (_firstColumn && c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    if (_bandedRows && c.RowNumber % 2 != 0)
                        c.Style.Outline(bandShading);
                    ToggleBoldFont(c);
                }
            }
        });
        // Body: the first column is bold outside the total row, and banding comes from
        // ApplyBandShading. The last column takes only row bands and is bolded. The total row is
        // bolded, keeps only column bands, and gets a line brush built from the color alone.
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(borderPen);
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
            ApplyBandShading(c, bandColor);
            // Example: last-column option, banded rows and columns, header row on. The last cell
            // of body row 1 loses its column band and takes the row band, because row 1 is odd.
            if (_lastColumn && c.IsLastColumn && IsOutsideTotalRow(c))
            {
                ClearShading(c);
                if (_bandedRows)
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                ToggleBoldFont(c);
            }
            if (_totalRow && c.IsLastRow)
            {
                ClearShading(c);
                ToggleBoldFont(c);
                c.Borders.SetLineBrush(new Pen2(borderColor));
                if (_bandedColumns && (!_lastColumn || !c.IsLastColumn))
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
            }
        });
    }

    /// <summary>
    /// Borders start as Color.Empty pens on every side. Only the line and grid brushes, plus the
    /// side brushes under banded columns, are drawn with the 0.5 color pen.
    /// </summary>
    private void ApplyPlainTable2(Color borderColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        Pen2 noPen = new Pen2(Color.Empty);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            c.Borders.SetLineBrush(borderPen);
            if (_bandedColumns)
                SetSideBrushes(c, borderPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                c.Borders.SetGridBrush(borderPen);
                if (_firstColumn && c.ColumnNumber == 1)
                    c.Borders.SetBackBrush(noPen);
                if (_lastColumn && c.IsLastColumn)
                    c.Borders.SetForeBrush(noPen);
            }
            else
            {
                if (_bandedRows)
                {
                    c.Borders.SetLineBrush(borderPen);
                    c.Borders.SetGridBrush(borderPen);
                }
                if (_firstColumn && c.ColumnNumber == 1)
                {
                    ToggleBoldFont(c);
                    c.Borders.SetBackBrush(noPen);
                }
                if (_lastColumn && c.IsLastColumn)
                {
                    ToggleBoldFont(c);
                    c.Borders.SetForeBrush(noPen);
                }
            }
        });
        // In the body, the last row always gets a grid brush. The first-column and last-column
        // options bold the edge cell and blank its outer side. In the total row they only blank
        // that side, and only when banded columns are on.
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            if (c.IsLastRow)
                c.Borders.SetGridBrush(borderPen);
            if (_bandedColumns)
                SetSideBrushes(c, borderPen);
            if (_bandedRows)
            {
                c.Borders.SetLineBrush(borderPen);
                c.Borders.SetGridBrush(borderPen);
            }
            if (c.IsLastRow && _totalRow)
            {
                ClearShading(c);
                ToggleBoldFont(c);
                c.Borders.SetLineBrush(borderPen);
                if (_bandedColumns)
                    SetSideBrushes(c, borderPen);
            }
            if (_lastColumn && c.IsLastColumn)
            {
                if (IsOutsideTotalRow(c))
                {
                    ToggleBoldFont(c);
                    c.Borders.SetForeBrush(noPen);
                }
                else if (_bandedColumns)
                    c.Borders.SetForeBrush(noPen);
            }
            if (_firstColumn && c.ColumnNumber == 1)
            {
                if (IsOutsideTotalRow(c))
                {
                    ToggleBoldFont(c);
                    c.Borders.SetBackBrush(noPen);
                }
                else if (_bandedColumns)
                    c.Borders.SetBackBrush(noPen);
            }
        });
    }

    /// <summary>
    /// Like PlainTable2, but with shading and uppercase text. Header-row cells, the total row and
    /// the first and last columns have their string values uppercased and are toggled bold.
    /// </summary>
    private void ApplyPlainTable3(Color borderColor, Color bandColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        Pen2 noPen = new Pen2(Color.Empty);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            if (_bandedColumns)
                c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
            if (_headerRow)
            {
                ToggleBoldFont(c);
                UppercaseText(c);
                // Only the first header row gets the grid brush.
                if (c.RowNumber == 1)
                    c.Borders.SetGridBrush(borderPen);
                if (_lastColumn && c.IsLastColumn)
                    ClearShading(c);
            }
            else
            {
                if (_bandedRows && c.RowNumber % 2 != 0)
                {
                    c.Style.Outline(bandShading);
                    // With the first-column option, a shaded cell in column 2 gets a back brush in
                    // the border color, and in the body the first column gets a fore brush, which
                    // together draw a divider after the first column.
                    if (_firstColumn && c.ColumnNumber == 2)
                        c.Borders.SetBackBrush(borderPen);
                }
                if (_firstColumn && c.ColumnNumber == 1)
                {
                    ToggleBoldFont(c);
                    UppercaseText(c);
                    c.Borders.SetForeBrush(borderPen);
                }
                if (_lastColumn && c.IsLastColumn)
                {
                    ToggleBoldFont(c);
                    c.Borders.AssignBrushes(noPen);
                    UppercaseText(c);
                    if (_bandedColumns)
                    {
                        ClearShading(c);
                        if (_bandedRows && c.RowNumber % 2 != 0)
                            c.Style.Outline(bandShading);
                    }
                }
            }
        });
        // Body: shading follows the banding flags. With the first-column option, shaded cells in
        // column 2 get the divider back brush, and with the header-row option body row 1 gets a
        // line brush. The final check puts that line brush back after the edge-column steps may
        // have blanked it.
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            if (_bandedRows && _bandedColumns)
            {
                c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (c.Style.Outline() == null)
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                if (_firstColumn && c.ColumnNumber == 2)
                    c.Borders.SetBackBrush(borderPen);
                if (_headerRow && c.RowNumber == 1)
                    c.Borders.SetLineBrush(borderPen);
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                    {
                        if (_firstColumn && c.ColumnNumber == 2)
                            c.Borders.SetBackBrush(borderPen);
                        if (_headerRow && c.RowNumber == 1)
                            c.Borders.SetLineBrush(borderPen);
                    }
                }
                if (_bandedRows)
                {
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    if (_firstColumn && c.ColumnNumber == 2)
                        c.Borders.SetBackBrush(borderPen);
                    if (_headerRow && c.RowNumber == 1)
                        c.Borders.SetLineBrush(borderPen);
                }
            }
            // Total row: with banded rows its borders are blanked first. Then its shading is
            // removed, its text is bolded and uppercased, and column bands come back when banded
            // columns are on.
            if (c.IsLastRow && _totalRow)
            {
                if (_bandedRows)
                    c.Borders.AssignBrushes(noPen);
                ClearShading(c);
                ToggleBoldFont(c);
                UppercaseText(c);
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null && _firstColumn && c.ColumnNumber == 2)
                        c.Borders.SetBackBrush(borderPen);
                }
            }
            if (_firstColumn && c.ColumnNumber == 1)
            {
                if (IsOutsideTotalRow(c))
                {
                    ToggleBoldFont(c);
                    UppercaseText(c);
                }
                c.Borders.SetForeBrush(borderPen);
            }
            if (_lastColumn && c.IsLastColumn)
            {
                if (IsOutsideTotalRow(c))
                {
                    ToggleBoldFont(c);
                    UppercaseText(c);
                    ClearShading(c);
                    if (_bandedRows)
                        c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    c.Borders.AssignBrushes(noPen);
                }
                else if (_bandedColumns)
                    ClearShading(c);
            }
            if (_headerRow && c.RowNumber == 1)
                c.Borders.SetLineBrush(borderPen);
        });
    }

    /// <summary>
    /// No borders, except 0.5 pens in the band color around some shaded cells. Bold marks the
    /// header row, the edge columns and the total row.
    /// </summary>
    private void ApplyPlainTable4(Color bandColor)
    {
        Pen2 noPen = new Pen2(Color.Empty);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        Pen2 bandPen = new Pen2(bandColor, 0.5f);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                        c.Borders.AssignBrushes(bandPen);
                }
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                }
            }
            else
            {
                if (_bandedColumns)
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (_bandedRows && c.RowNumber % 2 != 0)
                    c.Style.Outline(bandShading);
                if (_firstColumn && c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                {
                    ToggleBoldFont(c);
                    ClearShading(c);
                    if (_bandedRows && c.RowNumber % 2 != 0)
                        c.Style.Outline(bandShading);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
            if (_bandedColumns && _bandedRows)
            {
                c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (c.Style.Outline() == null)
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
            }
            else
            {
                if (_bandedColumns)
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                // Only when row banding is used alone do shaded body cells get band-colored
                // borders; with both banding options, shaded cells keep blank borders.
                if (_bandedRows)
                {
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    if (c.Style.Outline() != null)
                        c.Borders.AssignBrushes(bandPen);
                }
            }
            // Total row: blank borders, only column bands kept, bold text.
            if (c.IsLastRow && _totalRow)
            {
                c.Borders.AssignBrushes(noPen);
                ClearShading(c);
                if (_bandedColumns)
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                ToggleBoldFont(c);
            }
            if (_lastColumn && c.IsLastColumn)
            {
                if (IsOutsideTotalRow(c))
                {
                    ToggleBoldFont(c);
                    ClearShading(c);
                    if (_bandedRows)
                        c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                }
                else if (_bandedColumns)
                    ClearShading(c);
            }
        });
    }

    /// <summary>
    /// Uses italic instead of bold for emphasis: the header row, the total row and the edge columns
    /// are italicised. Shaded cells get band-colored borders, except column 2 under the
    /// first-column option, which gets a border-colored back brush as a divider.
    /// </summary>
    private void ApplyPlainTable5(Color borderColor, Color bandColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        Pen2 noPen = new Pen2(Color.Empty);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        Pen2 bandPen = new Pen2(bandColor, 0.5f);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            if (_headerRow)
            {
                ApplyItalicFontIfNeeded(c);
                if (c.RowNumber == 1)
                    c.Borders.SetGridBrush(borderPen);
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                    {
                        if (_firstColumn && c.ColumnNumber == 2)
                            c.Borders.SetBackBrush(borderPen);
                        else
                            c.Borders.AssignBrushes(bandPen);
                    }
                }
                if (_bandedRows && c.RowNumber % 2 != 0)
                {
                    c.Style.Outline(bandShading);
                    if (_firstColumn && c.ColumnNumber == 2)
                        c.Borders.SetBackBrush(borderPen);
                    else
                        c.Borders.AssignBrushes(bandPen);
                }
                // With the first-column option, the first cell is unshaded and italic with a
                // fore-brush divider. With the last-column option, the last cell is unshaded and
                // always italicised, with a back-brush divider.
                if (_firstColumn && c.ColumnNumber == 1)
                {
                    c.Borders.AssignBrushes(noPen);
                    ClearShading(c);
                    ApplyItalicFontIfNeeded(c);
                    c.Borders.SetForeBrush(borderPen);
                }
                if (_lastColumn && c.IsLastColumn)
                {
                    ApplyItalicFont(c);
                    c.Borders.AssignBrushes(noPen);
                    ClearShading(c);
                    c.Borders.SetBackBrush(borderPen);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            if (_bandedRows && _bandedColumns)
            {
                c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (c.Style.Outline() == null)
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                if (c.Style.Outline() != null)
                {
                    if (_firstColumn && c.ColumnNumber == 2)
                        c.Borders.SetBackBrush(borderPen);
                    else
                        c.Borders.AssignBrushes(bandPen);
                }
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                    {
                        if (_firstColumn && c.ColumnNumber == 2)
                            c.Borders.SetBackBrush(borderPen);
                        else
                            c.Borders.AssignBrushes(bandPen);
                    }
                }
                if (_bandedRows)
                {
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    if (_firstColumn && c.ColumnNumber == 2)
                        c.Borders.SetBackBrush(borderPen);
                    else
                        c.Borders.AssignBrushes(bandPen);
                }
            }
            // Total row: blank borders and shading, a line brush in the border color, and italic
            // if not already.
            if (_totalRow && c.IsLastRow)
            {
                c.Borders.AssignBrushes(new Pen2(Color.Empty));
                ClearShading(c);
                c.Borders.SetLineBrush(borderPen);
                ApplyItalicFontIfNeeded(c);
            }
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
            {
                c.Borders.AssignBrushes(noPen);
                ClearShading(c);
                ApplyItalicFontIfNeeded(c);
                c.Borders.SetForeBrush(borderPen);
            }
            if (_lastColumn && c.IsLastColumn && IsOutsideTotalRow(c))
            {
                ApplyItalicFont(c);
                c.Borders.AssignBrushes(noPen);
                ClearShading(c);
                c.Borders.SetBackBrush(borderPen);
            }
            // With the header-row option, body row 1 also gets a line brush.
            if (_headerRow && c.RowNumber == 1)
                c.Borders.SetLineBrush(borderPen);
        });
    }

    /// <summary>
    /// Full grid in the border color, with bold marking the header row, the total row and the edge
    /// columns. Body row 1 under the header row, and the total row, get a line brush built from the
    /// header line color without a width.
    /// </summary>
    private void ApplyGridTable1Light(Color borderColor, Color headerLineColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(borderPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
            }
            else
            {
                if (_firstColumn && c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                    ToggleBoldFont(c);
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(borderPen);
            if (_headerRow && c.RowNumber == 1)
                c.Borders.SetLineBrush(new Pen2(headerLineColor));
            if (_totalRow && c.IsLastRow)
            {
                c.Borders.SetLineBrush(new Pen2(headerLineColor));
                ToggleBoldFont(c);
            }
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
            if (_lastColumn && c.IsLastColumn && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
        });
    }

    /// <summary>
    /// Inner borders use a 0.25 pen, while the outer side of each row's first and last cell is
    /// blanked by SetEdgeBrushes. Shaded edge cells get 0.25 band-colored edge pens instead.
    /// </summary>
    private void ApplyGridTable2(Color borderColor, Color bandColor)
    {
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        Pen2 thinPen = new Pen2(borderColor, 0.25f);
        Pen2 bandPen = new Pen2(bandColor, 0.25f);
        Pen2 noPen = new Pen2(Color.Empty);
        Pen2 linePen = new Pen2(borderColor);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(thinPen);
            SetEdgeBrushes(c, noPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                c.Borders.AssignBrushes(new Pen2(Color.Empty));
                // Header-row cells have all borders blanked. A grid brush is added only when the
                // containing table's properties report a Scale above 0.
                if (c.Cell.GetRow().GetContainer().GetTableProperties().Scale() > 0f)
                    c.Borders.SetGridBrush(linePen);
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                    {
                        // With column banding, a shaded first cell always gets a back brush. A
                        // shaded last cell gets a fore brush only when the row has an odd number
                        // of cells.
                        if (c.ColumnNumber == 1)
                            c.Borders.SetBackBrush(bandPen);
                        else if (c.Row.GetChildren().Count() % 2 != 0 && c.IsLastColumn)
                            c.Borders.SetForeBrush(bandPen);
                    }
                }
                if (_bandedRows)
                {
                    if (c.RowNumber % 2 != 0)
                        c.Style.Outline(bandShading);
                    if (c.Style.Outline() != null)
                        SetEdgeBrushes(c, bandPen);
                }
                if (_firstColumn && c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    if (_bandedRows)
                    {
                        if (c.RowNumber % 2 != 0)
                            c.Style.Outline(bandShading);
                        if (c.Style.Outline() != null)
                            SetEdgeBrushes(c, bandPen);
                    }
                    ToggleBoldFont(c);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(thinPen);
            SetEdgeBrushes(c, noPen);
            // With both banding options, this routine tries the row band first and uses the column
            // band only where the row band gives none, the reverse of ApplyBandShading.
            if (_bandedColumns && _bandedRows)
            {
                c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                if (c.Style.Outline() == null)
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (c.Style.Outline() != null)
                    SetEdgeBrushes(c, bandPen);
            }
            else
            {
                if (_bandedRows)
                {
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    if (c.Style.Outline() != null)
                        SetEdgeBrushes(c, bandPen);
                }
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                    {
                        if (c.ColumnNumber == 1)
                            c.Borders.SetBackBrush(bandPen);
                        else if (c.Row.GetChildren().Count() % 2 != 0 && c.IsLastColumn)
                            c.Borders.SetForeBrush(bandPen);
                    }
                }
            }
            // Total row: bold text, no shading, blank borders and a line brush from the full
            // border color.
            if (_totalRow && c.IsLastRow)
            {
                ToggleBoldFont(c);
                ClearShading(c);
                c.Borders.AssignBrushes(noPen);
                c.Borders.SetLineBrush(linePen);
            }
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
            // Last column outside the total row: bolded, shading reset to the row band only, and
            // the outer side blanked when that band gives none.
            if (_lastColumn && c.IsLastColumn)
            {
                if (IsOutsideTotalRow(c))
                {
                    ToggleBoldFont(c);
                    ClearShading(c);
                    if (_bandedRows)
                    {
                        c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                        if (c.Style.Outline() == null)
                            c.Borders.SetForeBrush(noPen);
                    }
                }
                else if (_bandedColumns)
                    ClearShading(c);
            }
            // Body row 1 gets the full-color line brush when header rows exist and the header-row
            // option is on.
            if (_headerRow && GetHeaderRows().GetCount() > 0 && c.RowNumber == 1)
                c.Borders.SetLineBrush(linePen);
        });
    }

    /// <summary>
    /// 0.5 grid in the border color. Header-row cells are bolded with blank borders. Edge columns
    /// lose shading and borders and turn italic, and body row 1 keeps a line brush under the header
    /// row.
    /// </summary>
    private void ApplyGridTable3(Color borderColor, Color bandColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        Pen2 noPen = new Pen2(Color.Empty);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(borderPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                c.Borders.AssignBrushes(noPen);
            }
            else
            {
                if (_bandedColumns)
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (_bandedRows && c.RowNumber % 2 != 0)
                    c.Style.Outline(bandShading);
                if (_firstColumn && c.ColumnNumber == 1)
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                    ApplyItalicFont(c);
                }
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                    ApplyItalicFont(c);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(borderPen);
            ApplyBandShading(c, bandColor);
            // Total row: bold text, blank borders and no shading. With their edge-column option,
            // its edge cells then get back only a line brush in the border color.
            if (_totalRow && c.IsLastRow)
            {
                ToggleBoldFont(c);
                c.Borders.AssignBrushes(new Pen2(Color.Empty));
                ClearShading(c);
            }
            if (_firstColumn && c.ColumnNumber == 1)
            {
                if (IsOutsideTotalRow(c))
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                    ApplyItalicFont(c);
                    if (c.RowNumber == 1 && _headerRow)
                        c.Borders.SetLineBrush(borderPen);
                }
                else
                    c.Borders.SetLineBrush(borderPen);
            }
            if (_lastColumn && c.IsLastColumn)
            {
                if (IsOutsideTotalRow(c))
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                    ApplyItalicFont(c);
                    if (c.RowNumber == 1 && _headerRow)
                        c.Borders.SetLineBrush(borderPen);
                }
                else
                    c.Borders.SetLineBrush(borderPen);
            }
        });
    }

    /// <summary>
    /// 0.5 grid. Header-row cells are bolded and given header-color borders and shading with a
    /// white Fill. Body banding comes from ApplyBandShading. The total row gets bold text, column
    /// bands only and a line brush in the border color, and body row 1 gets a header-color line
    /// brush when header rows exist.
    /// </summary>
    private void ApplyGridTable4(Color borderColor, Color bandColor, Color headerColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        Pen2 headerPen = new Pen2(headerColor, 0.5f);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(borderPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                c.Borders.AssignBrushes(new Pen2(headerColor));
                c.Style.Fill(new ColorStyle((DeviceColor)Color.FromArgb(255, 255, 255)));
                c.Style.Outline(new ColorStyle((DeviceColor)headerColor));
            }
            else
            {
                if (_bandedColumns)
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (_bandedRows && c.RowNumber % 2 != 0)
                    c.Style.Outline(bandShading);
                if (_firstColumn && c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    if (_bandedColumns)
                        c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    ToggleBoldFont(c);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(borderPen);
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
            ApplyBandShading(c, bandColor);
            if (_totalRow && c.IsLastRow)
            {
                ClearShading(c);
                if (_bandedColumns)
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                ToggleBoldFont(c);
                c.Borders.SetLineBrush(new Pen2(borderColor));
            }
            if (_lastColumn && c.IsLastColumn)
            {
                if (IsOutsideTotalRow(c))
                {
                    ClearShading(c);
                    if (_bandedRows)
                        c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    ToggleBoldFont(c);
                }
                else if (_bandedColumns)
                    ClearShading(c);
            }
            if (_headerRow && GetHeaderRows().GetCount() > 0 && c.RowNumber == 1)
                c.Borders.SetLineBrush(headerPen);
        });
    }

    /// <summary>
    /// Dark look: every cell starts with cellColor shading and white 0.5 borders. Header-row cells
    /// get accent shading, a white Fill and blank borders with white outer edges. Edge columns and
    /// the total row get accent shading, bold text and white text.
    /// </summary>
    private void ApplyGridTable5Dark(Color accentColor, Color bandColor, Color cellColor)
    {
        Pen2 whitePen = new Pen2(Color.FromArgb(255, 255, 255), 0.5f);
        CloneableNode cellShading = new ColorStyle((DeviceColor)cellColor);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        CloneableNode accentShading = new ColorStyle((DeviceColor)accentColor);
        CloneableNode whiteText = new ColorStyle((DeviceColor)Color.FromArgb(255, 255, 255));
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(whitePen);
            c.Style.Outline(cellShading);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                c.Style.Fill(new ColorStyle((DeviceColor)Color.FromArgb(255, 255, 255)));
                c.Style.Outline(accentShading);
                c.Borders.AssignBrushes(new Pen2(Color.Empty, 0.5f));
                SetEdgeBrushes(c, whitePen);
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() == null)
                        c.Style.Outline(cellShading);
                }
                if (_bandedRows && c.RowNumber % 2 != 0)
                    c.Style.Outline(bandShading);
                if (_firstColumn && c.ColumnNumber == 1 || _lastColumn && c.IsLastColumn)
                {
                    c.Style.Outline(accentShading);
                    ToggleBoldFont(c);
                    c.Style.Fill(whiteText);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(whitePen);
            c.Style.Outline(cellShading);
            // Wherever a band gives no shading, the base cellColor shading is put back, so no body
            // cell ends up unshaded.
            if (_bandedColumns && _bandedRows)
            {
                c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (c.Style.Outline() == null)
                {
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    if (c.Style.Outline() == null)
                        c.Style.Outline(cellShading);
                }
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() == null)
                        c.Style.Outline(cellShading);
                }
                if (_bandedRows)
                {
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    if (c.Style.Outline() == null)
                        c.Style.Outline(cellShading);
                }
            }
            if (_totalRow && c.IsLastRow)
            {
                ToggleBoldFont(c);
                c.Style.Fill(whiteText);
                c.Style.Outline(new ColorStyle((DeviceColor)accentColor));
                c.Borders.AssignBrushes(whitePen);
                SetEdgeBrushes(c, whitePen);
            }
            if ((_firstColumn && c.ColumnNumber == 1 || _lastColumn && c.IsLastColumn) && IsOutsideTotalRow(c))
            {
                c.Style.Outline(accentShading);
                ToggleBoldFont(c);
                c.Style.Fill(whiteText);
            }
        });
    }

    /// <summary>
    /// 0.5 grid with every cell's Fill set to the text color. Column bands are applied to header
    /// cells before the header-row check, so they also stay on header-row cells, except the last
    /// column under the last-column option.
    /// </summary>
    private void ApplyGridTable6Colorful(Color borderColor, Color bandColor, Color textColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        Pen2 linePen = new Pen2(borderColor);
        CloneableNode textFill = new ColorStyle((DeviceColor)textColor);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(borderPen);
            c.Style.Fill(textFill);
            if (_bandedColumns)
                c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
            if (_headerRow)
            {
                ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                    ClearShading(c);
            }
            else
            {
                if (_bandedRows && c.RowNumber % 2 != 0)
                    c.Style.Outline(bandShading);
                if (_firstColumn && c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    if (c.RowNumber % 2 != 0)
                        c.Style.Outline(bandShading);
                    ToggleBoldFont(c);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(borderPen);
            c.Style.Fill(textFill);
            ApplyBandShading(c, bandColor);
            // Total row: shading reset to column bands, except the last column under the
            // last-column option; bold text and a line brush from the border color.
            if (_totalRow && c.IsLastRow)
            {
                ClearShading(c);
                if (_bandedColumns && (!_lastColumn || !c.IsLastColumn))
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                ToggleBoldFont(c);
                c.Borders.SetLineBrush(new Pen2(borderColor));
            }
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
            if (_lastColumn && c.IsLastColumn && IsOutsideTotalRow(c))
            {
                ClearShading(c);
                if (_bandedRows)
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                ToggleBoldFont(c);
            }
            // With the header-row option, body row 1 gets a line brush from the border color.
            if (_headerRow && c.RowNumber == 1)
                c.Borders.SetLineBrush(linePen);
        });
    }

    /// <summary>
    /// Text Fill on every cell. Header-row cells are bolded with white borders. Edge columns are
    /// unshaded, italic and lose their borders, and the last column keeps a back-brush divider in
    /// the border color.
    /// </summary>
    private void ApplyGridTable7Colorful(Color borderColor, Color bandColor, Color textColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        CloneableNode textFill = new ColorStyle((DeviceColor)textColor);
        Pen2 noPen = new Pen2(Color.Empty, 0.5f);
        ForEachHeaderCell(c =>
        {
            c.Style.Fill(textFill);
            c.Borders.AssignBrushes(borderPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                c.Borders.AssignBrushes(new Pen2(Color.FromArgb(255, 255, 255)));
            }
            else
            {
                if (_bandedColumns)
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (_bandedRows && c.RowNumber % 2 != 0)
                    c.Style.Outline(bandShading);
                if (_firstColumn && c.ColumnNumber == 1)
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                    ApplyItalicFont(c);
                }
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                    ApplyItalicFont(c);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(borderPen);
            c.Style.Fill(textFill);
            ApplyBandShading(c, bandColor);
            // Total row: no shading, bold text and blank borders. Its edge cells then get back
            // only a line brush.
            if (_totalRow && c.IsLastRow)
            {
                ClearShading(c);
                ToggleBoldFont(c);
                c.Borders.AssignBrushes(new Pen2(Color.Empty));
            }
            if (_firstColumn && c.ColumnNumber == 1)
            {
                if (IsOutsideTotalRow(c))
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                    if (c.RowNumber == 1 && _headerRow)
                        c.Borders.SetLineBrush(borderPen);
                    ApplyItalicFont(c);
                }
                else
                    c.Borders.SetLineBrush(borderPen);
            }
            if (_lastColumn && c.IsLastColumn)
            {
                if (IsOutsideTotalRow(c))
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                    c.Borders.SetBackBrush(borderPen);
                    if (c.RowNumber == 1 && _headerRow)
                        c.Borders.SetLineBrush(borderPen);
                    ApplyItalicFont(c);
                }
                else
                    c.Borders.SetLineBrush(borderPen);
            }
        });
    }

    /// <summary>
    /// No borders by default. With the header-row option, the first header row gets a grid brush.
    /// Shaded cells get band-colored borders, and bold marks the header row, the total row and the
    /// edge columns.
    /// </summary>
    private void ApplyListTable1Light(Color borderColor, Color bandColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        Pen2 noPen = new Pen2(Color.Empty);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        Pen2 bandPen = new Pen2(bandColor, 0.5f);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                if (c.RowNumber == 1)
                    c.Borders.SetGridBrush(new Pen2(borderColor));
                if (_bandedColumns)
                {
                    // Header-row cells are column-banded only when the last-column option is on
                    // and the column number equals the number of body rows. With that option, the
                    // last cell is then unshaded again.
                    if (_lastColumn && c.ColumnNumber == GetBodyRows().Count)
                        c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                        c.Borders.AssignBrushes(bandPen);
                    if (_lastColumn && c.IsLastColumn)
                    {
                        c.Borders.AssignBrushes(noPen);
                        ClearShading(c);
                    }
                }
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                        c.Borders.AssignBrushes(bandPen);
                }
                if (_bandedRows && c.RowNumber % 2 != 0)
                {
                    c.Style.Outline(bandShading);
                    c.Borders.AssignBrushes(bandPen);
                }
                if (_firstColumn && c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                    if (_bandedRows && c.RowNumber % 2 != 0)
                        c.Style.Outline(bandShading);
                    ToggleBoldFont(c);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            if (_bandedColumns && _bandedRows)
            {
                c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (c.Style.Outline() == null)
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                if (c.Style.Outline() != null)
                    c.Borders.AssignBrushes(bandPen);
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                        c.Borders.AssignBrushes(bandPen);
                }
                if (_bandedRows)
                {
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    if (c.Style.Outline() != null)
                        c.Borders.AssignBrushes(bandPen);
                }
            }
            // First column: bolded outside the total row; in the total row it gets a line brush
            // instead.
            if (_firstColumn && c.ColumnNumber == 1)
            {
                if (IsOutsideTotalRow(c))
                    ToggleBoldFont(c);
                else
                    c.Borders.SetLineBrush(borderPen);
            }
            if (_lastColumn && c.IsLastColumn && IsOutsideTotalRow(c))
            {
                ClearShading(c);
                c.Borders.AssignBrushes(noPen);
                if (_bandedRows)
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                ToggleBoldFont(c);
            }
            // Total row: shading and borders reset and text bolded. Column bands with band borders
            // come back, except on the last column under the last-column option, and a line brush
            // comes from the border color.
            if (_totalRow && c.IsLastRow)
            {
                ClearShading(c);
                c.Borders.AssignBrushes(noPen);
                ToggleBoldFont(c);
                if (_bandedColumns)
                {
                    if (!_lastColumn || !c.IsLastColumn)
                        c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                        c.Borders.AssignBrushes(bandPen);
                }
                c.Borders.SetLineBrush(new Pen2(borderColor));
            }
            if (_headerRow && c.RowNumber == 1)
                c.Borders.SetLineBrush(borderPen);
        });
    }

    /// <summary>
    /// Every cell has blank sides but grid and line brushes in the border color. Shaded cells get
    /// band-colored side brushes.
    /// </summary>
    private void ApplyListTable2(Color borderColor, Color bandColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        Pen2 bandPen = new Pen2(bandColor, 0.5f);
        Pen2 noPen = new Pen2(Color.Empty, 0.5f);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            c.Borders.SetGridBrush(borderPen);
            c.Borders.SetLineBrush(borderPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (_lastColumn && c.IsLastColumn)
                        ClearShading(c);
                    if (c.Style.Outline() != null)
                        SetSideBrushes(c, bandPen);
                }
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                        SetSideBrushes(c, bandPen);
                }
                if (_bandedRows && c.RowNumber % 2 != 0)
                {
                    SetSideBrushes(c, bandPen);
                    c.Style.Outline(bandShading);
                }
                if (_firstColumn && c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    SetSideBrushes(c, noPen);
                    if (_bandedRows && c.RowNumber % 2 != 0)
                    {
                        c.Style.Outline(bandShading);
                        if (c.Style.Outline() != null)
                            SetSideBrushes(c, bandPen);
                    }
                    ToggleBoldFont(c);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            c.Borders.SetGridBrush(borderPen);
            c.Borders.SetLineBrush(borderPen);
            if (_bandedRows && _bandedColumns)
            {
                c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (c.Style.Outline() == null)
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                if (c.Style.Outline() != null)
                    SetSideBrushes(c, bandPen);
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                        SetSideBrushes(c, bandPen);
                }
                if (_bandedRows)
                {
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    if (c.Style.Outline() != null)
                        SetSideBrushes(c, bandPen);
                }
            }
            // Total row: no shading, grid and line brushes in the border color, bold text, and
            // column bands with band sides restored, except on the last column under the
            // last-column option.
            if (_totalRow && c.IsLastRow)
            {
                ClearShading(c);
                c.Borders.AssignBrushes(noPen);
                c.Borders.SetLineBrush(borderPen);
                c.Borders.SetGridBrush(borderPen);
                ToggleBoldFont(c);
                if (_bandedColumns)
                {
                    if (!c.IsLastColumn || !_lastColumn)
                        c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                        SetSideBrushes(c, bandPen);
                }
            }
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
            // Last column outside the total row: sides blanked and shading reset to the row band,
            // whose shaded cells get a band fore brush; the text is bolded.
            if (_lastColumn && c.IsLastColumn && IsOutsideTotalRow(c))
            {
                ClearShading(c);
                SetSideBrushes(c, noPen);
                if (_bandedRows)
                {
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    if (c.Style.Outline() != null)
                        c.Borders.SetForeBrush(bandPen);
                }
                ToggleBoldFont(c);
            }
        });
    }

    /// <summary>
    /// Accent outline: every header cell has an accent line brush and accent outer edges.
    /// Header-row cells get accent borders on all sides, accent shading and a white Fill.
    /// </summary>
    private void ApplyListTable3(Color accentColor)
    {
        Pen2 accentPen = new Pen2(accentColor, 0.5f);
        CloneableNode accentShading = new ColorStyle((DeviceColor)accentColor);
        Pen2 noPen = new Pen2(Color.Empty, 0.5f);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            c.Borders.SetLineBrush(accentPen);
            SetEdgeBrushes(c, accentPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                c.Borders.AssignBrushes(accentPen);
                c.Style.Outline(accentShading);
                c.Style.Fill(new ColorStyle((DeviceColor)Color.FromArgb(255, 255, 255)));
            }
            else
            {
                if (_firstColumn && c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                    ToggleBoldFont(c);
            }
            if (_bandedColumns)
                c.Borders.SetBackBrush(accentPen);
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            // Without header rows, body row 1 gets the accent line brush itself. The last body row
            // always gets an accent grid brush.
            if (GetHeaderRows().GetCount() == 0 && c.RowNumber == 1)
                c.Borders.SetLineBrush(accentPen);
            SetEdgeBrushes(c, accentPen);
            if (c.IsLastRow)
                c.Borders.SetGridBrush(accentPen);
            if (_bandedColumns)
                c.Borders.SetBackBrush(accentPen);
            if (_bandedRows)
                c.Borders.SetLineBrush(accentPen);
            if (_totalRow && c.IsLastRow)
            {
                ToggleBoldFont(c);
                c.Borders.SetLineBrush(new Pen2(accentColor));
            }
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
            if (_lastColumn && c.IsLastColumn && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
        });
    }

    /// <summary>
    /// Header-row cells take header-color borders and shading with a white Fill. The other cells
    /// use the border color for line brushes and outer edges, with bands from ApplyBandShading and
    /// a grid brush on the last body row.
    /// </summary>
    private void ApplyListTable4(Color borderColor, Color headerColor, Color bandColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        CloneableNode headerShading = new ColorStyle((DeviceColor)headerColor);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        Pen2 noPen = new Pen2(Color.Empty, 0.5f);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            c.Borders.SetLineBrush(borderPen);
            SetEdgeBrushes(c, borderPen);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                c.Borders.AssignBrushes(new Pen2(headerColor, 0.5f));
                c.Style.Outline(headerShading);
                c.Style.Fill(new ColorStyle((DeviceColor)Color.FromArgb(255, 255, 255)));
            }
            else
            {
                if (_bandedColumns)
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (_bandedRows && c.RowNumber % 2 != 0)
                    c.Style.Outline(bandShading);
                if (_firstColumn && c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    if (_bandedRows && c.RowNumber % 2 != 0)
                        c.Style.Outline(bandShading);
                    ToggleBoldFont(c);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            c.Borders.SetLineBrush(borderPen);
            SetEdgeBrushes(c, borderPen);
            ApplyBandShading(c, bandColor);
            if (_totalRow && c.IsLastRow)
            {
                ClearShading(c);
                ToggleBoldFont(c);
                c.Borders.SetLineBrush(new Pen2(borderColor));
                // Column bands come back on the total row unless the last-column option is on and
                // the column number equals the body row count.
                if (_bandedColumns && (!_lastColumn || c.ColumnNumber != GetBodyRows().Count))
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
            }
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
            if (_lastColumn && c.IsLastColumn && IsOutsideTotalRow(c))
            {
                ClearShading(c);
                c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                ToggleBoldFont(c);
            }
            if (c.IsLastRow)
                c.Borders.SetGridBrush(borderPen);
        });
    }

    /// <summary>
    /// Every cell is accent-shaded with a white Fill and blank borders, and white 0.5 pens draw the
    /// dividers. Banded columns add back brushes from column 2 on and banded rows add line brushes.
    /// The first-column option adds column 2's back brush, and the last-column option the last
    /// column's back brush.
    /// </summary>
    private void ApplyListTable5Dark(Color accentColor)
    {
        CloneableNode accentShading = new ColorStyle((DeviceColor)accentColor);
        Pen2 whitePen = new Pen2(Color.FromArgb(255, 255, 255), 0.5f);
        CloneableNode whiteText = new ColorStyle((DeviceColor)Color.FromArgb(255, 255, 255));
        Pen2 noPen = new Pen2(Color.Empty);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            c.Style.Fill(whiteText);
            c.Style.Outline(accentShading);
            if (_headerRow)
            {
                ToggleBoldFont(c);
                c.Style.Outline(accentShading);
                c.Style.Fill(whiteText);
                // Header-row cells get a white grid brush built with width 2.
                c.Borders.SetGridBrush(new Pen2(Color.FromArgb(255, 255, 255), 2f));
                if (_bandedColumns && c.ColumnNumber > 1)
                    c.Borders.SetBackBrush(whitePen);
            }
            else
            {
                if (_firstColumn)
                {
                    if (c.ColumnNumber == 1)
                        ToggleBoldFont(c);
                    else if (c.ColumnNumber == 2)
                        c.Borders.SetBackBrush(whitePen);
                }
                if (_bandedColumns && c.ColumnNumber > 1)
                    c.Borders.SetBackBrush(whitePen);
                if (_bandedRows)
                    c.Borders.SetLineBrush(whitePen);
                if (_lastColumn && c.IsLastColumn)
                {
                    ToggleBoldFont(c);
                    c.Borders.SetBackBrush(whitePen);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            c.Style.Fill(whiteText);
            c.Style.Outline(accentShading);
            if (_firstColumn && IsOutsideTotalRow(c))
            {
                if (c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                else if (c.ColumnNumber == 2)
                    c.Borders.SetBackBrush(whitePen);
            }
            if (_bandedColumns && c.ColumnNumber > 1)
                c.Borders.SetBackBrush(whitePen);
            if (_bandedRows)
                c.Borders.SetLineBrush(whitePen);
            // Total row: bold text and a white line brush. With the header-row option, an edge
            // cell of the total row blanks that line brush when its edge-column option is on.
            if (_totalRow && c.IsLastRow)
            {
                ToggleBoldFont(c);
                c.Borders.SetLineBrush(whitePen);
                if (_headerRow)
                {
                    if (_firstColumn && c.ColumnNumber == 1)
                        c.Borders.SetLineBrush(noPen);
                    if (_lastColumn && c.IsLastColumn)
                        c.Borders.SetLineBrush(noPen);
                }
            }
            if (_lastColumn && c.IsLastColumn && IsOutsideTotalRow(c))
            {
                ToggleBoldFont(c);
                c.Borders.SetBackBrush(whitePen);
            }
        });
    }

    /// <summary>
    /// Text Fill on every cell, with line brushes in the border color. Shaded cells get
    /// band-colored outer edges. Body row 1 gets a line brush when there are no header rows, and
    /// the last row gets a grid brush.
    /// </summary>
    private void ApplyListTable6Colorful(Color borderColor, Color bandColor, Color textColor)
    {
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        Pen2 bandPen = new Pen2(bandColor, 0.5f);
        Pen2 noPen = new Pen2(Color.Empty, 0.5f);
        CloneableNode textFill = new ColorStyle((DeviceColor)textColor);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            c.Borders.SetLineBrush(borderPen);
            c.Style.Fill(textFill);
            if (_headerRow)
            {
                if (_bandedColumns)
                {
                    if (!_lastColumn || !c.IsLastColumn)
                        c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                        SetSideBrushes(c, bandPen);
                }
                ToggleBoldFont(c);
                c.Borders.SetGridBrush(borderPen);
            }
            else
            {
                if (_bandedColumns)
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (_bandedRows && c.RowNumber % 2 != 0)
                {
                    c.Style.Outline(bandShading);
                    SetEdgeBrushes(c, bandPen);
                    if (c.RowNumber == 1)
                        c.Borders.SetLineBrush(borderPen);
                }
                if (_firstColumn && c.ColumnNumber == 1)
                    ToggleBoldFont(c);
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                    c.Borders.SetLineBrush(borderPen);
                    if (_bandedRows && c.RowNumber % 2 != 0)
                        c.Style.Outline(bandShading);
                    ToggleBoldFont(c);
                    c.Borders.SetBackBrush(noPen);
                }
            }
        });
        ForEachBodyCell(c =>
        {
            c.Style.Fill(textFill);
            c.Borders.AssignBrushes(noPen);
            if (GetHeaderRows().GetCount() == 0 && c.RowNumber == 1)
                c.Borders.SetLineBrush(borderPen);
            if (c.IsLastRow)
                c.Borders.SetGridBrush(borderPen);
            if (_bandedColumns && _bandedRows)
            {
                c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (c.Style.Outline() == null)
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                if (c.Style.Outline() != null)
                    SetEdgeBrushes(c, bandPen);
                if (c.RowNumber == 1 && _headerRow)
                    c.Borders.SetLineBrush(borderPen);
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                    {
                        SetSideBrushes(c, bandPen);
                        if (c.RowNumber == 1 && _headerRow)
                            c.Borders.SetLineBrush(borderPen);
                    }
                }
                if (_bandedRows)
                {
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    SetEdgeBrushes(c, bandPen);
                    if (c.RowNumber == 1 && _headerRow)
                        c.Borders.SetLineBrush(borderPen);
                }
            }
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
                ToggleBoldFont(c);
            // Last column outside the total row: unshaded with blank sides, then the row band with
            // a band fore brush where it shades, and bold text.
            if (_lastColumn && c.IsLastColumn)
            {
                if (IsOutsideTotalRow(c))
                {
                    ClearShading(c);
                    SetSideBrushes(c, noPen);
                    if (_bandedRows)
                    {
                        c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                        if (c.Style.Outline() != null)
                            c.Borders.SetForeBrush(bandPen);
                    }
                    ToggleBoldFont(c);
                    if (c.RowNumber == 1 && _headerRow)
                        c.Borders.SetLineBrush(borderPen);
                }
                else if (_bandedColumns)
                    ClearShading(c);
            }
            // Total row: no shading, blank sides, bold text and a line brush from the border
            // color. Column bands with band sides come back, except on the last column under the
            // last-column option.
            if (_totalRow && c.IsLastRow)
            {
                ClearShading(c);
                SetSideBrushes(c, noPen);
                ToggleBoldFont(c);
                c.Borders.SetLineBrush(new Pen2(borderColor));
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (_lastColumn && c.IsLastColumn)
                        ClearShading(c);
                    if (c.Style.Outline() != null)
                        SetSideBrushes(c, bandPen);
                }
            }
        });
    }

    /// <summary>
    /// Italic variant: the header row, the total row and the edge columns are italicised, and every
    /// cell gets the text Fill. Under the first-column option, the first column gets a fore-brush
    /// divider and column 2 a back-brush divider, and the last column gets a back-brush divider.
    /// </summary>
    private void ApplyListTable7Colorful(Color borderColor, Color bandColor, Color textColor)
    {
        Pen2 borderPen = new Pen2(borderColor, 0.5f);
        Pen2 noPen = new Pen2(Color.Empty);
        CloneableNode bandShading = new ColorStyle((DeviceColor)bandColor);
        Pen2 bandPen = new Pen2(bandColor, 0.5f);
        CloneableNode textFill = new ColorStyle((DeviceColor)textColor);
        ForEachHeaderCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            c.Style.Fill(textFill);
            if (_headerRow)
            {
                ApplyItalicFontIfNeeded(c);
                if (c.RowNumber == 1)
                    c.Borders.SetGridBrush(borderPen);
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                        c.Borders.AssignBrushes(bandPen);
                }
                if (_bandedRows && c.RowNumber % 2 != 0)
                {
                    c.Style.Outline(bandShading);
                    c.Borders.AssignBrushes(bandPen);
                }
                if (_firstColumn && c.ColumnNumber == 1)
                {
                    ClearShading(c);
                    c.Borders.AssignBrushes(noPen);
                    ApplyItalicFont(c);
                    c.Borders.SetForeBrush(borderPen);
                }
                if (_lastColumn && c.IsLastColumn)
                {
                    ClearShading(c);
                    ApplyItalicFont(c);
                    c.Borders.AssignBrushes(noPen);
                    c.Borders.SetBackBrush(borderPen);
                }
                if (_firstColumn && c.ColumnNumber == 2)
                    c.Borders.SetBackBrush(borderPen);
            }
        });
        ForEachBodyCell(c =>
        {
            c.Borders.AssignBrushes(noPen);
            c.Style.Fill(textFill);
            if (_bandedColumns && _bandedRows)
            {
                c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                if (c.Style.Outline() == null)
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                if (c.Style.Outline() != null)
                    c.Borders.AssignBrushes(bandPen);
            }
            else
            {
                if (_bandedColumns)
                {
                    c.Style.Outline(GetColumnBandBrush(_firstColumn, bandColor, c.ColumnNumber));
                    if (c.Style.Outline() != null)
                        c.Borders.AssignBrushes(bandPen);
                }
                if (_bandedRows)
                {
                    c.Style.Outline(GetRowBandBrush(_headerRow, bandColor, c.RowNumber));
                    if (c.Style.Outline() != null)
                        c.Borders.AssignBrushes(bandPen);
                }
            }
            if (_firstColumn && c.ColumnNumber == 1 && IsOutsideTotalRow(c))
            {
                ClearShading(c);
                c.Borders.AssignBrushes(noPen);
                ApplyItalicFont(c);
                c.Borders.SetForeBrush(borderPen);
            }
            // Under the first-column option, column 2 has its borders replaced by a single back
            // brush, which discards any band borders set just above.
            if (_firstColumn && c.ColumnNumber == 2)
            {
                c.Borders.AssignBrushes(noPen);
                c.Borders.SetBackBrush(borderPen);
            }
            if (_totalRow && c.IsLastRow)
            {
                ApplyItalicFontIfNeeded(c);
                c.Borders.AssignBrushes(noPen);
                c.Borders.SetLineBrush(borderPen);
                ClearShading(c);
            }
            if (_lastColumn && c.IsLastColumn && IsOutsideTotalRow(c))
            {
                ClearShading(c);
                ApplyItalicFont(c);
                c.Borders.AssignBrushes(noPen);
                c.Borders.SetBackBrush(borderPen);
            }
            // With the header-row option, body row 1 gets the border line brush after the steps
            // above may have blanked it.
            if (_headerRow && c.RowNumber == 1)
                c.Borders.SetLineBrush(borderPen);
        });
    }

    #endregion Table styles
}
