/// <summary>
/// Iterates frames through the standard enumerator interfaces and the text-run enumerator. Closed
/// handlers are attached through Add/Remove. It exposes the current session, metrics, a settable
/// page size, an offset setter, items and an item enumerator.
/// </summary>
internal interface IFrameEnumerator : ITextRunEnumerator, System.Collections.IEnumerator, System.IDisposable, System.Collections.IEnumerable {
    void AddClosed(SessionClosedHandler handler);
    void RemoveClosed(SessionClosedHandler handler);
    IFrameSession CurrentSession();
    BoxMetrics Metrics();
    System.Drawing.SizeF PageSize();
    void PageSize(System.Drawing.SizeF value);
    IItemCollection Items();
    void SetOffset(System.Drawing.SizeF offset);
    IItemEnumerator GetItemEnumerator();
}
