/// <summary>
/// Meets IStatementSource without doing anything: Dispatch ignores its arguments and GetHandlers
/// returns null.
/// </summary>
internal sealed class ListenerSet : IStatementSource {

    public void Dispatch( IPathSource source, Listener listener ) { }
    public System.Collections.Generic.ICollection<Listener> GetHandlers() { return null; }
}
