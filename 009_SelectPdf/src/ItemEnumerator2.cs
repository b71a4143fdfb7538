/*
 * Walks an item collection by index, starting before the first item at position -1. MoveNext
 * advances only while a next index exists, and current is refreshed from the collection after each
 * move.
 */
using System.Collections;

internal sealed class ItemEnumerator2 : EnumeratorBase, System.Collections.IEnumerator
{

    public ItemEnumerator2(IReadOnlyItemCollection a)
    {
        if (a == null)
            throw new System.Exception(StringResolver.Decode(-75901179));
        items = a;
        // Calling Reset here means Current is null until the first MoveNext.
        Reset();
    }

    object System.Collections.IEnumerator.Current
    {
        get
        {
            return current;
        }
    }

    #region Public Methods (3) 

    public CollectionItem CurrentItem()
    {
        return ((System.Collections.IEnumerator)this).Current as CollectionItem;
    }

    public bool MoveNext()
    {
        // Example: with two items, MoveNext returns true twice (positions 0 and 1), then false,
        // and position and current stay on the last item.
        bool result = position + 1 < items.Count;
        if (result)
        {
            position = position + 1;
            UpdateCurrent();
        }
        return result;
    }

    public void Reset()
    {
        position = -1;
        UpdateCurrent();
    }

    #endregion Public Methods 

    #region Private Methods (1) 

    private void UpdateCurrent()
    {
        // Position -1 yields null. If position is not below Count, current keeps its previous
        // value.
        if (position < items.Count)
            current = position == -1 ? null : items[position] as CollectionItem;
    }

    #endregion Private Methods 

    #region Private Fields (3) 

    private object current;
    private IReadOnlyItemCollection items;
    private int position;

    #endregion Private Fields 
}
