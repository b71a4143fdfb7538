/*
 * Adapts one of three sources (a DataTable, a single DataColumn of a table, or a flat, jagged or
 * two-dimensional Array) into string rows and column metadata. A list of objects is first copied
 * into a DataTable whose columns are the public property names. Exactly one of the table, column
 * and array fields is set, and every public method branches on that field. Rows are read one at a
 * time through GetRowValues, which advances the caller's row index, so a caller can loop until it
 * returns null. For tables, columns mapped as Hidden are left out of every count, name list and
 * row, and visible indexes are translated to real column positions.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Reflection;

internal sealed class DataSourceAdapter
{
    /// <summary>
    /// Set by SetTable for both the DataTable and object-list constructors; null when the source is
    /// a column or an array.
    /// </summary>
    private DataTable table;
    /// <summary>
    /// Fixed at construction: the table's or column's table's row count, or the first dimension of
    /// the array. The change events below do not update it.
    /// </summary>
    private int rowCount;
    /// <summary>
    /// For a table this is the total column count, hidden columns included; for an array it is the
    /// width found by TryGetArrayColumnCount; for a column it is 1.
    /// </summary>
    private int columnCount;
    private DataColumn column;
    private Array array;
    /// <summary>
    /// Cached result of DataTable.Select(), built on the first row read and reused until a table
    /// change event clears it.
    /// </summary>
    private DataRow[] selectedRows;
    /// <summary>
    /// When true, rows are read from the cached Select() array rather than directly from Rows, so
    /// row indexes refer to that array's order.
    /// </summary>
    private bool useSelectedRows = true;

    private DataSourceAdapter()
    {
    }

    public DataSourceAdapter(DataTable table)
    {
        if (table == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75948491), StringResolver.Decode(-75948076));
        }
        SetTable(table);
    }

    /// <summary>
    /// Each column is a string column named after a public instance property, and the first row
    /// repeats those names, so the row count is the item count plus one. A null source leaves every
    /// field unset.
    /// </summary>
    internal DataSourceAdapter(IEnumerable items)
    {
        if (items != null)
        {
            DataTable itemTable = new DataTable();
            List<string> values = new List<string>();
            ValueHolder4 holder = new ValueHolder4();
            PropertyInfo[] properties = new PropertyInfo[0];

            // The first non-null item defines the columns
            foreach (object item in items)
            {
                if (item != null)
                {
                    // Only the first non-null item's type defines the column set; later items are
                    // matched to it by property name.
                    properties = item.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public);
                    foreach (PropertyInfo property in properties)
                    {
                        itemTable.Columns.Add(property.Name);
                        values.Add(property.Name);
                    }
                    break;
                }
            }

            // The property names form the first row
            holder.SetValues(values.ToArray());
            // Each row's strings pass through the holder's SetValues and GetValues before being
            // added to the table.
            itemTable.Rows.Add(holder.GetValues());

            foreach (object item in items)
            {
                values = new List<string>();
                foreach (PropertyInfo property in properties)
                {
                    // The property is looked up on each item's own type, so items of different
                    // types that share property names can be mixed.
                    if (item == null)
                    {
                        values.Add(string.Empty);
                        continue;
                    }
                    PropertyInfo itemProperty = item.GetType().GetProperty(property.Name);
                    values.Add(Convert.ToString(itemProperty.GetValue(item, null)));
                }
                holder.SetValues(values.ToArray());
                itemTable.Rows.Add(holder.GetValues());
            }

            SetTable(itemTable);
        }
    }

    /// <summary>
    /// The column must belong to a table, because rows are read through column.Table and the row
    /// count comes from that table.
    /// </summary>
    public DataSourceAdapter(DataColumn column)
    {
        if (column == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75948064), StringResolver.Decode(-75948145));
        }
        if (column.Table == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75948136), StringResolver.Decode(-75948145));
        }
        this.column = column;
        columnCount = 1;
        rowCount = this.column.Table.Rows.Count;
    }

    public DataSourceAdapter(Array array)
    {
        if (array == null)
        {
            throw new ArgumentException(StringResolver.Decode(-75948108), StringResolver.Decode(-75948206));
        }
        // Rejects arrays whose shape cannot be read as rows and columns; see
        // TryGetArrayColumnCount for the accepted shapes.
        if (!TryGetArrayColumnCount(array, ref columnCount))
        {
            throw new ArgumentException(StringResolver.Decode(-75948183), StringResolver.Decode(-75948839));
        }
        this.array = array;
        // For a jagged array this is the number of inner arrays; for a two-dimensional array it is
        // the first dimension.
        rowCount = this.array.GetLength(0);
    }

    internal bool GetUseSelectedRows()
    {
        return useSelectedRows;
    }

    internal void SetUseSelectedRows(bool value)
    {
        useSelectedRows = value;
    }

    public int GetRowCount()
    {
        return rowCount;
    }

    public int GetFieldCount()
    {
        return CountVisibleColumns();
    }

    public string[] GetColumnNames()
    {
        return BuildColumnNames();
    }

    public string[] GetColumnCaptions()
    {
        return BuildColumnCaptions();
    }

    /// <summary>
    /// Returns null once row reaches rowCount, so a loop such as row = 0 and calling until null
    /// visits every row; each helper adds one to row. Only one source field is ever set, so only
    /// one branch runs.
    /// </summary>
    public string[] GetRowValues(ref int row)
    {
        if (row < 0)
        {
            throw new IndexOutOfRangeException(StringResolver.Decode(-75948844));
        }
        string[] values = null;
        if (row < rowCount)
        {
            if (table != null)
            {
                values = GetTableRowValues(table, ref row);
            }
            if (column != null)
            {
                values = GetColumnRowValues(column, ref row);
            }
            if (array != null)
            {
                values = GetArrayRowValues(array, ref row);
            }
        }
        return values;
    }

    /// <summary>
    /// Index is a visible-column index. For tables it is mapped to the real column position first;
    /// for arrays the answer is the array's own IsReadOnly, which applies to all columns.
    /// </summary>
    public bool IsReadOnly(int index)
    {
        if (index < 0 || index >= CountVisibleColumns())
        {
            throw new IndexOutOfRangeException(StringResolver.Decode(-75948884));
        }
        bool readOnly = false;
        if (table != null)
        {
            int columnIndex = GetColumnIndex(index);
            readOnly = table.Columns[columnIndex].ReadOnly;
        }
        if (column != null)
        {
            readOnly = column.ReadOnly;
        }
        if (array != null)
        {
            readOnly = array.IsReadOnly;
        }
        return readOnly;
    }

    public MappingType GetColumnMapping(int index)
    {
        if (index < 0 || index >= CountVisibleColumns())
        {
            throw new IndexOutOfRangeException(StringResolver.Decode(-75948930));
        }
        // Hidden is returned only if no source field is set.
        MappingType mapping = MappingType.Hidden;
        if (table != null)
        {
            int columnIndex = GetColumnIndex(index);
            mapping = table.Columns[columnIndex].ColumnMapping;
        }
        if (column != null)
        {
            mapping = column.ColumnMapping;
        }
        if (array != null)
        {
            throw new ArgumentException(StringResolver.Decode(-75949003));
        }
        return mapping;
    }

    public Type GetColumnType(int index)
    {
        if (index < 0 || index >= CountVisibleColumns())
        {
            throw new IndexOutOfRangeException(StringResolver.Decode(-75948930));
        }
        Type type = null;
        if (table != null)
        {
            int columnIndex = GetColumnIndex(index);
            type = table.Columns[columnIndex].DataType;
        }
        if (column != null)
        {
            type = column.DataType;
        }
        if (array != null)
        {
            // Arrays carry no per-column type, so every column reports the type of the first
            // element.
            type = GetArrayElementType(array);
        }
        return type;
    }

    public object GetDefaultValue(int index)
    {
        if (index < 0 || index >= CountVisibleColumns())
        {
            throw new IndexOutOfRangeException(StringResolver.Decode(-75948930));
        }
        object defaultValue = null;
        if (table != null)
        {
            int columnIndex = GetColumnIndex(index);
            defaultValue = table.Columns[columnIndex].DefaultValue;
        }
        if (column != null)
        {
            defaultValue = column.DefaultValue;
        }
        if (array != null)
        {
            throw new ArgumentException(StringResolver.Decode(-75948572));
        }
        return defaultValue;
    }

    public bool AllowsNull(int index)
    {
        if (index < 0 || index >= CountVisibleColumns())
        {
            throw new IndexOutOfRangeException(StringResolver.Decode(-75948930));
        }
        bool allowsNull = false;
        if (table != null)
        {
            int columnIndex = GetColumnIndex(index);
            allowsNull = table.Columns[columnIndex].AllowDBNull;
        }
        if (column != null)
        {
            allowsNull = column.AllowDBNull;
        }
        if (array != null)
        {
            throw new ArgumentException(StringResolver.Decode(-75948652));
        }
        return allowsNull;
    }

    /// <summary>
    /// Reads the first stored value: for a jagged array, the first element of the first inner
    /// array; for a flat array, its first element; for a two-dimensional array, element [0,0].
    /// Other ranks give null.
    /// </summary>
    private Type GetArrayElementType(Array source)
    {
        Type type = null;
        switch (source.Rank)
        {
            case 1:
                Array inner = source.GetValue(0) as Array;
                if (inner != null)
                {
                    type = inner.GetValue(0).GetType();
                }
                else
                {
                    object first = source.GetValue(0);
                    type = first != null ? first.GetType() : source.GetType().GetElementType();
                }
                break;
            case 2:
                type = source.GetValue(0, 0).GetType();
                break;
        }
        return type;
    }

    /// <summary>
    /// Arrays have no names, so the result is null for them, and also for a hidden single column.
    /// </summary>
    private string[] BuildColumnNames()
    {
        string[] names = null;
        if (table != null)
        {
            List<string> list = new List<string>();
            for (int i = 0; i < columnCount; i++)
            {
                DataColumn tableColumn = table.Columns[i];
                if (tableColumn.ColumnMapping != MappingType.Hidden)
                {
                    list.Add(tableColumn.ColumnName);
                }
            }
            names = list.ToArray();
        }
        if (column != null && column.ColumnMapping != MappingType.Hidden)
        {
            names = new string[] { column.ColumnName };
        }
        return names;
    }

    private string[] BuildColumnCaptions()
    {
        string[] captions = null;
        if (table != null)
        {
            List<string> list = new List<string>();
            for (int i = 0; i < columnCount; i++)
            {
                DataColumn tableColumn = table.Columns[i];
                if (tableColumn.ColumnMapping != MappingType.Hidden)
                {
                    // A column with an empty caption falls back to its ColumnName, so the list
                    // always has one entry per visible column.
                    if (tableColumn.Caption != string.Empty)
                    {
                        list.Add(tableColumn.Caption);
                    }
                    else
                    {
                        list.Add(tableColumn.ColumnName);
                    }
                }
            }
            captions = list.ToArray();
        }
        if (column != null && column.ColumnMapping != MappingType.Hidden)
        {
            if (column.Caption != string.Empty)
            {
                captions = new string[] { column.Caption };
            }
            else
            {
                captions = new string[] { column.ColumnName };
            }
        }
        return captions;
    }

    /// <summary>
    /// Accepts three shapes. A flat array whose first element is not an array gives one column. A
    /// jagged array needs every inner array to be one-dimensional with the same length:
    /// {{1,2},{3,4}} gives 2, but {{1,2},{3,4,5}} returns false. A two-dimensional array takes its
    /// second dimension, so a 3 by 4 array gives 4 columns. Any other rank is rejected.
    /// </summary>
    private bool TryGetArrayColumnCount(Array source, ref int count)
    {
        switch (source.Rank)
        {
            case 1:
                int firstLength = 0;
                Array inner = source.Length > 0 ? source.GetValue(0) as Array : null;
                if (inner == null)
                {
                    // firstLength is still 0 here, so a flat array always reports one column.
                    count = firstLength + 1;
                    return true;
                }
                if (inner.Rank > 1)
                {
                    return false;
                }
                firstLength = inner.GetLength(0);
                bool valid = true;
                count = firstLength;
                for (int i = 1; i < source.Length; i++)
                {
                    int length = 0;
                    inner = source.GetValue(i) as Array;
                    // A null inner array counts as length 0, so it only passes when the first
                    // inner array is also empty.
                    if (inner != null)
                    {
                        if (inner.Rank > 1)
                        {
                            return false;
                        }
                        length = inner.GetLength(0);
                    }
                    if (firstLength != length)
                    {
                        return false;
                    }
                    valid = true;
                    count = firstLength;
                }
                return valid;
            case 2:
                count = source.GetLength(1);
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Called by both table constructors before any other member runs, so all reads see a table
    /// with at least one column.
    /// </summary>
    private void SetTable(DataTable source)
    {
        if (source.Columns.Count == 0)
        {
            // An empty table gets one added column, so column counts and metadata lookups have a
            // column to work with; its name comes from StringResolver.
            source.Columns.Add(StringResolver.Decode(-75948730));
        }
        table = source;
        columnCount = table.Columns.Count;
        rowCount = table.Rows.Count;
        // These handlers only clear the cached row selection so the next read rebuilds it;
        // rowCount and columnCount stay as captured here.
        table.ColumnChanged += new DataColumnChangeEventHandler(OnColumnChanged);
        table.RowChanged += new DataRowChangeEventHandler(OnRowChanged);
        table.RowDeleted += new DataRowChangeEventHandler(OnRowDeleted);
    }

    private void OnRowDeleted(object sender, DataRowChangeEventArgs e)
    {
        ResetSelectedRows();
    }

    private void OnRowChanged(object sender, DataRowChangeEventArgs e)
    {
        ResetSelectedRows();
    }

    private void OnColumnChanged(object sender, DataColumnChangeEventArgs e)
    {
        ResetSelectedRows();
    }

    private void ResetSelectedRows()
    {
        selectedRows = null;
    }

    /// <summary>
    /// Counts the columns a caller can see: non-hidden table columns, 1 or 0 for a single column
    /// depending on its mapping, or the array width.
    /// </summary>
    private int CountVisibleColumns()
    {
        int count = 0;
        if (table != null)
        {
            for (int i = 0; i < columnCount; i++)
            {
                if (table.Columns[i].ColumnMapping != MappingType.Hidden)
                {
                    count++;
                }
            }
        }
        if (column != null)
        {
            if (column.ColumnMapping == MappingType.Hidden)
            {
                count = 0;
            }
            else
            {
                count = 1;
            }
        }
        if (array != null)
        {
            count = columnCount;
        }
        return count;
    }

    /// <summary>
    /// Walks the table columns, skipping hidden ones, until index visible columns have been passed.
    /// For columns A visible, B hidden, C visible and index 1: A leaves remaining at 0 and position
    /// at 1, B moves position to 2, and C leaves remaining at -1 and position at 3, so the result
    /// is 2. The range check at the top stops the walk from running past the last column.
    /// </summary>
    private int GetColumnIndex(int index)
    {
        if (index < 0 || index >= CountVisibleColumns())
        {
            throw new IndexOutOfRangeException(StringResolver.Decode(-75948707));
        }
        int columnIndex = 0;
        if (table != null)
        {
            int remaining = index;
            int position = 0;
            while (remaining > -1)
            {
                if (table.Columns[position].ColumnMapping == MappingType.Hidden)
                {
                    position++;
                }
                else
                {
                    remaining--;
                    position++;
                }
            }
            columnIndex = position - 1;
        }
        if (column != null)
        {
            if (column.ColumnMapping == MappingType.Hidden)
            {
                throw new ArgumentException(StringResolver.Decode(-75948754));
            }
            columnIndex = 0;
        }
        if (array != null)
        {
            columnIndex = index;
        }
        return columnIndex;
    }

    private string[] GetArrayRowValues(Array source, ref int row)
    {
        string[] values = null;
        switch (source.Rank)
        {
            case 1:
                Array inner = source.GetValue(0) as Array;
                values = new string[columnCount];
                // For a flat array the single column holds the element itself; the loop runs once
                // because columnCount is 1.
                if (inner == null)
                {
                    for (int i = 0; i < columnCount; i++)
                    {
                        object value = source.GetValue(row);
                        values[i] = Convert.ToString(value);
                    }
                }
                else
                {
                    // For a jagged array the row is the inner array at that position, read across
                    // its columnCount elements.
                    inner = source.GetValue(row) as Array;
                    for (int i = 0; i < columnCount; i++)
                    {
                        object value = inner.GetValue(i);
                        values[i] = Convert.ToString(value);
                    }
                }
                break;
            case 2:
                values = new string[columnCount];
                for (int i = 0; i < columnCount; i++)
                {
                    object value = source.GetValue(row, i);
                    values[i] = Convert.ToString(value);
                }
                break;
            default:
                throw new ArgumentException(StringResolver.Decode(-75948183), StringResolver.Decode(-75949356));
        }
        row = row + 1;
        return values;
    }

    private string[] GetColumnRowValues(DataColumn source, ref int row)
    {
        // A hidden single column has no visible value to return.
        if (source.ColumnMapping == MappingType.Hidden)
        {
            throw new ArgumentException(StringResolver.Decode(-75948754));
        }
        string[] values = null;
        if (useSelectedRows)
        {
            if (selectedRows == null)
            {
                // Select() on the owning table gives the row order used while useSelectedRows is
                // true. Because this constructor does not call SetTable, no change events are
                // attached to clear this cache.
                selectedRows = source.Table.Select();
            }
            if (row >= selectedRows.Length)
            {
                return null;
            }
            object value = selectedRows[row][source.ColumnName];
            values = new string[] { Convert.ToString(value) };
        }
        else
        {
            object value = source.Table.Rows[row][source.ColumnName];
            values = new string[] { Convert.ToString(value) };
        }
        row = row + 1;
        return values;
    }

    private string[] GetTableRowValues(DataTable source, ref int row)
    {
        if (source.Rows.Count <= 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75949341));
        }
        // Repeats the range check against the table's current row count, which can differ from the
        // rowCount captured at construction.
        if (row < 0 || row >= source.Rows.Count)
        {
            throw new IndexOutOfRangeException(StringResolver.Decode(-75948844));
        }
        object[] items = null;
        if (useSelectedRows)
        {
            if (selectedRows == null)
            {
                selectedRows = source.Select();
            }
            if (row >= selectedRows.Length)
            {
                return null;
            }
            items = selectedRows[row].ItemArray;
        }
        else
        {
            items = source.Rows[row].ItemArray;
        }
        List<string> values = new List<string>();
        // ItemArray has one entry per column, so position i matches table column i, and skipping
        // hidden columns makes the row as long as CountVisibleColumns.
        for (int i = 0, length = items.Length; i < length; i++)
        {
            if (source.Columns[i].ColumnMapping != MappingType.Hidden)
            {
                values.Add(Convert.ToString(items[i]));
            }
        }
        row = row + 1;
        return values.ToArray();
    }

    /// <summary>
    /// Picks the named table, or the first table when the name is null or empty. A name that is not
    /// in the set throws ArgumentNullException carrying that name.
    /// </summary>
    private static DataTable GetTable(DataSet dataSet, string tableName)
    {
        if (dataSet == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75949435), StringResolver.Decode(-75949402));
        }
        if (dataSet.Tables.Count <= 0)
        {
            throw new ArgumentException(StringResolver.Decode(-75949392), StringResolver.Decode(-75949442));
        }
        DataTable result = null;
        if (tableName != null && tableName != string.Empty)
        {
            if (!dataSet.Tables.Contains(tableName))
            {
                throw new ArgumentNullException(StringResolver.Decode(-75949451), tableName);
            }
            result = dataSet.Tables[tableName];
        }
        else
        {
            result = dataSet.Tables[0];
        }
        return result;
    }

    /// <summary>
    /// A view is read through its underlying table, so the view's own filter and sort are not
    /// carried over.
    /// </summary>
    private static DataTable GetTable(DataView view)
    {
        if (view == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75949111), StringResolver.Decode(-75949095));
        }
        return view.Table;
    }
}
