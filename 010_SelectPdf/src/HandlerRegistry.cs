public sealed partial class HandlerRegistry : IFileStore
{
    /// <summary>
    /// Maps each name to its list of IPageSink handlers; Contains and Clear act only on these keys.
    /// </summary>
    protected internal System.Collections.Generic.IDictionary<string, System.Collections.Generic.IList<IPageSink>> handlers = new System.Collections.Generic.Dictionary<string, System.Collections.Generic.IList<IPageSink>>();
    
    public HandlerRegistry()
    {}
    
    public void Register(aqq item)
    {
        // Registration goes through fpg with false as its second argument.
        fpg(item, false);
    }
    
    public bool Contains(string name)
    {
        return handlers.ContainsKey(name);
    }
    
    public void Clear()
    {
        handlers.Clear();
    }
}
