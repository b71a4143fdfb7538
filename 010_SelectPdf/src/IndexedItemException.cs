/// <summary>
/// Exception carrying an optional inner error, a record set and a position in it, where -1 means no
/// position. Message uses the base message and falls back to the inner error's message, or null
/// when neither exists.
/// </summary>
internal sealed class IndexedItemException : dmc
{
    private System.Exception innerError;
    private RecordSet records;
    private int index = -1;
    
    public IndexedItemException()
    {
    }
    
    public IndexedItemException(string message)
        : base(message)
    {
    }
    
    public IndexedItemException(string message, System.Exception error)
        : base(message)
    {
        innerError = error;
    }
    
    public IndexedItemException(string message, System.Exception error, RecordSet items, int position)
        : base(message)
    {
        if (items == null)
        {
            // A position other than -1 needs a record set, and a null set with such a position
            // raises ArgumentNullException.
            if (position != -1) { throw new System.ArgumentNullException(StringTable.qdu(-1703392682)); }
        }
        // The position must be -1 or lie within the count from CopyItems(), so a set of 3 items
        // allows -1 through 2. Anything else raises IndexOutOfRangeException before any field is
        // set.
        if (position < -1 || (items != null && position >= items.CopyItems().Count)) { throw new System.IndexOutOfRangeException(StringTable.qdu(-1703392760)); }
        innerError = error;records = items;index = position;
    }
    
    public override string Message
    {
        get { string message = base.Message; if (message != null) { return message; } if (innerError != null) { return innerError.Message; } return null; }
    }
    
    public RecordSet GetItems()
    {
        return records;
    }
    
    public int GetIndex()
    {
        return index;
    }
}
