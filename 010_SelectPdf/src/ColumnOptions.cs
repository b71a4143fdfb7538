/// <summary>
/// Stores an on/off switch and a list of column iterators. SetColumns keeps the caller's list
/// itself, so later changes to that list are visible through GetColumns.
/// </summary>
internal sealed class ColumnOptions : ContentNode2 {
    protected internal bool Enabled = false;

    /// <summary>
    /// Stays null until SetColumns is called.
    /// </summary>
    private System.Collections.Generic.IList<IIterator> columns = null;

    public bool GetEnabled()
    {
        return Enabled;
    }

    public ColumnOptions WithEnabled( bool value )
    {
        Enabled = value;

        return this;
    }

    public System.Collections.Generic.IList<IIterator> GetColumns()
    {
        return columns;
    }

    public void SetColumns( System.Collections.Generic.IList<IIterator> value )
    {
        columns = value;
    }
}
