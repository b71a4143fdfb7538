/*
 * Adds a typed view of the current element: the untyped Current value is cast to TextMetricsProxy
 * and returned as Font2.
 */
using System.Collections;

internal sealed class ItemEnumerator : CollectionEnumerator, ViewBase, IEnumerator
{
        public Font2 CurrentEntry => (TextMetricsProxy)((IEnumerator)this).Current;
}
