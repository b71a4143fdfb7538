/// <summary>
/// Typed list of ValueHolder4 entries over ObjectCollection2's item list; AddElementValues wraps
/// raw values in a new holder, and the indexer's as-cast yields null for an item of another type.
/// </summary>
internal sealed class ElementList3 : ObjectCollection2
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    public ValueHolder4 this[int index]
    {
        get
        {
            return GetItems()[index] as ValueHolder4;
        }
    }
    public void AddElement(ValueHolder4 element)
    {
        GetItems().Add(element);
    }
    public void AddElementValues(object[] values)
    {
        ValueHolder4 element = new ValueHolder4(values);
        GetItems().Add(element);
    }
}
