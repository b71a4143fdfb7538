/// <summary>
/// Three one-way flags: each Mark method only sets its flag and nothing here clears it. Marker is
/// read from the string table once, when the class is first used.
/// </summary>
internal sealed class StateFlags
    : StateBase
{
    private bool opened;
    private bool closed;
    private bool locked;
    internal static readonly string Marker = StringTable.Get(-1703390501);
    internal bool IsOpened()
    {
        return opened;
    }
    internal void MarkOpened()
    {
        opened = true;
    }
    internal bool IsClosed()
    {
        return closed;
    }
    internal void MarkClosed()
    {
        closed = true;
    }
    internal bool IsLocked()
    {
        return locked;
    }
    internal void MarkLocked()
    {
        locked = true;
    }
}
