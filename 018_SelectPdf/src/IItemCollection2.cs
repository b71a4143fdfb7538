/// <summary>
/// Looks up records either by name through the indexer or by position through GetAt. Count and
/// Clear complete the collection.
/// </summary>
internal interface IItemCollection2 {
    IDataRecord this[string name] {
        get;
    }
    IDataRecord GetAt(int index);
    int Count();
    void Clear();
}
