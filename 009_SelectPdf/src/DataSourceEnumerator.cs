/*
 * Abstract enumerator that turns a data source into DataTable rows for subclasses to render onto a
 * page. When SetDataSource changes the source, LoadDataTable picks a conversion by type. A
 * DataTable is used as it is, a DataSet gives the table named by the data member, and a DataView
 * gives its underlying table. A DataColumn becomes a one-column copy, and one- or two-dimensional
 * arrays become rows of string values. MoveNext, Reset and MoveTo walk that table by index and
 * keep the current row, which GetFieldValue reads by field name. A dictionary source needs no
 * table and acts as one record.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;

internal abstract class DataSourceEnumerator : ITextEnumerator, global::System.Collections.IEnumerator, global::System.IDisposable
{
    /// <summary>
    /// The object being enumerated. The constructors store it without building a table, so
    /// dataTable is filled only when SetDataSource receives a different object.
    /// </summary>
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private object dataSource;

    /// <summary>
    /// Table name used to pick a table out of a DataSet and to name the table built from a
    /// DataColumn. Changing it does not rebuild the table.
    /// </summary>
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private string dataMember;

    /// <summary>
    /// Record returned by Current: a DataRow of dataTable, the dictionary source itself, or null
    /// when there is none.
    /// </summary>
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private object current;

    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private Document2 document;

    /// <summary>
    /// Table the enumerator walks, built by LoadDataTable. It is null when the source type has no
    /// conversion, and then only a dictionary source yields a record.
    /// </summary>
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private DataTable dataTable;

    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool disposed = false;

    /// <summary>
    /// Row position in dataTable. Reset puts it at 0 and MoveNext increments before testing. For a
    /// 3-row table, Reset gives row 0, MoveNext then gives rows 1 and 2, and it returns false at 3.
    /// </summary>
    [global::System.Diagnostics.DebuggerBrowsable(global::System.Diagnostics.DebuggerBrowsableState.Never)]
    private int index = -1;

    public abstract SizeF Render(PointF location, PdfPage2 page);

    public abstract SizeF Render(PointF location, PdfPage2 page, int startIndex, int endIndex);

    public DataSourceEnumerator(Document2 document)
    {
        this.document = document;
        // No table is loaded yet, so this leaves index 0 and current null.
        this.Reset();
    }

    public DataSourceEnumerator(Document2 document, object dataSource) : this(document)
    {
        bool flag = dataSource == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        this.dataSource = dataSource;
        // Runs again now that a source is stored. For a dictionary source this makes the
        // dictionary the current record; for any other source current stays null, because no table
        // is built here.
        this.Reset();
    }

    public DataSourceEnumerator(Document2 document, object dataSource, string dataMember) : this(document, dataSource)
    {
        // The member must be non-null and non-empty because TableFromDataSet and TableFromColumn
        // use it as a table name.
        bool flag = dataMember == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = dataMember.Length == 0;
        if (flag2)
        {
            throw new global::System.Exception(StringResolver.Decode(-75891585));
        }
        this.dataMember = dataMember;
        this.Reset();
    }

    public Document2 GetDocument()
    {
        return this.document;
    }

    public void SetDocument(Document2 value)
    {
        bool flag = this.document != value;
        if (flag)
        {
            this.document = value;
        }
    }

    public object Current
    {
        get
        {
            // Throws whenever there is no record: before any table is loaded, when the table is
            // empty, or after MoveNext has run past the last row.
            bool flag = this.current == null;
            if (flag)
            {
                throw new global::System.Exception(StringResolver.Decode(-75901179));
            }
            return this.current;
        }
    }

    [global::System.Runtime.CompilerServices.SpecialName]
    public object GetDataSource()
    {
        return this.dataSource;
    }

    [global::System.Runtime.CompilerServices.SpecialName]
    public void SetDataSource(object value)
    {
        // Compares references, so assigning the same object again does not rebuild the table.
        // Index and current are left as they were, so call Reset afterwards to read from the new
        // table's first row.
        bool flag = this.dataSource != value;
        if (flag)
        {
            this.dataSource = value;
            this.LoadDataTable();
        }
    }

    [global::System.Runtime.CompilerServices.SpecialName]
    public string GetCurrentName()
    {
        return this.dataMember;
    }

    [global::System.Runtime.CompilerServices.SpecialName]
    public void SetCurrentName(string value)
    {
        // Only stores the name. A table is built from it the next time the data source changes.
        bool flag = this.dataMember != value;
        if (flag)
        {
            this.dataMember = value;
        }
    }

    [global::System.Runtime.CompilerServices.SpecialName]
    public int GetCurrentIndex()
    {
        return this.index;
    }

    protected internal DataTable GetDataTable()
    {
        return this.dataTable;
    }

    protected bool IsDictionary()
    {
        return this.GetDataSource() is global::System.Collections.IDictionary;
    }

    protected bool IsDataSet()
    {
        return this.GetDataSource() is DataSet;
    }

    protected bool IsDataTable()
    {
        return this.GetDataSource() is DataTable;
    }

    protected bool IsDataColumn()
    {
        return this.GetDataSource() is DataColumn;
    }

    protected bool IsDataView()
    {
        return this.GetDataSource() is DataView;
    }

    protected bool IsArray()
    {
        return this.GetDataSource() is Array;
    }

    protected bool IsListSource()
    {
        return this.GetDataSource() is IListSource;
    }

    protected bool IsDisposed()
    {
        return this.disposed;
    }

    protected void SetDisposed(bool value)
    {
        bool flag = this.disposed != value;
        if (flag)
        {
            this.disposed = value;
        }
    }

    /// <summary>
    /// Reads one field of the current record. For a DataSet source, or any source loaded into a
    /// table, it reads the column of the current DataRow and turns DBNull into null. For a
    /// dictionary source it returns the value
    /// under that key. Every other source type returns null, and Current throws if there is no
    /// record.
    /// </summary>
    protected internal virtual object GetFieldValue(string fieldName)
    {
        bool flag = fieldName == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = fieldName.Length == 0;
        if (flag2)
        {
            throw new global::System.Exception(StringResolver.Decode(-75891585));
        }
        object result = null;
        bool flag3 = this.IsDataSet() || this.GetDataTable() != null;
        if (flag3)
        {
            object obj = (this.Current as DataRow)[fieldName];
            result = ((!(obj is DBNull)) ? obj : null);
        }
        else
        {
            bool flag4 = this.IsDictionary();
            if (flag4)
            {
                result = (this.Current as global::System.Collections.IDictionary)[fieldName];
            }
        }
        return result;
    }

    /// <summary>
    /// Reaches a position by restarting and stepping forward, so each call costs position steps.
    /// MoveTo(2) resets to index 0, then steps to 1 and 2 and stops; position 0 needs no step. A
    /// position past the last row makes MoveNext fail, which throws the same error as a negative
    /// position.
    /// </summary>
    protected void MoveTo(int position)
    {
        bool flag = position < 0;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75894217));
        }
        this.Reset();
        while (this.GetCurrentIndex() != position)
        {
            bool flag2 = !this.MoveNext();
            if (flag2)
            {
                throw new global::System.Exception(StringResolver.Decode(-75894217));
            }
        }
    }

    /// <summary>
    /// Clears the table first, so a source with no matching branch, such as a dictionary, leaves it
    /// null. A DataTable is taken as it is by its own check, outside the chain below, which matches
    /// only the other types.
    /// </summary>
    protected void LoadDataTable()
    {
        this.dataTable = null;
        bool flag = this.IsDataTable();
        if (flag)
        {
            this.dataTable = (this.GetDataSource() as DataTable);
        }
        bool flag2 = this.IsDataSet();
        if (flag2)
        {
            this.dataTable = this.TableFromDataSet(this.GetDataSource() as DataSet);
        }
        else
        {
            bool flag3 = this.IsArray();
            if (flag3)
            {
                this.dataTable = this.TableFromArray(this.GetDataSource() as Array);
            }
            else
            {
                bool flag4 = this.IsDataColumn();
                if (flag4)
                {
                    this.dataTable = this.TableFromColumn(this.GetDataSource() as DataColumn);
                }
                else
                {
                    bool flag5 = this.IsDataView();
                    if (flag5)
                    {
                        this.dataTable = this.TableFromView(this.GetDataSource() as DataView);
                    }
                }
            }
        }
    }

    /// <summary>
    /// With a table, returns the row at index, or null when index is outside 0 to Count - 1. With
    /// no table, a dictionary source is its own single record; any other source gives null.
    /// </summary>
    protected object GetCurrentRow()
    {
        object result = null;
        bool flag = this.GetDataTable() != null;
        if (flag)
        {
            result = ((this.index >= 0 && this.index < this.GetDataTable().Rows.Count) ? this.GetDataTable().Rows[this.index] : null);
        }
        else
        {
            bool flag2 = this.IsDictionary();
            if (flag2)
            {
                result = this.GetDataSource();
            }
        }
        return result;
    }

    /// <summary>
    /// Selects the table named by the data member. The DataTableCollection indexer returns null for
    /// a missing name, which leaves the enumerator with no table.
    /// </summary>
    private DataTable TableFromDataSet(DataSet dataSet)
    {
        bool flag = dataSet == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = this.GetCurrentName() == null;
        if (flag2)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag3 = this.GetCurrentName().Length == 0;
        if (flag3)
        {
            throw new global::System.Exception(StringResolver.Decode(-75891585));
        }
        return dataSet.Tables[this.GetCurrentName()];
    }

    /// <summary>
    /// Only ranks 1 and 2 are converted; higher ranks throw NotSupportedException.
    /// </summary>
    private DataTable TableFromArray(Array source)
    {
        bool flag = source == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        DataTable result = null;
        bool flag2 = source.Rank == 1;
        if (flag2)
        {
            result = this.TableFromVector(source);
        }
        else
        {
            bool flag3 = source.Rank == 2;
            if (flag3)
            {
                result = this.TableFromMatrix(source);
            }
            else
            {
                throw new NotSupportedException(StringResolver.Decode(-75893783));
            }
        }
        return result;
    }

    private DataTable TableFromVector(Array source)
    {
        bool flag = source == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = source.Rank != 1;
        if (flag2)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        DataTable target = new DataTable();
        // Depth 1 means a flat array, and depth 2 an array whose first element is itself an array;
        // a third level throws. For example, { 1, 2, 3 } gives one row over three columns, while {
        // {1, 2}, {3, 4, 5} } gives two rows over three columns.
        int num = this.GetNestingDepth(source) + 1;
        bool flag3 = num > 2;
        if (flag3)
        {
            throw new NotSupportedException(StringResolver.Decode(-75893769));
        }
        this.AddColumns(target, source, num);
        bool flag4 = num == 1;
        DataTable result;
        if (flag4)
        {
            result = this.FillSingleRow(target, source);
        }
        else
        {
            result = this.FillJaggedRows(target, source);
        }
        return result;
    }

    /// <summary>
    /// A flat array fills a single row, with element i going to column i.
    /// </summary>
    private DataTable FillSingleRow(DataTable table, Array source)
    {
        bool flag = table == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = source == null;
        if (flag2)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        this.AddRow(table, source);
        return table;
    }

    /// <summary>
    /// Each element is cast to Array, and its items form one row. A shorter inner array leaves its
    /// trailing columns unset.
    /// </summary>
    private DataTable FillJaggedRows(DataTable table, Array source)
    {
        bool flag = table == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = source == null;
        if (flag2)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        int num = 0;
        int length = source.Length;
        while (num < length)
        {
            global::System.Collections.ArrayList arrayList = new global::System.Collections.ArrayList();
            Array array = source.GetValue(num) as Array;
            int num2 = 0;
            while (num2 < array.Length)
            {
                arrayList.Add(array.GetValue(num2));
                num2++;
            }
            this.AddRow(table, arrayList.ToArray());
            num++;
        }
        return table;
    }

    /// <summary>
    /// Builds one row per index of the first dimension: row i takes the elements (i, 0) up to (i,
    /// GetLength(1) - 1). For a 2 × 2 matrix that gives (0,0),(0,1) and (1,0),(1,1).
    /// </summary>
    private DataTable FillMatrixRows(DataTable table, Array source)
    {
        bool flag = table == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = source == null;
        if (flag2)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        for (int i = 0; i < source.GetLength(0); i++)
        {
            global::System.Collections.ArrayList arrayList = new global::System.Collections.ArrayList();
            int num = 0;
            int length = source.GetLength(1);
            while (num < length)
            {
                arrayList.Add(source.GetValue(i, num));
                num++;
            }
            this.AddRow(table, arrayList.ToArray());
        }
        return table;
    }

    private DataTable TableFromMatrix(Array source)
    {
        bool flag = source == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = source.Rank != 2;
        if (flag2)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        DataTable target = new DataTable();
        bool flag3 = this.GetNestingDepth(source) + 1 > 2;
        if (flag3)
        {
            throw new NotSupportedException(StringResolver.Decode(-75893858));
        }
        // The column count comes from the largest dimension, so a 2 × 3 matrix gets three columns.
        this.AddColumns(target, source, 1);
        return this.FillMatrixRows(target, source);
    }

    /// <summary>
    /// Copies one column into a new table named by the data member, keeping the source table's row
    /// count and order.
    /// </summary>
    private DataTable TableFromColumn(DataColumn column)
    {
        bool flag = column == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = this.GetCurrentName() == null;
        if (flag2)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag3 = this.GetCurrentName().Length == 0;
        if (flag3)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        DataTable target = new DataTable(this.GetCurrentName());
        DataTable table = column.Table;
        // The ordinal is taken from the original column before the clone replaces it, and it is
        // used to read each source row's value.
        int ordinal = table.Columns.IndexOf(column.ColumnName);
        bool flag4 = column.Table != null;
        if (flag4)
        {
            // A DataColumn can belong to only one table, so a column that already sits in one is
            // copied before being added.
            column = this.CloneColumn(column);
        }
        target.Columns.Add(column);
        int num = 0;
        int count = table.Rows.Count;
        while (num < count)
        {
            DataRow dataRow = table.Rows[num];
            DataRow dataRow2 = target.NewRow();
            dataRow2[column.ColumnName] = dataRow.ItemArray[ordinal];
            target.Rows.Add(dataRow2);
            num++;
        }
        return target;
    }

    private DataTable TableFromView(DataView view)
    {
        bool flag = view == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        // Returns the view's underlying table, so rows come from the whole table in its own order
        // rather than through the view's filter or sort.
        return view.Table;
    }

    /// <summary>
    /// Takes the largest length minus one over all dimensions. A 2 × 3 array gives 2, and a
    /// zero-length array gives 0, which still means one column.
    /// </summary>
    private int GetMaxUpperBound(Array source)
    {
        bool flag = source == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        int num = 0;
        for (int i = 0; i < source.Rank; i++)
        {
            num = Math.Max(num, source.GetLength(i) - 1);
        }
        return num;
    }

    /// <summary>
    /// Looks at every element and returns the largest inner length minus one. As soon
    /// as an element is not an array, it returns the outer length minus one instead. For the flat {
    /// 1, 2, 3 } with depth 1, the result is 2.
    /// </summary>
    private int GetMaxItemUpperBound(Array source, int depth)
    {
        bool flag = source == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        int num = 0;
        int i = 0;
        while (i < source.Length)
        {
            Array array = source.GetValue(i) as Array;
            bool flag2 = array == null;
            if (flag2)
            {
                num = source.Length - 1;
                break;
            }
            num = Math.Max(num, array.Length - 1);
            i++;
        }
        return num;
    }

    private void AddColumns(DataTable table, Array source, int depth)
    {
        bool flag = table == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = source == null;
        if (flag2)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        // Rank 1 arrays are sized by their elements and rank 2 arrays by their dimensions. Bound +
        // 1 columns of type asw are added, so a bound of 2 gives three columns.
        int num = (source.Rank == 1) ? this.GetMaxItemUpperBound(source, depth) : this.GetMaxUpperBound(source);
        int num2 = 0;
        while (num2 < num + 1)
        {
            DataColumn dataColumn = new DataColumn();
            dataColumn.DataType = typeof(asw);
            table.Columns.Add(dataColumn);
            num2++;
        }
    }

    private void AddRow(DataTable table, Array values)
    {
        bool flag = table == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = values == null;
        if (flag2)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        DataRow dataRow = table.NewRow();
        int i = 0;
        int length = values.Length;
        while (i < length)
        {
            // Writes the string form of each value into the column with the same position, so
            // values must not outnumber the columns.
            dataRow[i] = (values.GetValue(i) != null) ? values.GetValue(i).ToString() : (object)DBNull.Value;
            i++;
        }
        table.Rows.Add(dataRow);
    }

    private DataColumn CloneColumn(DataColumn column)
    {
        bool flag = column == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        // Copies only type, null rule, caption, name and default value; the copy belongs to no
        // table.
        return new DataColumn
        {
            DataType = column.DataType,
            AllowDBNull = column.AllowDBNull,
            Caption = column.Caption,
            ColumnName = column.ColumnName,
            DefaultValue = column.DefaultValue
        };
    }

    /// <summary>
    /// Counts how many nested array levels start at element 0 of a one-dimensional array: { 1, 2 }
    /// gives 0 and { {1}, {2} } gives 1. A multi-dimensional array counts as 1, and an empty array
    /// as 0.
    /// </summary>
    private int GetNestingDepth(Array source)
    {
        bool flag = source == null;
        if (flag)
        {
            throw new global::System.Exception(StringResolver.Decode(-75901179));
        }
        bool flag2 = source.Rank != 1;
        int result;
        if (flag2)
        {
            result = 1;
        }
        else
        {
            int num = 0;
            bool flag3 = source.Length > 0;
            if (flag3)
            {
                bool flag4 = source.GetValue(0) is Array;
                if (flag4)
                {
                    num++;
                    Array array = source.GetValue(0) as Array;
                    num += this.GetNestingDepth(array);
                }
            }
            result = num;
        }
        return result;
    }

    /// <summary>
    /// Drops every reference and marks the object disposed, so later calls do nothing. The source
    /// objects themselves are not disposed.
    /// </summary>
    public virtual void Dispose()
    {
        bool flag = !this.IsDisposed();
        if (flag)
        {
            bool flag2 = this.dataSource != null;
            if (flag2)
            {
                this.dataSource = null;
            }
            bool flag3 = this.dataMember != null;
            if (flag3)
            {
                this.dataMember = null;
            }
            bool flag4 = this.current != null;
            if (flag4)
            {
                this.current = null;
            }
            bool flag5 = this.document != null;
            if (flag5)
            {
                this.document = null;
            }
            bool flag6 = this.dataTable != null;
            if (flag6)
            {
                this.dataTable = null;
            }
            this.SetDisposed(true);
            GC.SuppressFinalize(this);
        }
    }

    public virtual bool MoveNext()
    {
        // Advances first, then tests the new index. With a table, the result is true while index
        // is below the row count; with a dictionary, only when the new index is 0.
        this.index++;
        bool flag = false;
        bool flag2 = this.GetDataTable() != null;
        if (flag2)
        {
            flag = (this.GetDataTable() != null && this.GetDataTable().Rows.Count > 0 && this.index < this.GetDataTable().Rows.Count);
        }
        else
        {
            bool flag3 = this.IsDictionary();
            if (flag3)
            {
                flag = (this.index == 0);
            }
        }
        // A dictionary source stays the current record even when the result is false. Otherwise a
        // false result clears current, after which Current throws.
        this.current = ((flag || this.IsDictionary()) ? this.GetCurrentRow() : null);
        return flag;
    }

    /// <summary>
    /// Rewinds to index 0 and loads that row as current, or the dictionary for a dictionary source.
    /// MoveTo relies on this starting point.
    /// </summary>
    public void Reset()
    {
        this.index = 0;
        this.current = this.GetCurrentRow();
    }
}
