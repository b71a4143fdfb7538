/*
 * Presents a parsed ResponseData through typed accessors, wrapping its responder id and entries in
 * their own types, and answers ResolveConfig with the same extensions GetConfig returns.
 */
using System;

sealed class QueryContext
    : ConfigurableBase
{
    internal readonly ResponseData source;

    public QueryContext(ResponseData source)
    {
        this.source = source;
    }

    public int NextSequence()
    {
        // Returns the stored version plus one, so a stored 0 yields 1.
        return this.source.GetVersion().ToInt32() + 1;
    }

    public ResponderIdentity GetSnapshot()
    {
        return new ResponderIdentity(this.source.GetResponderId());
    }

    public System.DateTime GetTimestamp()
    {
        return this.source.GetProducedAt().ToDateTime();
    }

    public ResponseEntry[] GetItems()
    {
        ItemCollection items = this.source.GetResponses();
        // Each call builds a new array with fresh wrappers around the collection's items.
        ResponseEntry[] array = new ResponseEntry[items.GetCount()];
        for (int i = 0; i != array.Length; i++)
        {
            array[i] = new ResponseEntry(ResponseEntryData.GetInstance((object)items[i]));
        }
        return array;
    }

    public OidCatalog GetConfig()
    {
        return this.source.GetExtensions();
    }

    protected override OidCatalog ResolveConfig()
    {
        return this.GetConfig();
    }
}
