/*
 * Hides a sequence behind plain IEnumerable, handing every GetEnumerator call straight to the
 * wrapped object.
 */
using System.Collections;
using System.Diagnostics;

internal sealed class EnumerableWrapper : IEnumerable
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private readonly IEnumerable wrapped;

    internal EnumerableWrapper(IEnumerable e) { wrapped = e; }
    public IEnumerator GetEnumerator() { return wrapped.GetEnumerator(); }
}
