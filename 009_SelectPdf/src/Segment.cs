/*
 * Plain value holder for a text string, a head Column and an array of Column items, with the
 * fields hidden from the debugger view.
 */
using System.Diagnostics;

/// <summary>
/// Because this is a struct, a copy keeps its own text and head, so calling the setters on a copy
/// leaves the original unchanged.
/// </summary>
internal struct Segment
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string text;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Column head;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private Column[] items;

    internal string GetText()
    {
        return this.text;
    }

    internal void SetText(string value)
    {
        this.text = value;
    }

    internal Column GetHead()
    {
        return this.head;
    }

    internal void SetHead(Column value)
    {
        this.head = value;
    }

    internal Column[] GetItems()
    {
        return this.items;
    }

    internal void SetItems(Column[] value)
    {
        this.items = value;
    }
}
