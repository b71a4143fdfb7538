/*
 * Wraps a data source in an adapter chosen by its runtime type. From that adapter, or from the
 * count and name request handlers when there is no adapter, it lazily builds one column spec per
 * field and one empty row holder per record. Setting a new source drops the cached columns unless
 * the source kind is TableDirect. In TableDirect mode the layout and paint entry points first
 * rebuild a DataTable from the current columns and rows and install it as the source. They then
 * hand the element to a TableLayout that measures or places it. Handler lists for change, scroll,
 * sort, filter and the count and name requests live in delegate fields, updated with
 * compare-and-swap loops.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;

/// <summary>
/// Column and row collections are created on first access and sized from the adapter or the request
/// handlers, so the source should be set before GetColumns or GetRows is first called.
/// </summary>
internal sealed class BindableGrid : CanvasElement2
{
	/// <summary>
	/// Built by GetColumns on first use; SetDataSource sets it back to null for every kind except
	/// TableDirect, so the next GetColumns call resizes it to the new source.
	/// </summary>
	private ItemList5 columns;

	/// <summary>
	/// Built by GetRows on first use and never reset in this class, so its count reflects the
	/// source seen at that first call.
	/// </summary>
	private ElementList3 rows;

	internal object dataSource;

	private string dataMember;

	/// <summary>
	/// When this is TableDirect, PaintRectangle and the CreateLayout overloads rebuild the source
	/// from the columns and rows before every draw.
	/// </summary>
	private LayoutMode sourceKind;

	private RenderSettings options;

	/// <summary>
	/// Stays null when no source is set or the source matches none of the types CreateAdapter
	/// checks; column and row counts then come from the request handlers.
	/// </summary>
	private DataSourceAdapter adapter;

	internal CellStyle style;

	internal bool showRowHeaders;

	internal bool showCaptions;

	internal bool wrapText;

	internal bool allowResize;

	internal bool styleAssigned;

	/// <summary>
	/// Written only by CreateAdapter, and true only when the source fell through to the plain
	/// IEnumerable branch.
	/// </summary>
	internal bool isEnumerable;

	private bool locked = false;

	private DataChangedHandler dataChanged;

	private ScrollHandler scrolled;

	private SortHandler sorted;

	private FilterHandler filtered;

	private ItemActivatedHandler columnNamesRequested;

	private ItemChangedHandler columnCountRequested;

	private ItemSelectedHandler rowCountRequested;

	private bool allowNew = true;

	internal bool showBorder = true;

	internal bool enabled = true;

	/// <summary>
	/// The first call sizes the list from the adapter's field count, or from RequestColumnCount
	/// without an adapter; later calls return the same list.
	/// </summary>
	public ItemList5 GetColumns()
	{
		if (columns == null)
		{
			columns = CreateColumns();
		}
		return columns;
	}

	public ElementList3 GetRows()
	{
		if (rows == null)
		{
			rows = CreateRows();
		}
		return rows;
	}

	public bool GetLocked()
	{
		return locked;
	}

	public void SetLocked(bool value)
	{
		locked = value;
	}

	public object GetDataSource()
	{
		return dataSource;
	}

	/// <summary>
	/// The adapter is rebuilt before the kind check. Clearing columns makes the next GetColumns
	/// match the new source. For example, switching from a 3-field table to a 5-field one yields 5
	/// specs. TableDirect keeps them because its DataTable is built from those specs.
	/// </summary>
	public void SetDataSource(object value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75949100));
		}
		dataSource = value;
		adapter = CreateAdapter(value);
		if (dataSource == null)
		{
			dataMember = null;
		}
		if (GetSourceKind() != LayoutMode.TableDirect)
		{
			columns = null;
		}
	}

	public string GetDataMember()
	{
		return dataMember;
	}

	/// <summary>
	/// Ignored unless the current source is a DataSet. The adapter is rebuilt so the new member
	/// takes effect, but the cached columns are kept.
	/// </summary>
	public void SetDataMember(string value)
	{
		if (dataSource is DataSet)
		{
			dataMember = value;
			adapter = CreateAdapter(dataSource);
		}
	}

	public LayoutMode GetSourceKind()
	{
		return sourceKind;
	}

	public void SetSourceKind(LayoutMode value)
	{
		sourceKind = value;
	}

	/// <summary>
	/// Creates default settings on first read, so callers always get a non-null object.
	/// </summary>
	public RenderSettings GetOptions()
	{
		if (options == null)
		{
			options = new RenderSettings();
		}
		return options;
	}

	public void SetOptions(RenderSettings value)
	{
		if (value == null)
		{
			throw new ArgumentNullException(StringResolver.Decode(-75593715));
		}
		options = value;
	}

	/// <summary>
	/// Returns the adapter's use-selected-rows flag, or true when there is no adapter.
	/// </summary>
	public bool IsDataAvailable()
	{
		bool result = true;
		if (adapter != null)
		{
			result = adapter.GetUseSelectedRows();
		}
		return result;
	}

	/// <summary>
	/// Stores the inverse: passing true clears the adapter's flag. This does nothing when there is
	/// no adapter.
	/// </summary>
	public void SetSuspendRefresh(bool value)
	{
		if (adapter != null)
		{
			adapter.SetUseSelectedRows(!value);
		}
	}

	internal bool HasDataChangedHandlers()
	{
		return dataChanged != null;
	}

	internal bool HasScrolledHandlers()
	{
		return scrolled != null;
	}

	internal bool HasSortedHandlers()
	{
		return sorted != null;
	}

	internal bool HasFilteredHandlers()
	{
		return filtered != null;
	}

	public bool GetAllowNew()
	{
		return allowNew;
	}

	public void SetAllowNew(bool value)
	{
		allowNew = value;
	}

	/// <summary>
	/// Reads the current list, combines it with the handler, and swaps the result in only if the
	/// field still holds what was read; otherwise it retries. Every Add and Remove pair below
	/// repeats this loop for its own field.
	/// </summary>
	public void AddDataChanged(DataChangedHandler handler)
	{
		DataChangedHandler current;
		DataChangedHandler updated;
		do
		{
			current = dataChanged;
			updated = (DataChangedHandler)Delegate.Combine((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref dataChanged, updated, current) != current);
	}

	/// <summary>
	/// Removing a handler that was never added leaves the list as it was, since Delegate.Remove
	/// then returns the list unchanged.
	/// </summary>
	public void RemoveDataChanged(DataChangedHandler handler)
	{
		DataChangedHandler current;
		DataChangedHandler updated;
		do
		{
			current = dataChanged;
			updated = (DataChangedHandler)Delegate.Remove((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref dataChanged, updated, current) != current);
	}

	public void AddScrolled(ScrollHandler handler)
	{
		ScrollHandler current;
		ScrollHandler updated;
		do
		{
			current = scrolled;
			updated = (ScrollHandler)Delegate.Combine((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref scrolled, updated, current) != current);
	}

	public void RemoveScrolled(ScrollHandler handler)
	{
		ScrollHandler current;
		ScrollHandler updated;
		do
		{
			current = scrolled;
			updated = (ScrollHandler)Delegate.Remove((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref scrolled, updated, current) != current);
	}

	public void AddSorted(SortHandler handler)
	{
		SortHandler current;
		SortHandler updated;
		do
		{
			current = sorted;
			updated = (SortHandler)Delegate.Combine((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref sorted, updated, current) != current);
	}

	public void RemoveSorted(SortHandler handler)
	{
		SortHandler current;
		SortHandler updated;
		do
		{
			current = sorted;
			updated = (SortHandler)Delegate.Remove((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref sorted, updated, current) != current);
	}

	public void AddFiltered(FilterHandler handler)
	{
		FilterHandler current;
		FilterHandler updated;
		do
		{
			current = filtered;
			updated = (FilterHandler)Delegate.Combine((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref filtered, updated, current) != current);
	}

	public void RemoveFiltered(FilterHandler handler)
	{
		FilterHandler current;
		FilterHandler updated;
		do
		{
			current = filtered;
			updated = (FilterHandler)Delegate.Remove((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref filtered, updated, current) != current);
	}

	public void AddColumnNamesRequested(ItemActivatedHandler handler)
	{
		ItemActivatedHandler current;
		ItemActivatedHandler updated;
		do
		{
			current = columnNamesRequested;
			updated = (ItemActivatedHandler)Delegate.Combine((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref columnNamesRequested, updated, current) != current);
	}

	public void RemoveColumnNamesRequested(ItemActivatedHandler handler)
	{
		ItemActivatedHandler current;
		ItemActivatedHandler updated;
		do
		{
			current = columnNamesRequested;
			updated = (ItemActivatedHandler)Delegate.Remove((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref columnNamesRequested, updated, current) != current);
	}

	public void AddColumnCountRequested(ItemChangedHandler handler)
	{
		ItemChangedHandler current;
		ItemChangedHandler updated;
		do
		{
			current = columnCountRequested;
			updated = (ItemChangedHandler)Delegate.Combine((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref columnCountRequested, updated, current) != current);
	}

	public void RemoveColumnCountRequested(ItemChangedHandler handler)
	{
		ItemChangedHandler current;
		ItemChangedHandler updated;
		do
		{
			current = columnCountRequested;
			updated = (ItemChangedHandler)Delegate.Remove((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref columnCountRequested, updated, current) != current);
	}

	public void AddRowCountRequested(ItemSelectedHandler handler)
	{
		ItemSelectedHandler current;
		ItemSelectedHandler updated;
		do
		{
			current = rowCountRequested;
			updated = (ItemSelectedHandler)Delegate.Combine((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref rowCountRequested, updated, current) != current);
	}

	public void RemoveRowCountRequested(ItemSelectedHandler handler)
	{
		ItemSelectedHandler current;
		ItemSelectedHandler updated;
		do
		{
			current = rowCountRequested;
			updated = (ItemSelectedHandler)Delegate.Remove((Delegate)current, (Delegate)handler);
		}
		while ((object)System.Threading.Interlocked.CompareExchange(ref rowCountRequested, updated, current) != current);
	}

	public void Draw(PageCanvas canvas, PointF location, float width)
	{
		DrawAt(canvas, location.X, location.Y, width);
	}

	/// <summary>
	/// Passes a zero height; PaintRectangle receives only x, y and width from this overload.
	/// </summary>
	public void DrawAt(PageCanvas canvas, float x, float y, float width)
	{
		RectangleF bounds = new RectangleF(x, y, width, 0f);
		PaintRectangle(canvas, bounds);
	}

	/// <summary>
	/// In TableDirect mode SetDataSource runs on every paint with a freshly built DataTable. The
	/// column specs survive because that kind skips the column reset.
	/// </summary>
	public void PaintRectangle(PageCanvas canvas, RectangleF bounds)
	{
		if (sourceKind == LayoutMode.TableDirect)
		{
			SetDataSource(CreateDataSource());
		}
		TableLayout layout = new TableLayout(this);
		layout.PlaceInRectangle(canvas, bounds);
	}

	/// <summary>
	/// All CreateLayout overloads share this TableDirect pre-step and then call the inherited Draw,
	/// casting its result to ItemGroup2.
	/// </summary>
	public ItemGroup2 CreateLayout(PdfPage4 page, PointF location)
	{
		if (sourceKind == LayoutMode.TableDirect)
		{
			SetDataSource(CreateDataSource());
		}
		return (ItemGroup2)Draw(page, location);
	}

	public ItemGroup2 CreateLayout(PdfPage4 page, PointF location, SizeInfo size)
	{
		if (sourceKind == LayoutMode.TableDirect)
		{
			SetDataSource(CreateDataSource());
		}
		return (ItemGroup2)Draw(page, location, size);
	}

	public ItemGroup2 CreateLayout(PdfPage4 page, RectangleF bounds)
	{
		if (sourceKind == LayoutMode.TableDirect)
		{
			SetDataSource(CreateDataSource());
		}
		return (ItemGroup2)Draw(page, bounds);
	}

	public ItemGroup2 CreateLayout(PdfPage4 page, RectangleF bounds, SizeInfo size)
	{
		if (sourceKind == LayoutMode.TableDirect)
		{
			SetDataSource(CreateDataSource());
		}
		return (ItemGroup2)Draw(page, bounds, size);
	}

	public ItemGroup2 CreateLayout(PdfPage4 page, float x, float y)
	{
		if (sourceKind == LayoutMode.TableDirect)
		{
			SetDataSource(CreateDataSource());
		}
		return (ItemGroup2)Draw(page, x, y);
	}

	public ItemGroup2 CreateLayout(PdfPage4 page, float x, float y, SizeInfo size)
	{
		if (sourceKind == LayoutMode.TableDirect)
		{
			SetDataSource(CreateDataSource());
		}
		return (ItemGroup2)Draw(page, x, y, size);
	}

	/// <summary>
	/// Forwards with a null size, so this overload and the five-argument one share the same path.
	/// </summary>
	public ItemGroup2 CreateLayout(PdfPage4 page, float x, float y, float width)
	{
		return CreateLayout(page, x, y, width, null);
	}

	public ItemGroup2 CreateLayout(PdfPage4 page, float x, float y, float width, SizeInfo size)
	{
		if (sourceKind == LayoutMode.TableDirect)
		{
			SetDataSource(CreateDataSource());
		}
		// The rectangle has zero height, as in DrawAt, and only the width constrains the layout.
		RectangleF bounds = new RectangleF(x, y, width, 0f);
		return (ItemGroup2)Draw(page, bounds, size);
	}

	public void AssignStyle(CellStyle value)
	{
		styleAssigned = true;
		style = value;
	}

	/// <summary>
	/// Sets six display flags from the flag set, each taken from a differently named query, and
	/// then assigns the style. That also marks styleAssigned.
	/// </summary>
	public void ApplyStyle(CellStyle value, FlagSet2 flags)
	{
		showBorder = flags.IsReadOnly();
		showCaptions = flags.IsSelected();
		allowResize = flags.IsHidden();
		wrapText = flags.IsLocked();
		showRowHeaders = flags.IsEnabled();
		enabled = flags.IsVisible();
		AssignStyle(value);
	}

	/// <summary>
	/// Uses the remaining clip width from x. For example, a clip 600 wide with x of 50 gives a
	/// width of 550.
	/// </summary>
	public override void DrawAt(PageCanvas canvas, float x, float y)
	{
		SizeF size = canvas.GetClipSize();
		size.Width -= x;
		size.Height -= y;
		DrawAt(canvas, x, y, size.Width);
	}

	/// <summary>
	/// Rejects a negative width. Unlike CreateLayout, it builds a TableDirect source only when none
	/// is set yet.
	/// </summary>
	protected override PlacedItem Render(ElementLayout layoutInfo)
	{
		if (layoutInfo.GetBounds().Width < 0f)
		{
			throw new ArgumentOutOfRangeException(StringResolver.Decode(-75600934));
		}
		if (GetDataSource() == null && sourceKind == LayoutMode.TableDirect)
		{
			SetDataSource(CreateDataSource());
		}
		TableLayout layout = new TableLayout(this);
		return (ItemGroup2)layout.Measure(layoutInfo);
	}

	/// <summary>
	/// Places the table at the origin of the supplied canvas.
	/// </summary>
	protected override void Paint(PageCanvas canvas)
	{
		TableLayout layout = new TableLayout(this);
		layout.PlaceAtPoint(canvas, PointF.Empty);
	}

	/// <summary>
	/// Calls the handlers with this element as sender, and only when at least one is registered;
	/// the same holds for the three raise methods below.
	/// </summary>
	internal void RaiseDataChanged(ItemStyleArgs args)
	{
		if (HasDataChangedHandlers())
		{
			dataChanged(this, args);
		}
	}

	internal void RaiseScrolled(PageEventArgs args)
	{
		if (HasScrolledHandlers())
		{
			scrolled(this, args);
		}
	}

	internal void RaiseSorted(ToggleState args)
	{
		if (HasSortedHandlers())
		{
			sorted(this, args);
		}
	}

	internal void RaiseFiltered(FilterArgs args)
	{
		if (HasFilteredHandlers())
		{
			filtered(this, args);
		}
	}

	/// <summary>
	/// With an adapter, count goes by reference so the adapter can update it. Without one, the
	/// names come from the column-name handlers, or null if there are none.
	/// </summary>
	internal string[] LookupColumnNames(ref int count)
	{
		if (adapter == null)
		{
			return RequestColumnNames(count);
		}
		return adapter.GetRowValues(ref count);
	}

	internal string[] GetDataColumnNames()
	{
		return GetColumnCaptions();
	}

	/// <summary>
	/// Array and DataView also implement IEnumerable, so the generic enumerable branch must stay
	/// last or they would lose their dedicated adapters. isEnumerable is cleared first so an
	/// earlier enumerable source does not leave it set. Other types yield null.
	/// </summary>
	private DataSourceAdapter CreateAdapter(object source)
	{
		Array array = source as Array;
		DataSet dataSet = source as DataSet;
		DataColumn column = source as DataColumn;
		DataTable dataTable = source as DataTable;
		DataView dataView = source as DataView;
		IEnumerable enumerable = source as IEnumerable;
		DataSourceAdapter result = null;
		isEnumerable = false;
		if (array != null)
		{
			result = new DataSourceAdapter(array);
		}
		else if (column != null)
		{
			result = new DataSourceAdapter(column);
		}
		else if (dataTable != null)
		{
			result = new DataSourceAdapter(dataTable);
		}
		else if (dataView != null)
		{
			result = new DataSourceAdapter(dataView);
		}
		else if (dataSet != null)
		{
			result = new DataSourceAdapter(dataSet, dataMember);
		}
		else if (enumerable != null)
		{
			result = new DataSourceAdapter(enumerable);
			isEnumerable = true;
		}
		return result;
	}

	private object CreateDataSource()
	{
		return BuildDataTable();
	}

	private ItemList5 CreateColumns()
	{
		ItemList5 list = new ItemList5();
		return FillColumns(list);
	}

	private ElementList3 CreateRows()
	{
		ElementList3 list = new ElementList3();
		return FillRows(list);
	}

	/// <summary>
	/// The count comes from the adapter's field count, or from the column-count handlers without an
	/// adapter. A count of zero gives an empty list.
	/// </summary>
	private ItemList5 FillColumns(ItemList5 list)
	{
		int count = (adapter != null) ? adapter.GetFieldCount() : RequestColumnCount();
		for (int i = 0; i < count; i++)
		{
			ColumnSpec column = new ColumnSpec(10f);
			list.AddItem(column);
		}
		return list;
	}

	/// <summary>
	/// Adds one DataTable column per spec, named by its text or by an empty string when the text is
	/// null. Each spec is stamped with the current kind and has its line height and format set back
	/// to its own values. Only rows with a non-null value array are added. Any failure, such as
	/// duplicate column texts rejected by Columns.Add, is rethrown wrapped in a FontException.
	/// </summary>
	private object BuildDataTable()
	{
		try
		{
			DataTable dataTable = new DataTable();
			for (int index = 0; index < GetColumns().GetCount(); index++)
			{
				if (GetColumns()[index].GetText() != null)
				{
					dataTable.Columns.Add(GetColumns()[index].GetText());
				}
				else
				{
					dataTable.Columns.Add(string.Empty);
				}
				GetColumns()[index].layoutMode = sourceKind;
				GetColumns()[index].SetLineHeight(GetColumns()[index].GetLineHeight());
				GetColumns()[index].SetFormat(GetColumns()[index].GetFormat());
			}
			foreach (ValueHolder4 item in GetRows())
			{
				if (item.GetValues() != null)
				{
					dataTable.Rows.Add(item.GetValues());
				}
			}
			return dataTable;
		}
		catch (Exception innerException)
		{
			throw new FontException(StringResolver.Decode(-75949083), innerException);
		}
	}

	/// <summary>
	/// Adds one empty ValueHolder4 per record, using the adapter's row count or, without an
	/// adapter, the row-count handlers.
	/// </summary>
	private ElementList3 FillRows(ElementList3 list)
	{
		int count = (adapter != null) ? adapter.GetRowCount() : RequestRowCount();
		for (int i = 0; i < count; i++)
		{
			ValueHolder4 row = new ValueHolder4();
			list.AddElement(row);
		}
		return list;
	}

	/// <summary>
	/// Starts from the adapter's captions and overrides each entry whose column spec has text. For
	/// example, adapter captions {"A","B"} and a spec 1 text of "Total" give {"A","Total"}.
	/// </summary>
	private string[] GetColumnCaptions()
	{
		ItemList5 list = GetColumns();
		string[] array = (adapter != null) ? adapter.GetColumnCaptions() : null;
		for (int i = 0; adapter != null && i < adapter.GetFieldCount(); i++)
		{
			if (list[i].GetText() != null)
			{
				if (array == null)
				{
					array = new string[adapter.GetFieldCount()];
				}
				array[i] = list[i].GetText();
			}
		}
		return array;
	}

	/// <summary>
	/// Passes the current column count and the requested count to the handlers and returns the
	/// labels they set, or null when no handler is registered.
	/// </summary>
	private string[] RequestColumnNames(int count)
	{
		string[] result = null;
		if (columnNamesRequested != null)
		{
			PageRangeEventArgs args = new PageRangeEventArgs(GetColumns().GetCount(), count);
			columnNamesRequested(this, args);
			result = args.GetLabels();
		}
		return result;
	}

	/// <summary>
	/// Returns zero when no handler is registered; a negative count from a handler throws
	/// InvalidCountException.
	/// </summary>
	private int RequestColumnCount()
	{
		int count = 0;
		if (columnCountRequested != null)
		{
			BufferSizeEventArgs args = new BufferSizeEventArgs();
			columnCountRequested(this, args);
			count = args.BufferSize();
		}
		if (count < 0)
		{
			throw new InvalidCountException(StringResolver.Decode(-75949123));
		}
		return count;
	}

	/// <summary>
	/// Same rule for rows: zero without handlers, and an exception for a negative value.
	/// </summary>
	private int RequestRowCount()
	{
		int count = 0;
		if (rowCountRequested != null)
		{
			ValueChangedEventArgs args = new ValueChangedEventArgs();
			rowCountRequested(this, args);
			count = args.Value();
		}
		if (count < 0)
		{
			throw new InvalidCountException(StringResolver.Decode(-75949224));
		}
		return count;
	}
}
